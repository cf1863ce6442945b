using System;

namespace Talbenor.SIS.GisLink.Library
{
    /// <summary>
    /// A class defining the error codes returned by GisLink SI.  These error codes allow you
    /// to handle specific errors without resorting to error handling by parsing the explanatory
    /// error message.
    /// </summary>
    public class Errors
    {
        /// <summary>Standard return code indicating success </summary>
        public const int SIS_ERROR_OK                         =   0;
        /// <summary>
        /// Codes are compared as plain integers against GisLinkException.GisError, so each value
        /// must stay unchanged and unique; renumbering one silently changes which error a caller's
        /// check matches.
        /// </summary>
        public const int SIS_ERROR_SYNTAX                     =   1;
        /// <summary>A required item was not found by this command. </summary>
        public const int SIS_ERROR_ITEM_NOT_FOUND             =   2;
        public const int SIS_ERROR_ITEM_GEOM_NOT_OWNED        =   3;
        /// <summary>A requested operation (such as annotating an item) with an item cannot take place because
        /// the item is not open. </summary>
        public const int SIS_ERROR_NO_ITEM_OPEN               =   4;
        /// <summary>A command cannot be performed because no dataset was found open. </summary>
        public const int SIS_ERROR_NO_CURRENT_DATASET         =   5;
        /// <summary>An operation cannot proceed because there is no active map. </summary>
        public const int SIS_ERROR_NO_CURRENT_WINDOW          =   6;
        /// <summary>An operation cannot proceed because the current position is not set. </summary>
        public const int SIS_ERROR_NO_POSITION                =   7;
        public const int SIS_ERROR_INVALID_HWND               =   8;
        public const int SIS_ERROR_UNSOLICITED                =   9;
        /// <summary>A command cannot be completed because you have not started a group. </summary>
        public const int SIS_ERROR_NO_GROUP_OPEN              =  10;
        public const int SIS_ERROR_BAD_INDEX                  =  11;
        /// <summary>The angle specified is beyond the limits required to complete the command. </summary>
        public const int SIS_ERROR_INVALID_ANGLE              =  12;
        public const int SIS_ERROR_BAD_ITEMSCAN_STATUS        =  13;
        /// <summary>An attempt has been made to continue with an itemscan that does not exist. </summary>
        public const int SIS_ERROR_NO_ITEMSCAN_RUNNING        =  14;
        /// <summary>The application has requested a theme filter that was not found. </summary>
        public const int SIS_ERROR_FILTER_NOT_FOUND           =  15;
        /// <summary>An attempt has been made to activate a feature class that was not found. </summary>
        public const int SIS_ERROR_CLASS_NOT_FOUND            =  16;
        public const int SIS_ERROR_INVALID_PROPERTY           =  17;
        /// <summary>The user has stopped the method from completing normally. </summary>
        public const int SIS_ERROR_USER_CANCEL                =  18;
        /// <summary>A generic error code used in conditions where a more specific error code is not useful or required. </summary>
        public const int SIS_ERROR_FAILED                     =  19;
        /// <summary>An attempt to access GIS data has failed because the requested dataset was not located. </summary>
        public const int SIS_ERROR_INVALID_DATASET            =  20;
        /// <summary>An attempt to access GIS data has failed because the requested overlay was not located. </summary>
        public const int SIS_ERROR_INVALID_OVERLAY            =  21;
        /// <summary>An attempt has been made to retrieve, locate or remove a feature class override but the override
        /// could not be found. </summary>
        public const int SIS_ERROR_UNDEFINED_OVERRIDE         =  22;
        public const int SIS_ERROR_INVALID_NAME               =  23;
        /// <summary>An attempt has been made to perform an operation that conflicts with the current dataset status. </summary>
        public const int SIS_ERROR_INVALID_STATUS             =  24;
        public const int SIS_ERROR_FILE_ACCESS                =  25;
        /// <summary>An invalid item/geometry filter type has been passed to a search command. </summary>
        public const int SIS_ERROR_BAD_FILTER_TYPE            =  26;
        public const int SIS_ERROR_INVALID_POSITION           =  27;
        /// <summary>A search extent is invalid. </summary>
        public const int SIS_ERROR_INVALID_EXTENT             =  28;
        public const int SIS_ERROR_INVALID_PARAM              =  29;
        /// <summary>A list operation has been attempted on a non-existent list. </summary>
        public const int SIS_ERROR_INVALID_LIST               =  30;
        public const int SIS_ERROR_COMMAND_FAILED             =  31;
        public const int SIS_ERROR_CORRUPT_MESSAGE            =  32;
        public const int SIS_ERROR_LOCUS_NOT_FOUND            =  33;
        public const int SIS_ERROR_BUSY                       =  34;
        public const int SIS_ERROR_LIBRARY                    =  35;
        public const int SIS_ERROR_DATASET_MODIFIED           =  36;
        public const int SIS_ERROR_BAD_DATASET_TYPE           =  37;
        /// <summary>An attempt has been made to modify a an item that is (logically) obtained from a readonly source. </summary>
        public const int SIS_ERROR_ITEM_READONLY              =  38;
        public const int SIS_ERROR_GROUP_ALREADY_PLACED       =  39;
        public const int SIS_ERROR_GROUP_EMPTY                =  40;
        public const int SIS_ERROR_NO_EDITABLE_ITEMS          =  41;
        /// <summary>An attempt has been made to receive information on the current selection when there is
        /// no selection. </summary>
        public const int SIS_ERROR_NO_SELECTION               =  42;
        /// <summary>An attempt has been made to locate an item list with a provided name which does not exist or
        /// is otherwise not able to satisfy the command. </summary>
        public const int SIS_ERROR_LIST_NOT_FOUND             =  43;
        public const int SIS_ERROR_BAD_ITEM_TYPE              =  44;
        public const int SIS_ERROR_EXTREME_PARAMETER          =  45;
        public const int SIS_ERROR_NOL_NOT_FOUND              =  46;
        public const int SIS_ERROR_EMPTY_RESULT               =  47;
        public const int SIS_ERROR_ITEM_NOT_IN_SWD            =  48;
        /// <summary>An item list operation has been executed that requires that the item list contains
        /// at least one item. </summary>
        public const int SIS_ERROR_LIST_EMPTY                 =  49;
        public const int SIS_ERROR_INSUFFICIENT_ITEM_ACCESS   =  50;
        /// <summary>
        /// This code reports a failure code even though part of the work may have completed, so
        /// callers checking for zero alone will treat it as an error.
        /// </summary>
        public const int SIS_ERROR_PARTIAL_SUCCESS            =  51;
        /// <summary>The command could not be completed because there is not enough available system memory. </summary>
        public const int SIS_ERROR_OUT_OF_MEMORY              =  52;
        public const int SIS_ERROR_INCONSISTENT_PARAMS        =  53;
        public const int SIS_ERROR_REMOVE_DEFAULT_NOL         =  54;
        public const int SIS_ERROR_NO_COMPOSED_WINDOW         =  55;
        public const int SIS_ERROR_NOL_NOT_SUITABLE           =  56;
        public const int SIS_ERROR_METHOD_NOT_IN_LEVEL        =  57;
        public const int SIS_ERROR_COMMAND_NOT_IN_LEVEL       =  58;
        public const int SIS_ERROR_DIFFERENT_DATASETS         =  59;
        public const int SIS_ERROR_NOT_DATA_ENABLED           =  60;
        public const int SIS_ERROR_TEMPLATE_NO_DATASETS       =  61;
        public const int SIS_ERROR_TEMPLATE_NO_PHOTO          =  62;
        public const int SIS_ERROR_TEMPLATE_PHOTO_NOT_EMPTY   =  63;
        public const int SIS_ERROR_BAD_RESAMPLE_METHOD        =  64;
        /// <summary>The application is unable to understand the formula syntax.. </summary>
        public const int SIS_ERROR_INVALID_FORMULA            =  65;
        /// <summary>The schema search failed to find a schema of the name specified. </summary>
        public const int SIS_ERROR_SCHEMA_NOT_FOUND           =  66;
        /// <summary>The theme search failed to find a theme of the name specified. </summary>
        public const int SIS_ERROR_THEME_NOT_FOUND            =  67;
        /// <summary>The seed search failed to find a seed of the name specified. </summary>
        public const int SIS_ERROR_SEED_NOT_FOUND             =  68;
        /// <summary>The namer search failed to find a namer of the name specified. </summary>
        public const int SIS_ERROR_NAMER_NOT_FOUND            =  69;
        public const int SIS_ERROR_COMMAND_NOT_FOUND          =  70;
        /// <summary>The projection search failed to find a projection of the name specified. </summary>
        public const int SIS_ERROR_PROJECTION_NOT_FOUND       =  71;
        public const int SIS_ERROR_DATUM_NOT_FOUND            =  72;
        /// <summary>A fonttable search has failed to find a fonttable of the name specified. </summary>
        public const int SIS_ERROR_FTABLE_NOT_FOUND           =  73;
        public const int SIS_ERROR_PTEMP_NOT_FOUND            =  74;
        public const int SIS_ERROR_TABLE_NOT_FOUND            =  75;
        public const int SIS_ERROR_NO_FTABLE_LOADED           =  76;
        public const int SIS_ERROR_NOL_MODIFIED               =  77;
        public const int SIS_ERROR_BRUSH_NOT_FOUND            =  78;
        public const int SIS_ERROR_COLOURSET_NOT_FOUND        =  79;
        public const int SIS_ERROR_PEN_NOT_FOUND              =  80;
        public const int SIS_ERROR_NO_SCHEMA_LOADED           =  81;
        public const int SIS_ERROR_VIEW_NOT_FOUND             =  82;
        public const int SIS_ERROR_NO_THEME_LOADED            =  83;
        public const int SIS_ERROR_NO_LONGER_SUPPORTED        =  84;
        public const int SIS_ERROR_NOL_OBJECT_NOT_FOUND       =  85;
        public const int SIS_ERROR_UNLICENSED                 =  86;
        public const int SIS_ERROR_SESSION_NOT_FOUND          =  87;
        public const int SIS_ERROR_SESSION_LIMIT              =  88;
        public const int SIS_ERROR_SESSION_IN_USE             =  89;
        public const int SIS_ERROR_NO_CURRENT_SESSION         =  90;
        /// <summary>An attempty has been made to fetch a cursor which does not exist. </summary>
        public const int SIS_ERROR_CURSOR_NOT_FOUND           =  91;
        /// <summary>An attempt has been made to use a cursor that has been closed. </summary>
        public const int SIS_ERROR_CURSOR_IS_CLOSED           =  92;
        public const int SIS_ERROR_GPS_ALREADY_OPEN           =  93;
        public const int SIS_ERROR_GPS_NOT_CONNECTED          =  94;
        public const int SIS_ERROR_GPS_PAUSED                 =  95;
        public const int SIS_ERROR_GPS_NOT_REPLAYING          =  96;
        public const int SIS_ERROR_GPS_NOT_LOGGING            =  97;
        public const int SIS_ERROR_GPS_ALREADY_LOGGING        =  98;
        public const int SIS_ERROR_SHAPE_NOT_FOUND            =  99;
        public const int SIS_ERROR_COMPOSITION_NOT_FOUND      =  100;
        public const int SIS_ERROR_INVALID_IMAGE              =  101;
        public const int SIS_ERROR_ITEM_NOT_IN_LIST           =  102;
        public const int SIS_ERROR_CURVE_NOT_CLOSED           =  103;
        public const int SIS_ERROR_NOL_READONLY               =  104;
        public const int SIS_ERROR_TOO_FEW_ITEMS              =  105;
        public const int SIS_ERROR_CONN_CLOSED                =  106;
        public const int SIS_ERROR_INSUFFICIENT_PRIVILEGES    =  107;
        public const int SIS_ERROR_DATASET_LOADING            =  108;
        public const int SIS_ERROR_V6_NO_LONGER_SUPPORTED     =  109;
        public const int SIS_ERROR_IMAGE_EFFECT_NOT_FOUND     =  110;
        public const int SIS_ERROR_PROCESS_NOT_FOUND          =  111;
        /// <summary>
        /// Highest code defined here; values above it can still arrive from the host and should be
        /// handled as unknown rather than assumed impossible.
        /// </summary>
        public const int SIS_ERROR_DATAOBJECT_NOT_FOUND       =  112;

        /// <summary>
        /// The class carries only constants; instances hold no state.
        /// </summary>
        public Errors()
        {
        }
    }

    /// <summary>
    /// This exception class carries an error code together with an error message.  Use
    /// the <see cref="Errors"/> class in conjunction with this exception to identify what the error was.
    /// </summary>
    public class GisLinkException : System.Exception
    {
        private int m_errCode;

        /// <summary>
        /// The code is not checked against the Errors constants; any integer is accepted and
        /// returned unchanged by GisError.
        /// </summary>
        public GisLinkException( int inErrCode, string inErrMessage):base (inErrMessage)
        {
            m_errCode = inErrCode;
        }

        /// <summary>
        /// Read-only; the code cannot change after construction.
        /// </summary>
        public int GisError
        {
            get { return m_errCode; }
        }
    }
}
