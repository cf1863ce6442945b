using System;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Collections.Generic;

namespace Talbenor.SIS.GisLink.Library {


    /// <summary>
    /// Map Manager interface is the main interface to SIS Map.
    /// </summary>
    public class MapManager : SisProduct, IManager, IDisposable {

        /// <summary>
        /// The constructor is internal, so only code inside this assembly can create a MapManager.
        /// The callback delegate and release mode go unchanged to SisProduct.
        /// </summary>
        internal MapManager(Delegate inCallback, EReleaseMode inMode) : base(inCallback, inMode) {}


        /// <summary>
        /// Add currently open dataset item to list.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        public void AddToList(string list) {
            string cmd = "GisAddToList";
            // The array length must equal the number of slots assigned below. A larger size would
            // send trailing null arguments, and a smaller one throws IndexOutOfRangeException at
            // the first assignment past its end.
            object[] paramList = new object[1];
            paramList[0] = list;
            // Every action method follows one pattern: the command name plus an object array whose
            // index order is the positional argument order of the command. Reordering the
            // assignments swaps the arguments without any compile error, because every slot is
            // typed as object.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Bulge current line to point. Calculates the new line segment bulge, and sets the current line to the new bulge.
        /// </summary>
        /// 
        /// <param name="angle"> Angle from vertex in axes. </param>
        /// <param name="x"> X coordinate in axes. </param>
        /// <param name="y"> Y coordinate in axes. </param>
        public void BulgeTo(Double angle, Double x, Double y) {
            string cmd = "GisBulgeTo";
            object[] paramList = new object[3];
            // The angle comes first and the point second, which differs from the point-first order
            // of LineTo and MoveTo. Keep this order when editing.
            paramList[0] = angle;
            paramList[1] = x;
            paramList[2] = y;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Change parameters of feature filter.
        /// </summary>
        /// 
        /// <param name="filter"> Filter name. </param>
        /// <param name="fcode"> Feature code. </param>
        /// <param name="flag"> Changed flag. </param>
        public void ChangeFeatureFilter(string filter, int fcode, int flag) {
            string cmd = "GisChangeFeatureFilter";
            object[] paramList = new object[3];
            paramList[0] = filter;
            paramList[1] = fcode;
            paramList[2] = flag;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Alter testing modes on locus.
        /// </summary>
        /// 
        /// <param name="locus"> Locus name. </param>
        /// <param name="geomTest"> Geometry test mask. </param>
        /// <param name="geomMode"> Geometry test mode. </param>
        public void ChangeLocusTestMode(string locus, int geomTest, int geomMode) {
            string cmd = "GisChangeLocusTestMode";
            object[] paramList = new object[3];
            paramList[0] = locus;
            paramList[1] = geomTest;
            paramList[2] = geomMode;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Change contents of list, transforming from one projection to another.
        /// </summary>
        /// 
        /// <param name="prjOut"> Output projection. </param>
        /// <param name="prjIn"> Input projection. </param>
        /// <param name="mode"> Transform mode (0=automatic). </param>
        /// <param name="dSize"> Maximum side or diagonal length that is considered small enough for first-order transform processing. </param>
        public void ChangePrjUnits(string prjOut, string prjIn, int mode, Double dSize) {
            string cmd = "GisChangePrjUnits";
            object[] paramList = new object[4];
            paramList[0] = prjOut;
            paramList[1] = prjIn;
            paramList[2] = mode;
            // The doubles are boxed as Double, and the int mode is boxed as Int32. The boxed type
            // that is sent follows the parameter's declared type, so changing a parameter from int
            // to long also changes what is sent.
            paramList[3] = dSize;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Change value list filter.
        /// </summary>
        /// 
        /// <param name="filter"> Filter name. </param>
        /// <param name="flag"> Flag: LISTFILTER_ADD_VALUE | LISTFILTER_CLEAR. </param>
        /// <param name="listval"> List of values. </param>
        public void ChangeValueListFilter(string filter, int flag, string listval) {
            string cmd = "GisChangeValueListFilter";
            object[] paramList = new object[3];
            paramList[0] = filter;
            paramList[1] = flag;
            paramList[2] = listval;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Close a cursor.
        /// </summary>
        /// 
        /// <param name="cursor"> Cursor name. </param>
        public void CloseCursor(string cursor) {
            string cmd = "GisCloseCursor";
            object[] paramList = new object[1];
            paramList[0] = cursor;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Close a dataset.
        /// </summary>
        /// 
        /// <param name="filename"> Filename allocated to dataset, via Insert or Open commands. </param>
        public void CloseDataset(string filename) {
            string cmd = "GisCloseDataset";
            object[] paramList = new object[1];
            paramList[0] = filename;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Close dataset tile previously opened with OpenIndexDatasetTile.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="tilename"> Name of tile to close. </param>
        public void CloseIndexDatasetTile(int nDataset, string tilename) {
            string cmd = "GisCloseIndexDatasetTile";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = tilename;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Close an active dataset item.
        /// </summary>
        public void CloseItem() {
            string cmd = "GisCloseItem";
            // The empty array still goes through DoExecute, so the command is sent with no
            // arguments rather than null.
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a new filter combining two existing filters.
        /// </summary>
        /// 
        /// <param name="filterOutput"> Name of output filter. </param>
        /// <param name="filter1"> Name of first filter upon which new filter is based. </param>
        /// <param name="filter2"> Name of second filter upon which new filter is based. </param>
        /// <param name="mode"> Combination mode. </param>
        public void CombineFilter(string filterOutput, string filter1, string filter2, int mode) {
            string cmd = "GisCombineFilter";
            object[] paramList = new object[4];
            paramList[0] = filterOutput;
            paramList[1] = filter1;
            paramList[2] = filter2;
            // The mode goes last, after both input names, and the output filter name comes first.
            paramList[3] = mode;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Combine contents of two lists.
        /// </summary>
        /// 
        /// <param name="listOutput"> Name of output list. </param>
        /// <param name="list1"> Name of first list of feature items. </param>
        /// <param name="list2"> Name of second list of feature items. </param>
        /// <param name="mode"> Combination mode: 1 = union, 2 = intersection, 3 = XOR, 4 = difference. </param>
        public void CombineLists(string listOutput, string list1, string list2, int mode) {
            string cmd = "GisCombineLists";
            object[] paramList = new object[4];
            paramList[0] = listOutput;
            paramList[1] = list1;
            paramList[2] = list2;
            // The mode values listed in the doc, from 1 to 4, are not checked here. Any int,
            // including 0 or a negative number, is sent as it is.
            paramList[3] = mode;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Compact a dataset. 
        /// This will remove residual space left after deleted items, and improve processing speed for indexed datasets. 
        /// Dataset must be opened with read-ownership.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        public void CompactDataset(int nDataset) {
            string cmd = "GisCompactDataset";
            object[] paramList = new object[1];
            paramList[0] = nDataset;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Apply a named composition to the current Map Display Window.
        /// </summary>
        /// 
        /// <param name="name"> Name of composition. </param>
        public void ComposeEx(string name) {
            string cmd = "GisComposeEx";
            object[] paramList = new object[1];
            paramList[0] = name;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Apply a composition to the current Map Display Window.
        /// </summary>
        public void Compose() {
            string cmd = "GisCompose";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Connect to a GPS receiver.
        /// </summary>
        /// 
        /// <param name="port"> Port. "AUTO" for autodetect. </param>
        /// <param name="baudrate"> 0 for autodetect. </param>
        /// <param name="databits"> -1 for autodetect. </param>
        /// <param name="parity"> -1 for autodetect. </param>
        /// <param name="stopbits"> -1 for autodetect. </param>
        /// <param name="flags"> GPS bitmask flags. </param>
        public void ConnectGps(string port, int baudrate, int databits, int parity, int stopbits, int flags) {
            string cmd = "GisConnectGps";
            object[] paramList = new object[6];
            paramList[0] = port;
            paramList[1] = baudrate;
            paramList[2] = databits;
            paramList[3] = parity;
            paramList[4] = stopbits;
            paramList[5] = flags;
            // Autodetect is requested with different sentinels: "AUTO" for the port, 0 for the
            // baud rate, and -1 for the three framing values. Nothing here substitutes them, so
            // the caller has to pass them explicitly.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Copy new list items to another list.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        public void CopyListItems(string list) {
            string cmd = "GisCopyListItems";
            object[] paramList = new object[1];
            paramList[0] = list;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Copy one theme component from an existing theme to another.
        /// </summary>
        /// 
        /// <param name="componentTo"> Destination component. </param>
        /// <param name="componentFrom"> Source component. </param>
        /// <param name="theme"> Source theme name. </param>
        public void CopyThemeComponent(int componentTo, int componentFrom, string theme) {
            string cmd = "GisCopyThemeComponent";
            object[] paramList = new object[3];
            paramList[0] = componentTo;
            paramList[1] = componentFrom;
            paramList[2] = theme;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create areas from closed lines in list. Add areas to the same list.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="bDelete"> Delete the source line features? </param>
        /// <param name="createOption"> Create option. </param>
        public void CreateAreaFromLines(string list, int bDelete, int createOption) {
            string cmd = "GisCreateAreaFromLines";
            object[] paramList = new object[3];
            paramList[0] = list;
            // The flags here and in the other int "b" parameters are sent as ints, not bools. Any
            // nonzero value is passed through as given, with no normalising to 1.
            paramList[1] = bDelete;
            paramList[2] = createOption;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a raster backdrop overlay with a named backdrop.
        /// </summary>
        /// 
        /// <param name="pos"> Position in Overlays List at which to create overlay. </param>
        /// <param name="backdrop"> Name of storage. </param>
        public void CreateBackdropOverlay(int pos, string backdrop) {
            string cmd = "GisCreateBackdropOverlay";
            object[] paramList = new object[2];
            paramList[0] = pos;
            paramList[1] = backdrop;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create bar theme.
        /// </summary>
        /// 
        /// <param name="nBlocks"> Number of block expressions to define. </param>
        public void CreateBarTheme(int nBlocks) {
            string cmd = "GisCreateBarTheme";
            object[] paramList = new object[1];
            paramList[0] = nBlocks;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a BDS dataset.
        /// </summary>
        /// 
        /// <param name="filename"> Output filename. </param>
        public void CreateBds(string filename) {
            string cmd = "GisCreateBds";
            object[] paramList = new object[1];
            paramList[0] = filename;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a bitmap.
        /// </summary>
        /// 
        /// <param name="filename"> Bitmap filename. </param>
        /// <param name="x1"> Left (axes units). </param>
        /// <param name="y1"> Bottom (axes units). </param>
        /// <param name="x2"> Right (axes units). </param>
        /// <param name="y2"> Top (axes units). </param>
        /// <param name="bLinked"> Bitmap remains linked to source file? </param>
        /// <param name="bStretch"> Stretch bitmap to new extent? </param>
        public void CreateBitmap(string filename, Double x1, Double y1, Double x2, Double y2, int bLinked, int bStretch) {
            string cmd = "GisCreateBitmap";
            object[] paramList = new object[7];
            paramList[0] = filename;
            paramList[1] = x1;
            paramList[2] = y1;
            paramList[3] = x2;
            paramList[4] = y2;
            paramList[5] = bLinked;
            paramList[6] = bStretch;
            // The coordinates go in left, bottom, right, top order, followed by the two int flags.
            // Nothing here checks that the left value is less than the right or the bottom less
            // than the top.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a label object within a box.
        /// </summary>
        /// 
        /// <param name="x1"> Left edge, axis coordinate. </param>
        /// <param name="y1"> Bottom edge, axis coordinate. </param>
        /// <param name="z1"> Z coordinate. </param>
        /// <param name="h"> Text height in axes unit. </param>
        /// <param name="text"> Text string. </param>
        /// <param name="x2"> Right edge, axis coordinate. </param>
        /// <param name="y2"> Top edge, axis coordinate. </param>
        /// <param name="z2"> Z coordinate. </param>
        public void CreateBoxLabel(Double x1, Double y1, Double z1, Double h, string text, Double x2, Double y2, Double z2) {
            string cmd = "GisCreateBoxLabel";
            object[] paramList = new object[8];
            paramList[0] = x1;
            paramList[1] = y1;
            paramList[2] = z1;
            paramList[3] = h;
            paramList[4] = text;
            paramList[5] = x2;
            paramList[6] = y2;
            paramList[7] = z2;
            // The box label splits its corners around the text: the first corner and the height
            // come before the text, and the second corner after it. This differs from the layout
            // of CreateBoxText.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a box text.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate. </param>
        /// <param name="y"> Y coordinate. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <param name="h"> Text height in axes unit. </param>
        /// <param name="text"> Text string. </param>
        public void CreateBoxText(Double x, Double y, Double z, Double h, string text) {
            string cmd = "GisCreateBoxText";
            object[] paramList = new object[5];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            paramList[3] = h;
            paramList[4] = text;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a circle line.
        /// </summary>
        /// 
        /// <param name="x"> Axis x-coordinate of centre point. </param>
        /// <param name="y"> Axis y-coordinate of centre point. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <param name="r"> Radius of circle (in axes units). </param>
        public void CreateCircle(Double x, Double y, Double z, Double r) {
            string cmd = "GisCreateCircle";
            object[] paramList = new object[4];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            paramList[3] = r;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a class tree filter.
        /// </summary>
        /// 
        /// <param name="filter"> Name of class tree filter. </param>
        /// <param name="formula"> Value List Formula for source. </param>
        public void CreateClassTreeFilter(string filter, string formula) {
            string cmd = "GisCreateClassTreeFilter";
            object[] paramList = new object[2];
            paramList[0] = filter;
            paramList[1] = formula;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create an attribute column in a dataset.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="nColumn"> Position at which to insert column. </param>
        public void CreateColumn(int nDataset, int nColumn) {
            string cmd = "GisCreateColumn";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = nColumn;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a search index for attribute column in a dataset.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="column"> Column name. </param>
        public void CreateColumnIndex(int nDataset, string column) {
            string cmd = "GisCreateColumnIndex";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = column;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a combined filter.
        /// </summary>
        /// 
        /// <param name="filter"> Combined filter name. </param>
        public void CreateCombinedFilter(string filter) {
            string cmd = "GisCreateCombinedFilter";
            object[] paramList = new object[1];
            paramList[0] = filter;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a new composition.
        /// </summary>
        /// 
        /// <param name="name"> Name of composition. </param>
        public void CreateComposition(string name) {
            string cmd = "GisCreateComposition";
            object[] paramList = new object[1];
            paramList[0] = name;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a raster overlay to render data retrieved from another program.
        /// </summary>
        /// 
        /// <param name="pos"> Position in Overlays List at which to create overlay. </param>
        /// <param name="clsDataSource"> Source class. "PLZ.DataSource.Gdal". </param>
        /// <param name="parameters"> URL query string style parameters. </param>
        public void CreateDataSourceOverlay(int pos, string clsDataSource, string parameters) {
            string cmd = "GisCreateDataSourceOverlay";
            object[] paramList = new object[3];
            paramList[0] = pos;
            paramList[1] = clsDataSource;
            paramList[2] = parameters;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a raster field overlay to render blob field as raster data.
        /// </summary>
        /// 
        /// <param name="pos"> Position in Overlays List at which to create overlay. </param>
        /// <param name="prj"> Projection mnemonic to initialise overlay (if not found in column). </param>
        /// <param name="rs"> Recordset name. </param>
        /// <param name="fmt"> Blob format. </param>
        /// <param name="nfBlob"> Blob column. </param>
        /// <param name="nfId"> Unique ID column. </param>
        /// <param name="nfVer"> Optional version column. </param>
        /// <param name="nfSr"> Optional spatial reference system column. </param>
        /// <param name="nfSlMin"> Column for minimum scale level. </param>
        /// <param name="nfSlMax"> Column for maximum scale level. </param>
        /// <param name="span"> Maximum scale level to plot at full resolution. 0 for automatic. </param>
        public void CreateDbBlobOverlay(int pos, string prj, string rs, int fmt, int nfBlob, int nfId, int nfVer, int nfSr, int nfSlMin, int nfSlMax, Double span) {
            string cmd = "GisCreateDbBlobOverlay";
            object[] paramList = new object[11];
            paramList[0] = pos;
            paramList[1] = prj;
            paramList[2] = rs;
            paramList[3] = fmt;
            paramList[4] = nfBlob;
            paramList[5] = nfId;
            paramList[6] = nfVer;
            paramList[7] = nfSr;
            paramList[8] = nfSlMin;
            paramList[9] = nfSlMax;
            paramList[10] = span;
            // Eleven slots are sent. The double span is last and every column index is an int. A
            // span of 0 asks for automatic handling, as the doc states.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a database overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Position in Overlays List at which to create overlay. </param>
        /// <param name="unused"> Unused parameter. </param>
        /// <param name="bTransact"> Transaction mode. </param>
        /// <param name="connect"> Database connection string. </param>
        /// <param name="tableItem"> Table and item. </param>
        /// <param name="prj"> Projection mnemonic to initialise overlay (if not found in metadata). </param>
        /// <param name="fmt"> Blob format (if one is used). </param>
        /// <param name="span"> Maximum scale level to plot at full resolution. 0 for automatic. </param>
        public void CreateDbOverlay(int pos, int unused, int bTransact, string connect, string tableItem, string prj, int fmt, Double span) {
            string cmd = "GisCreateDbOverlay";
            object[] paramList = new object[8];
            paramList[0] = pos;
            // The argument named unused still takes up slot 1, so removing it would shift every
            // later argument left by one.
            paramList[1] = unused;
            paramList[2] = bTransact;
            paramList[3] = connect;
            paramList[4] = tableItem;
            paramList[5] = prj;
            paramList[6] = fmt;
            paramList[7] = span;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a database point overlay to render columns x,y as shapes.
        /// </summary>
        /// 
        /// <param name="pos"> Position in Overlays List at which to create overlay. </param>
        /// <param name="prj"> Projection mnemonic to initialise overlay. </param>
        /// <param name="rs"> Recordset name. </param>
        /// <param name="aclass"> Default shape class. </param>
        /// <param name="nfX"> Column X. </param>
        /// <param name="nfY"> Column Y. </param>
        /// <param name="nfId"> Unique ID column. </param>
        /// <param name="nfSr"> Optional column reference system. </param>
        /// <param name="nfZ"> Optional column Z. </param>
        /// <param name="nfUnused"> Unused column. </param>
        /// <param name="span"> Maximum scale level to plot at full resolution. 0 for automatic. </param>
        public void CreateDbPointOverlay(int pos, string prj, string rs, string aclass, int nfX, int nfY, int nfId, int nfSr, int nfZ, int nfUnused, Double span) {
            string cmd = "GisCreateDbPointOverlay";
            object[] paramList = new object[11];
            paramList[0] = pos;
            paramList[1] = prj;
            paramList[2] = rs;
            paramList[3] = aclass;
            paramList[4] = nfX;
            paramList[5] = nfY;
            paramList[6] = nfId;
            paramList[7] = nfSr;
            paramList[8] = nfZ;
            // The unused column still fills slot 9 so that span stays in slot 10.
            paramList[9] = nfUnused;
            paramList[10] = span;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a dot theme. 
        /// Plots as a dot or shape at the centre of geometry with property values.
        /// </summary>
        /// 
        /// <param name="formula"> Value List Formula to generate shapes. </param>
        public void CreateDotTheme(string formula) {
            string cmd = "GisCreateDotTheme";
            object[] paramList = new object[1];
            paramList[0] = formula;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create an ellipse line.
        /// </summary>
        /// 
        /// <param name="x1"> Left of ellipse. </param>
        /// <param name="y1"> Bottom of ellipse. </param>
        /// <param name="x2"> Right of ellipse. </param>
        /// <param name="y2"> Top of ellipse. </param>
        public void CreateEllipse(Double x1, Double y1, Double x2, Double y2) {
            string cmd = "GisCreateEllipse";
            object[] paramList = new object[4];
            paramList[0] = x1;
            paramList[1] = y1;
            paramList[2] = x2;
            paramList[3] = y2;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a feature filter.
        /// </summary>
        /// 
        /// <param name="filter"> Filter name. </param>
        /// <param name="ftable"> Name of feature table. </param>
        public void CreateFeatureFilter(string filter, string ftable) {
            string cmd = "GisCreateFeatureFilter";
            object[] paramList = new object[2];
            paramList[0] = filter;
            paramList[1] = ftable;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Move an overlay to position newPos, applying filter and locus to shapes transferred to new overlay.
        /// </summary>
        /// 
        /// <param name="oldPos"> Position of overlay in Overlays List to replace. </param>
        /// <param name="newPos"> Position in Overlays List at which to move overlay. </param>
        /// <param name="filter"> Attribute filter, empty for no filter. </param>
        /// <param name="locus"> Data filter, empty for no filter. </param>
        public void CreateFilteredOverlay(int oldPos, int newPos, string filter, string locus) {
            string cmd = "GisCreateFilteredOverlay";
            object[] paramList = new object[4];
            paramList[0] = oldPos;
            paramList[1] = newPos;
            paramList[2] = filter;
            // Empty strings for filter and locus mean no filter, according to the doc. A null
            // string is sent as null, which is not the same thing.
            paramList[3] = locus;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a graduated theme.
        /// </summary>
        /// 
        /// <param name="formula"> Value List Formula to generate values. </param>
        public void CreateGraduatedTheme(string formula) {
            string cmd = "GisCreateGraduatedTheme";
            object[] paramList = new object[1];
            paramList[0] = formula;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create graticule.
        /// </summary>
        /// 
        /// <param name="x1"> Left of graticule (axes units). </param>
        /// <param name="y1"> Bottom of graticule (axes units). </param>
        /// <param name="x2"> Right of graticule (axes units). </param>
        /// <param name="y2"> Top of graticule (axes units). </param>
        public void CreateGraticule(Double x1, Double y1, Double x2, Double y2) {
            string cmd = "GisCreateGraticule";
            object[] paramList = new object[4];
            paramList[0] = x1;
            paramList[1] = y1;
            paramList[2] = x2;
            paramList[3] = y2;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a group.
        /// </summary>
        /// 
        /// <param name="groupType"> String to identify the group type. </param>
        public void CreateGroup(string groupType) {
            string cmd = "GisCreateGroup";
            object[] paramList = new object[1];
            paramList[0] = groupType;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create group from a list of items.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="bDelete"> Empty list after creating? </param>
        /// <param name="groupType"> String to identify the group type. </param>
        public void CreateGroupFromItems(string list, int bDelete, string groupType) {
            string cmd = "GisCreateGroupFromItems";
            object[] paramList = new object[3];
            paramList[0] = list;
            paramList[1] = bDelete;
            paramList[2] = groupType;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create an IDB dataset.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="schema"> Schema name. </param>
        public void CreateIdb(string filename, string schema) {
            string cmd = "GisCreateIdb";
            object[] paramList = new object[2];
            paramList[0] = filename;
            paramList[1] = schema;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create index coverage of tiled input.
        /// </summary>
        /// 
        /// <param name="list"> Output list for index shapes. </param>
        /// <param name="tilename"> tilename expression, containing {x} and {y} tokens. </param>
        /// <param name="namer"> namer expression, containing {x} and {y} tokens. </param>
        /// <param name="x1"> Left of coverage (axes units). </param>
        /// <param name="y1"> Bottom of coverage (axes units). </param>
        /// <param name="x2"> Right of coverage (axes units). </param>
        /// <param name="y2"> Top of coverage (axes units). </param>
        public void CreateIndexCoverage(string list, string tilename, string namer, Double x1, Double y1, Double x2, Double y2) {
            string cmd = "GisCreateIndexCoverage";
            object[] paramList = new object[7];
            paramList[0] = list;
            paramList[1] = tilename;
            paramList[2] = namer;
            paramList[3] = x1;
            paramList[4] = y1;
            paramList[5] = x2;
            paramList[6] = y2;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create an index tiled overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Position in Overlays List at which to create overlay. </param>
        /// <param name="tilename"> tilename expression, containing {x} and {y} tokens. </param>
        /// <param name="namer"> namer expression, containing {x} and {y} tokens. </param>
        /// <param name="flags"> Flags. </param>
        public void CreateIndexOverlay(int pos, string tilename, string namer, int flags) {
            string cmd = "GisCreateIndexOverlay";
            object[] paramList = new object[4];
            paramList[0] = pos;
            paramList[1] = tilename;
            paramList[2] = namer;
            paramList[3] = flags;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create an individual theme.
        /// </summary>
        /// 
        /// <param name="formula"> Value List Formula to generate categories. </param>
        /// <param name="nValues"> Number of unique values to create symbols for. </param>
        public void CreateIndividualTheme(string formula, int nValues) {
            string cmd = "GisCreateIndividualTheme";
            object[] paramList = new object[2];
            paramList[0] = formula;
            paramList[1] = nValues;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create an individual theme from a feature table.
        /// </summary>
        /// 
        /// <param name="ftable"> Feature table name. </param>
        /// <param name="codes"> Feature codes. </param>
        public void CreateIndividualThemeFromFeatureTable(string ftable, string codes) {
            string cmd = "GisCreateIndividualThemeFromFeatureTable";
            object[] paramList = new object[2];
            paramList[0] = ftable;
            paramList[1] = codes;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a block instance (insert) object.
        /// </summary>
        /// 
        /// <param name="x"> Axes x-coordinate of insert location. </param>
        /// <param name="y"> Axes y-coordinate of insert location. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <param name="blk"> Block name. </param>
        /// <param name="a"> Angle to draw block in axes. </param>
        /// <param name="s"> Scale factor to draw block in axes units. </param>
        public void CreateInsert(Double x, Double y, Double z, string blk, Double a, Double s) {
            string cmd = "GisCreateInsert";
            object[] paramList = new object[6];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            paramList[3] = blk;
            paramList[4] = a;
            // The block name sits between the coordinates and the angle and scale, in the same
            // layout as CreatePoint.
            paramList[5] = s;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create an internal overlay.
        /// </summary>
        /// 
        /// <param name="overlay"> Overlay xml. </param>
        /// <param name="pos"> Position in Overlays List at which to create overlay. </param>
        public void CreateInternalOverlay(string overlay, int pos) {
            string cmd = "GisCreateInternalOverlay";
            object[] paramList = new object[2];
            paramList[0] = overlay;
            paramList[1] = pos;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create an item from a blob.
        /// </summary>
        /// 
        /// <param name="blob"> Blob data. </param>
        /// <param name="prj"> Optional projection. </param>
        /// <param name="fmt"> Format. </param>
        public void CreateItem(string blob, string prj, int fmt) {
            string cmd = "GisCreateItem";
            object[] paramList = new object[3];
            paramList[0] = blob;
            paramList[1] = prj;
            paramList[2] = fmt;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a keymap overlay.
        /// </summary>
        /// 
        /// <param name="x1"> Left. </param>
        /// <param name="y1"> Bottom. </param>
        /// <param name="x2"> Right. </param>
        /// <param name="y2"> Top. </param>
        /// <param name="list"> List to copy. If empty, use view. </param>
        /// <param name="backdrop"> If non-empty, use this backdrop. </param>
        /// <param name="view"> If non-empty, use this view and ignore list. </param>
        public void CreateKeyMap(Double x1, Double y1, Double x2, Double y2, string list, string backdrop, string view) {
            string cmd = "GisCreateKeyMap";
            object[] paramList = new object[7];
            paramList[0] = x1;
            paramList[1] = y1;
            paramList[2] = x2;
            paramList[3] = y2;
            paramList[4] = list;
            paramList[5] = backdrop;
            paramList[6] = view;
            // The doc ranks the string arguments: a non-empty view overrides the list, and an
            // empty list falls back to the view. All three are still sent every time.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a label theme.
        /// </summary>
        /// 
        /// <param name="formula"> Value List Formula to generate labels. </param>
        public void CreateLabelTheme(string formula) {
            string cmd = "GisCreateLabelTheme";
            object[] paramList = new object[1];
            paramList[0] = formula;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a layer filter.
        /// </summary>
        /// 
        /// <param name="filter"> Filter name. </param>
        /// <param name="layers"> String separated by | of layering strings. </param>
        public void CreateLayerFilter(string filter, string layers) {
            string cmd = "GisCreateLayerFilter";
            object[] paramList = new object[2];
            paramList[0] = filter;
            paramList[1] = layers;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a line text along the current line.
        /// </summary>
        /// 
        /// <param name="text"> Text string. </param>
        public void CreateLineText(string text) {
            string cmd = "GisCreateLineText";
            object[] paramList = new object[1];
            paramList[0] = text;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a link filter.
        /// </summary>
        /// 
        /// <param name="filter"> Filter name. </param>
        /// <param name="idlist"> String of link ids separated by |. </param>
        public void CreateLinkFilter(string filter, string idlist) {
            string cmd = "GisCreateLinkFilter";
            object[] paramList = new object[2];
            paramList[0] = filter;
            paramList[1] = idlist;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a list from an overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Overlay position. </param>
        /// <param name="list"> List name to create. </param>
        public void CreateListFromOverlay(int pos, string list) {
            string cmd = "GisCreateListFromOverlay";
            object[] paramList = new object[2];
            paramList[0] = pos;
            paramList[1] = list;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a locus from the current item.
        /// </summary>
        /// 
        /// <param name="locus"> Locus name. </param>
        /// <param name="geomTest"> Geometry test mask. </param>
        /// <param name="geomMode"> Geometry test mode. </param>
        public void CreateLocusFromItem(string locus, int geomTest, int geomMode) {
            string cmd = "GisCreateLocusFromItem";
            object[] paramList = new object[3];
            paramList[0] = locus;
            paramList[1] = geomTest;
            paramList[2] = geomMode;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a North point object.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate in axes. </param>
        /// <param name="y"> Y coordinate in axes. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <param name="shape"> Shape name. </param>
        /// <param name="s"> Size in axes units. </param>
        public void CreateNorthPoint(Double x, Double y, Double z, string shape, Double s) {
            string cmd = "GisCreateNorthPoint";
            object[] paramList = new object[5];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            paramList[3] = shape;
            paramList[4] = s;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create an OpenGIS SQL overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Position in Overlays List at which to create overlay. </param>
        /// <param name="connect"> Database connection string. </param>
        /// <param name="ftable"> Feature table in database. </param>
        /// <param name="gtable"> Geometry table in database. </param>
        public void CreateOpenGisSqlOverlay(int pos, string connect, string ftable, string gtable) {
            string cmd = "GisCreateOpenGisSqlOverlay";
            object[] paramList = new object[4];
            paramList[0] = pos;
            paramList[1] = connect;
            paramList[2] = ftable;
            paramList[3] = gtable;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a phase overlay.
        /// </summary>
        /// 
        /// <param name="oldPos"> Position of overlay in Overlays List. </param>
        /// <param name="newPos"> Position in Overlays List at which to move overlay. </param>
        public void CreatePhaseOverlay(int oldPos, int newPos) {
            string cmd = "GisCreatePhaseOverlay";
            object[] paramList = new object[2];
            paramList[0] = oldPos;
            paramList[1] = newPos;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a photo.
        /// </summary>
        /// 
        /// <param name="x1"> Left (paperspace units). </param>
        /// <param name="y1"> Bottom (paperspace units). </param>
        /// <param name="x2"> Right (paperspace units). </param>
        /// <param name="y2"> Top (paperspace units). </param>
        public void CreatePhoto(Double x1, Double y1, Double x2, Double y2) {
            string cmd = "GisCreatePhoto";
            object[] paramList = new object[4];
            paramList[0] = x1;
            paramList[1] = y1;
            paramList[2] = x2;
            paramList[3] = y2;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a pie theme.
        /// </summary>
        /// 
        /// <param name="nSlices"> Number of slices to create in pie chart. </param>
        public void CreatePieTheme(int nSlices) {
            string cmd = "GisCreatePieTheme";
            object[] paramList = new object[1];
            paramList[0] = nSlices;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a point object.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate in axes. </param>
        /// <param name="y"> Y coordinate in axes. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <param name="shape"> Shape name. </param>
        /// <param name="a"> Angle to draw shape in axes. </param>
        /// <param name="s"> Scale factor to draw point in axes units. </param>
        public void CreatePoint(Double x, Double y, Double z, string shape, Double a, Double s) {
            string cmd = "GisCreatePoint";
            object[] paramList = new object[6];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            paramList[3] = shape;
            paramList[4] = a;
            paramList[5] = s;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a property filter.
        /// </summary>
        /// 
        /// <param name="filter"> Filter name. </param>
        /// <param name="formula"> Value List Formula for source. </param>
        public void CreatePropertyFilter(string filter, string formula) {
            string cmd = "GisCreatePropertyFilter";
            object[] paramList = new object[2];
            paramList[0] = filter;
            paramList[1] = formula;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create range theme.
        /// </summary>
        /// 
        /// <param name="formula"> Value List Formula to generate ranges of values. </param>
        /// <param name="nRanges"> Number of ranges to create categories for. </param>
        public void CreateRangeTheme(string formula, int nRanges) {
            string cmd = "GisCreateRangeTheme";
            object[] paramList = new object[2];
            paramList[0] = formula;
            paramList[1] = nRanges;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a rectangle line.
        /// </summary>
        /// 
        /// <param name="x1"> Left of rectangle. </param>
        /// <param name="y1"> Bottom of rectangle. </param>
        /// <param name="x2"> Right of rectangle. </param>
        /// <param name="y2"> Top of rectangle. </param>
        public void CreateRectangle(Double x1, Double y1, Double x2, Double y2) {
            string cmd = "GisCreateRectangle";
            object[] paramList = new object[4];
            paramList[0] = x1;
            paramList[1] = y1;
            paramList[2] = x2;
            paramList[3] = y2;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a relief theme.
        /// </summary>
        /// 
        /// <param name="colset"> Colour set name. </param>
        public void CreateReliefTheme(string colset) {
            string cmd = "GisCreateReliefTheme";
            object[] paramList = new object[1];
            paramList[0] = colset;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a scale bar.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate in axes. </param>
        /// <param name="y"> Y coordinate in axes. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <param name="shape"> Shape name. </param>
        /// <param name="a"> Angle. </param>
        public void CreateScaleBar(Double x, Double y, Double z, string shape, Double a) {
            string cmd = "GisCreateScaleBar";
            object[] paramList = new object[5];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            paramList[3] = shape;
            paramList[4] = a;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a text.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate in axes. </param>
        /// <param name="y"> Y coordinate in axes. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <param name="text"> Text string. </param>
        public void CreateText(Double x, Double y, Double z, string text) {
            string cmd = "GisCreateText";
            object[] paramList = new object[4];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            paramList[3] = text;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a value list filter.
        /// </summary>
        /// 
        /// <param name="filter"> Filter name. </param>
        /// <param name="propertyName"> Property name. </param>
        public void CreateValueListFilter(string filter, string propertyName) {
            string cmd = "GisCreateValueListFilter";
            object[] paramList = new object[2];
            paramList[0] = filter;
            paramList[1] = propertyName;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Decompose geometry of items.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        public void DecomposeGeometry(string list) {
            string cmd = "GisDecomposeGeometry";
            object[] paramList = new object[1];
            paramList[0] = list;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Write a NOL datum with given parameters.
        /// </summary>
        /// 
        /// <param name="datum"> Datum name. </param>
        /// <param name="re"> Major (equatorial) radius. </param>
        /// <param name="rp"> Minor (polar) radius. </param>
        /// <param name="dx"> X axis translation. </param>
        /// <param name="dy"> Y axis translation. </param>
        /// <param name="dz"> Z axis translation. </param>
        /// <param name="ex"> X axis rotation. </param>
        /// <param name="ey"> Y axis rotation. </param>
        /// <param name="ez"> Z axis rotation. </param>
        /// <param name="m"> Scale adjustment. </param>
        /// <param name="pm"> Prime meridian. </param>
        public void DefineNolDatum(string datum, Double re, Double rp, Double dx, Double dy, Double dz, Double ex, Double ey, Double ez, Double m, Double pm) {
            string cmd = "GisDefineNolDatum";
            object[] paramList = new object[11];
            paramList[0] = datum;
            paramList[1] = re;
            paramList[2] = rp;
            paramList[3] = dx;
            paramList[4] = dy;
            paramList[5] = dz;
            paramList[6] = ex;
            paramList[7] = ey;
            paramList[8] = ez;
            paramList[9] = m;
            // The datum name is followed by ten doubles in a fixed order: the two radii, three
            // translations, three rotations, the scale and the prime meridian. Moving any one of
            // them silently misassigns the rest.
            paramList[10] = pm;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a NOL implicit object.
        /// </summary>
        /// 
        /// <param name="aclass"> Class of new object. </param>
        /// <param name="aname"> Name of new object. </param>
        /// <param name="implicit"> Definition of implicit object. </param>
        public void DefineNolObject(string aclass, string aname, string @implicit) {
            string cmd = "GisDefineNolObject";
            object[] paramList = new object[3];
            paramList[0] = aclass;
            paramList[1] = aname;
            // The @ lets the C# keyword implicit be used as a parameter name. It has no effect on
            // the value that is sent.
            paramList[2] = @implicit;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Write a NOL print template as currently defined.
        /// </summary>
        /// 
        /// <param name="ptemplate"> Print template name. </param>
        public void DefineNolPrintTemplate(string ptemplate) {
            string cmd = "GisDefineNolPrintTemplate";
            object[] paramList = new object[1];
            paramList[0] = ptemplate;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Write a NOL projection given an EPSG code.
        /// </summary>
        /// 
        /// <param name="projection"> Projection name. </param>
        /// <param name="epsg"> EPSG code. </param>
        public void DefineNolPrj(string projection, int epsg) {
            string cmd = "GisDefineNolPrj";
            object[] paramList = new object[2];
            paramList[0] = projection;
            paramList[1] = epsg;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Write a latitude, longitude projection with given datum.
        /// </summary>
        /// 
        /// <param name="prj"> Projection name. </param>
        /// <param name="lat"> Latitude of projection origin. </param>
        /// <param name="lon"> Longitude of projection origin. </param>
        /// <param name="datum"> Datum name. </param>
        /// <param name="bDeg"> Set to 1 for degrees, 0 for radians. </param>
        public void DefineNolPrjLatLon(string prj, Double lat, Double lon, string datum, int bDeg) {
            string cmd = "GisDefineNolPrjLatLon";
            object[] paramList = new object[5];
            paramList[0] = prj;
            paramList[1] = lat;
            paramList[2] = lon;
            paramList[3] = datum;
            // bDeg selects the unit of lat and lon, with 1 for degrees and 0 for radians per the
            // doc. The numbers themselves are sent unconverted.
            paramList[4] = bDeg;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Write a transverse mercator projection with given datum and units.
        /// </summary>
        /// 
        /// <param name="prj"> Projection name. </param>
        /// <param name="lat"> Latitude of projection origin. </param>
        /// <param name="lon"> Longitude of projection origin. </param>
        /// <param name="datum"> Datum name. </param>
        /// <param name="f0"> Scale factor. </param>
        /// <param name="cx"> False easting. </param>
        /// <param name="cy"> False northing. </param>
        /// <param name="cz"> False height. </param>
        /// <param name="tometre"> Multiplication factor to convert one unit to metres. </param>
        public void DefineNolPrjTm(string prj, Double lat, Double lon, string datum, Double f0, Double cx, Double cy, Double cz, Double tometre) {
            string cmd = "GisDefineNolPrjTm";
            object[] paramList = new object[9];
            paramList[0] = prj;
            paramList[1] = lat;
            paramList[2] = lon;
            paramList[3] = datum;
            paramList[4] = f0;
            paramList[5] = cx;
            paramList[6] = cy;
            paramList[7] = cz;
            // There are nine slots. tometre is the factor from one unit to metres, so a value of
            // 0.3048 makes one unit equal 0.3048 m.
            paramList[8] = tometre;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Write a named view using details of current view.
        /// </summary>
        /// 
        /// <param name="view"> View name. </param>
        public void DefineNolView(string view) {
            string cmd = "GisDefineNolView";
            object[] paramList = new object[1];
            paramList[0] = view;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Delete items from a dataset using list as selection.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        public void Delete(string list) {
            string cmd = "GisDelete";
            object[] paramList = new object[1];
            paramList[0] = list;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Delete composition.
        /// </summary>
        /// 
        /// <param name="name"> Name of composition. </param>
        public void DeleteComposition(string name) {
            string cmd = "GisDeleteComposition";
            object[] paramList = new object[1];
            paramList[0] = name;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Delete point from geometry.
        /// </summary>
        /// 
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="nPt"> Point index. </param>
        public void DeleteGeomPt(int nGeom, int nPt) {
            string cmd = "GisDeleteGeomPt";
            object[] paramList = new object[2];
            paramList[0] = nGeom;
            paramList[1] = nPt;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Delete currently open dataset item.
        /// </summary>
        public void DeleteItem() {
            string cmd = "GisDeleteItem";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Delete a named object.
        /// </summary>
        /// 
        /// <param name="url"> Full object URI. </param>
        public void DeleteObject(string url) {
            string cmd = "GisDeleteObject";
            object[] paramList = new object[1];
            paramList[0] = url;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Delete recordset.
        /// </summary>
        /// 
        /// <param name="rs"> Recordset name. </param>
        public void DeleteRecordset(string rs) {
            string cmd = "GisDeleteRecordset";
            object[] paramList = new object[1];
            paramList[0] = rs;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Describe attribute property.
        /// </summary>
        /// 
        /// <param name="prop"> Mnemonic. </param>
        /// <param name="desc"> Description. </param>
        public void DescribeProperty(string prop, string desc) {
            string cmd = "GisDescribeProperty";
            object[] paramList = new object[2];
            paramList[0] = prop;
            paramList[1] = desc;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Disconnect from a GPS receiver.
        /// </summary>
        public void DisconnectGps() {
            string cmd = "GisDisconnectGps";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Drop an attribute column from a dataset.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="column"> Column name. </param>
        public void DropColumn(int nDataset, string column) {
            string cmd = "GisDropColumn";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = column;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Drop the search index for attribute column in a dataset.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="column"> Column name. </param>
        public void DropColumnIndex(int nDataset, string column) {
            string cmd = "GisDropColumnIndex";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = column;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Empty the group of all features.
        /// </summary>
        public void EmptyGroup() {
            string cmd = "GisEmptyGroup";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Empty a list of all items.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        public void EmptyList(string list) {
            string cmd = "GisEmptyList";
            object[] paramList = new object[1];
            paramList[0] = list;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Enable or disable an overlay theme.
        /// </summary>
        /// 
        /// <param name="pos"> Overlay position. </param>
        /// <param name="nTheme"> Theme number in overlay. </param>
        /// <param name="bEnable"> Boolean to enable or disable. </param>
        public void EnableOverlayTheme(int pos, int nTheme, int bEnable) {
            string cmd = "GisEnableOverlayTheme";
            object[] paramList = new object[3];
            paramList[0] = pos;
            paramList[1] = nTheme;
            paramList[2] = bEnable;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Ensure the given extent is open within the view.
        /// </summary>
        /// 
        /// <param name="x1"> Left. </param>
        /// <param name="y1"> Bottom. </param>
        /// <param name="z1"> Z coordinate. </param>
        /// <param name="x2"> Right. </param>
        /// <param name="y2"> Top. </param>
        /// <param name="z2"> Z coordinate. </param>
        /// <param name="s"> Ratio of map scale. </param>
        public void EnsureOpenWithin(Double x1, Double y1, Double z1, Double x2, Double y2, Double z2, Double s) {
            string cmd = "GisEnsureOpenWithin";
            object[] paramList = new object[7];
            paramList[0] = x1;
            paramList[1] = y1;
            paramList[2] = z1;
            paramList[3] = x2;
            paramList[4] = y2;
            paramList[5] = z2;
            paramList[6] = s;
            // The extent comes in x1, y1, z1, x2, y2, z2 order, with each corner kept together.
            // This is unlike CreateRectangle, which takes x1, y1, x2, y2 with no z values.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Explode an overlay theme by converting to shapes.
        /// </summary>
        /// 
        /// <param name="pos"> Overlay position. </param>
        /// <param name="nTheme"> Theme number in overlay. </param>
        /// <param name="s"> Ratio of symbol scale to attach to resulting shapes. </param>
        public void ExplodeOverlayTheme(int pos, int nTheme, Double s) {
            string cmd = "GisExplodeOverlayTheme";
            object[] paramList = new object[3];
            paramList[0] = pos;
            paramList[1] = nTheme;
            paramList[2] = s;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Fill photo from composition.
        /// </summary>
        /// 
        /// <param name="name"> Name of composition. </param>
        public void FillPhotoFromComposition(string name) {
            string cmd = "GisFillPhotoFromComposition";
            object[] paramList = new object[1];
            paramList[0] = name;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Fill SWD from composition.
        /// </summary>
        /// 
        /// <param name="name"> Name of composition. </param>
        public void FillSwdFromComposition(string name) {
            string cmd = "GisFillSwdFromComposition";
            object[] paramList = new object[1];
            paramList[0] = name;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Get axes projection.
        /// </summary>
        /// 
        /// <param name="projection"> Projection mnemonic. </param>
        public void GetAxesPrj(string projection) {
            string cmd = "GisGetAxesPrj";
            object[] paramList = new object[1];
            paramList[0] = projection;
            // Although these methods are named like getters, they go through DoExecute, which
            // returns nothing. The method returns void and the projection string is only sent, so
            // no value comes back to the caller.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Get projection of dataset.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="projection"> Projection mnemonic. </param>
        public void GetDatasetPrj(int nDataset, string projection) {
            string cmd = "GisGetDatasetPrj";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = projection;
            // This is also a void call despite the Get name. The projection string is an argument,
            // not an output.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Get filter of overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Position. </param>
        /// <param name="filter"> Filter name. </param>
        public void GetOverlayFilter(int pos, string filter) {
            string cmd = "GisGetOverlayFilter";
            object[] paramList = new object[2];
            paramList[0] = pos;
            paramList[1] = filter;
            // This is void, as with the other Get* methods that use DoExecute. The filter name is
            // sent, not returned.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Get schema of overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Position. </param>
        /// <param name="schema"> Schema name. </param>
        public void GetOverlaySchema(int pos, string schema) {
            string cmd = "GisGetOverlaySchema";
            object[] paramList = new object[2];
            paramList[0] = pos;
            paramList[1] = schema;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Get theme of overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Overlay position. </param>
        /// <param name="theme"> Theme name. </param>
        /// <param name="nTheme"> Theme number. </param>
        public void GetOverlayTheme(int pos, string theme, int nTheme) {
            string cmd = "GisGetOverlayTheme";
            object[] paramList = new object[3];
            paramList[0] = pos;
            paramList[1] = theme;
            paramList[2] = nTheme;
            // The theme name goes in slot 1 and the theme number in slot 2. This is void, with no
            // result.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Get view projection.
        /// </summary>
        /// 
        /// <param name="projection"> Projection mnemonic. </param>
        public void GetViewPrj(string projection) {
            string cmd = "GisGetViewPrj";
            object[] paramList = new object[1];
            paramList[0] = projection;
            // This is void. The string is passed to the command and is not filled in.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Import a data source overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Position in Overlays List at which to create overlay. </param>
        /// <param name="clsDataSource"> Source class. "PLZ.DataSource.Gdal". </param>
        /// <param name="parameters"> URL query string style parameters. </param>
        public void ImportDataSourceOverlay(int pos, string clsDataSource, string parameters) {
            string cmd = "GisImportDataSourceOverlay";
            object[] paramList = new object[3];
            paramList[0] = pos;
            paramList[1] = clsDataSource;
            paramList[2] = parameters;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Import an external dataset to position in Overlays List.
        /// </summary>
        /// 
        /// <param name="dataset"> Dataset name. </param>
        /// <param name="pos"> Position. </param>
        public void ImportDataset(string dataset, int pos) {
            string cmd = "GisImportDataset";
            object[] paramList = new object[2];
            paramList[0] = dataset;
            paramList[1] = pos;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Insert an external dataset to position in Datasets List.
        /// </summary>
        /// 
        /// <param name="dataset"> Full filename. </param>
        /// <param name="pos"> Position at which to insert item (0 for first). </param>
        public void InsertDataset(string dataset, int pos) {
            string cmd = "GisInsertDataset";
            object[] paramList = new object[2];
            paramList[0] = dataset;
            paramList[1] = pos;
            // The doc gives 0 as the first position in the Datasets List. The value is sent
            // without any range check.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Insert a theme into an overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Overlay position. </param>
        /// <param name="theme"> Theme name. </param>
        /// <param name="nTheme"> Theme number at which to insert. </param>
        public void InsertOverlayTheme(int pos, string theme, int nTheme) {
            string cmd = "GisInsertOverlayTheme";
            object[] paramList = new object[3];
            paramList[0] = pos;
            paramList[1] = theme;
            paramList[2] = nTheme;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Insert a schema column formula.
        /// </summary>
        /// 
        /// <param name="formula"> Column formula. </param>
        /// <param name="nColumn"> Column number at which to insert. </param>
        public void InsertSchemaColumn(string formula, int nColumn) {
            string cmd = "GisInsertSchemaColumn";
            object[] paramList = new object[2];
            paramList[0] = formula;
            paramList[1] = nColumn;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a new line to a point.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate in axes. </param>
        /// <param name="y"> Y coordinate in axes. </param>
        /// <param name="z"> Z coordinate. </param>
        public void LineTo(Double x, Double y, Double z) {
            string cmd = "GisLineTo";
            object[] paramList = new object[3];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Load a feature table given its name.
        /// </summary>
        /// 
        /// <param name="ftable"> Feature table name. </param>
        public void LoadFeatureTable(string ftable) {
            string cmd = "GisLoadFeatureTable";
            object[] paramList = new object[1];
            paramList[0] = ftable;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Load a schema given its name.
        /// </summary>
        /// 
        /// <param name="schema"> Name of schema to load. </param>
        public void LoadSchema(string schema) {
            string cmd = "GisLoadSchema";
            object[] paramList = new object[1];
            paramList[0] = schema;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Load a theme given its name.
        /// </summary>
        /// 
        /// <param name="theme"> Theme name. </param>
        public void LoadTheme(string theme) {
            string cmd = "GisLoadTheme";
            object[] paramList = new object[1];
            paramList[0] = theme;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Move cursor to before start of recordset.
        /// </summary>
        /// 
        /// <param name="cursor"> Cursor name. </param>
        public void MoveCursorToBegin(string cursor) {
            string cmd = "GisMoveCursorToBegin";
            object[] paramList = new object[1];
            paramList[0] = cursor;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Move cursor to after end of recordset.
        /// </summary>
        /// 
        /// <param name="cursor"> Cursor name. </param>
        public void MoveCursorToEnd(string cursor) {
            string cmd = "GisMoveCursorToEnd";
            object[] paramList = new object[1];
            paramList[0] = cursor;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Transform list items by moving, scaling and rotating.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="x"> X coordinate to move list by. </param>
        /// <param name="y"> Y coordinate to move list by. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <param name="a"> Angle to rotate list by. </param>
        /// <param name="s"> Ratio to scale list by. </param>
        public void MoveList(string list, Double x, Double y, Double z, Double a, Double s) {
            string cmd = "GisMoveList";
            object[] paramList = new object[6];
            paramList[0] = list;
            paramList[1] = x;
            paramList[2] = y;
            paramList[3] = z;
            paramList[4] = a;
            paramList[5] = s;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Move current point to a new point.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate in axes. </param>
        /// <param name="y"> Y coordinate in axes. </param>
        /// <param name="z"> Z coordinate. </param>
        public void MoveTo(Double x, Double y, Double z) {
            string cmd = "GisMoveTo";
            object[] paramList = new object[3];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Close a NOL file.
        /// </summary>
        /// 
        /// <param name="nPos"> Position (0 to GetNumNol()-1). </param>
        /// <param name="bSave"> Boolean to save changes (or discard if 0). </param>
        public void NolClose(int nPos, int bSave) {
            string cmd = "GisNolClose";
            object[] paramList = new object[2];
            paramList[0] = nPos;
            paramList[1] = bSave;
            // nPos is expected in the range 0 to GetNumNol()-1 according to the doc. Nothing here
            // enforces that range.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Compact a NOL file.
        /// </summary>
        /// 
        /// <param name="nPos"> Position (0 to GetNumNol()-1). </param>
        public void NolCompact(int nPos) {
            string cmd = "GisNolCompact";
            object[] paramList = new object[1];
            paramList[0] = nPos;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a new NOL file.
        /// </summary>
        /// 
        /// <param name="filename"> Output filename. </param>
        public void NolCreate(string filename) {
            string cmd = "GisNolCreate";
            object[] paramList = new object[1];
            paramList[0] = filename;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Insert a NOL file at a position in the list.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="nPos"> Required position in the list. </param>
        /// <param name="bReadOnly"> Boolean to insert read-only. </param>
        public void NolInsert(string filename, int nPos, int bReadOnly) {
            string cmd = "GisNolInsert";
            object[] paramList = new object[3];
            paramList[0] = filename;
            paramList[1] = nPos;
            paramList[2] = bReadOnly;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Change whether the application should own the NOL file.
        /// </summary>
        /// 
        /// <param name="nPos"> Position (0 to GetNumNol()-1). </param>
        /// <param name="bOwn"> Boolean to own or release. </param>
        public void NolOwn(int nPos, int bOwn) {
            string cmd = "GisNolOwn";
            object[] paramList = new object[2];
            paramList[0] = nPos;
            paramList[1] = bOwn;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Save a NOL file.
        /// </summary>
        /// 
        /// <param name="nPos"> Position (0 to GetNumNol()-1). </param>
        public void NolSave(int nPos) {
            string cmd = "GisNolSave";
            object[] paramList = new object[1];
            paramList[0] = nPos;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Locate and open item closest to given axes point within given tolerance.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate. </param>
        /// <param name="y"> Y coordinate. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <param name="r"> Radius. </param>
        /// <param name="stat"> Statuses. </param>
        /// <param name="filter"> Filter. </param>
        public void OpenClosestItem(Double x, Double y, Double z, Double r, string stat, string filter) {
            string cmd = "GisOpenClosestItem";
            object[] paramList = new object[6];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            paramList[3] = r;
            paramList[4] = stat;
            paramList[5] = filter;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open dataset item by restoring a bookmark.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="bookmark"> Bookmark to restore. </param>
        public void OpenCursorDatasetItem(int nDataset, object bookmark) {
            string cmd = "GisOpenCursorDatasetItem";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = bookmark;
            // The bookmark is typed as object and placed in the array as it is, so its runtime
            // type is what the command receives.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open item at the cursor's current record.
        /// </summary>
        /// 
        /// <param name="cursor"> Cursor name. </param>
        public void OpenCursorItem(string cursor) {
            string cmd = "GisOpenCursorItem";
            object[] paramList = new object[1];
            paramList[0] = cursor;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set active dataset and open item.
        /// </summary>
        /// 
        /// <param name="dataset"> Filename of dataset. </param>
        /// <param name="id"> Item unique number. </param>
        public void OpenDatasetItem(string dataset, int id) {
            string cmd = "GisOpenDatasetItem";
            object[] paramList = new object[2];
            paramList[0] = dataset;
            paramList[1] = id;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set already opened dataset and open item.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="id"> Item unique number. </param>
        public void OpenExistingDatasetItem(int nDataset, int id) {
            string cmd = "GisOpenExistingDatasetItem";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = id;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open item using criteria.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="formula"> Value List Formula. </param>
        public void OpenFormulaItem(int nDataset, string formula) {
            string cmd = "GisOpenFormulaItem";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = formula;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open item from active dataset with a given id.
        /// </summary>
        /// 
        /// <param name="id"> Item unique number. </param>
        public void OpenItem(int id) {
            string cmd = "GisOpenItem";
            object[] paramList = new object[1];
            paramList[0] = id;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open item referenced from list.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="n"> Zero-based position in list. </param>
        public void OpenList(string list, int n) {
            string cmd = "GisOpenList";
            object[] paramList = new object[2];
            paramList[0] = list;
            paramList[1] = n;
            // n is zero-based, so the first item in the list is 0.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open a cursor on a list of items.
        /// </summary>
        /// 
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="list"> List name. </param>
        /// <param name="fields"> Fields to open. </param>
        public void OpenListCursor(string cursor, string list, string fields) {
            string cmd = "GisOpenListCursor";
            object[] paramList = new object[3];
            paramList[0] = cursor;
            paramList[1] = list;
            paramList[2] = fields;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open cursor for overlay.
        /// </summary>
        /// 
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="pos"> Overlay position. </param>
        /// <param name="fields"> Fields to open. </param>
        /// <param name="bForwardOnly"> Open a forward-only cursor? </param>
        public void OpenOverlayCursor(string cursor, int pos, string fields, int bForwardOnly) {
            string cmd = "GisOpenOverlayCursor";
            object[] paramList = new object[4];
            paramList[0] = cursor;
            paramList[1] = pos;
            paramList[2] = fields;
            paramList[3] = bForwardOnly;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set active overlay and open item.
        /// </summary>
        /// 
        /// <param name="pos"> Overlay position. </param>
        /// <param name="id"> Item unique number. </param>
        public void OpenOverlayItem(int pos, int id) {
            string cmd = "GisOpenOverlayItem";
            object[] paramList = new object[2];
            paramList[0] = pos;
            paramList[1] = id;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Make sorted duplicate of cursor.
        /// </summary>
        /// 
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="sourceCursor"> Source cursor name. </param>
        /// <param name="nField"> Field to sort cursor by. </param>
        /// <param name="bAscending"> Sort ascending? </param>
        public void OpenSortedCursor(string cursor, string sourceCursor, int nField, int bAscending) {
            string cmd = "GisOpenSortedCursor";
            object[] paramList = new object[4];
            paramList[0] = cursor;
            paramList[1] = sourceCursor;
            paramList[2] = nField;
            paramList[3] = bAscending;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Change whether the application should own the dataset.
        /// </summary>
        /// 
        /// <param name="dataset"> Dataset name. </param>
        /// <param name="bOwn"> Boolean to own or release. </param>
        public void OwnDataset(string dataset, int bOwn) {
            string cmd = "GisOwnDataset";
            object[] paramList = new object[2];
            paramList[0] = dataset;
            paramList[1] = bOwn;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Pause the GPS replay session.
        /// </summary>
        public void PauseGpsReplay() {
            string cmd = "GisPauseGpsReplay";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Add a grid to photo.
        /// </summary>
        public void PhotoGrid() {
            string cmd = "GisPhotoGrid";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Place group at new location.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate in axes. </param>
        /// <param name="y"> Y coordinate in axes. </param>
        /// <param name="z"> Z coordinate. </param>
        public void PlaceGroup(Double x, Double y, Double z) {
            string cmd = "GisPlaceGroup";
            object[] paramList = new object[3];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Place a print template onto the paper.
        /// </summary>
        /// 
        /// <param name="ptemplate"> Print template name. </param>
        /// <param name="a"> Angle. </param>
        /// <param name="s"> Scale. </param>
        public void PlacePrintTemplate(string ptemplate, Double a, Double s) {
            string cmd = "GisPlacePrintTemplate";
            object[] paramList = new object[3];
            paramList[0] = ptemplate;
            paramList[1] = a;
            paramList[2] = s;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Recall an existing view on the current Map Display Window.
        /// </summary>
        /// 
        /// <param name="view"> View name. </param>
        public void RecallNolView(string view) {
            string cmd = "GisRecallNolView";
            object[] paramList = new object[1];
            paramList[0] = view;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Refresh data from disk in dataset.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        public void RefreshDataset(int nDataset) {
            string cmd = "GisRefreshDataset";
            object[] paramList = new object[1];
            paramList[0] = nDataset;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Refresh the join table of an overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Overlay position. </param>
        public void RefreshOverlayJoinTable(int pos) {
            string cmd = "GisRefreshOverlayJoinTable";
            object[] paramList = new object[1];
            paramList[0] = pos;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Register a class for a group item type.
        /// </summary>
        /// 
        /// <param name="clsName"> Class type. </param>
        public void RegisterGroupType(string clsName) {
            string cmd = "GisRegisterGroupType";
            object[] paramList = new object[1];
            paramList[0] = clsName;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Remove an attribute definition.
        /// </summary>
        /// 
        /// <param name="mnem"> Mnemonic. </param>
        public void RemoveAtt(string mnem) {
            string cmd = "GisRemoveAtt";
            object[] paramList = new object[1];
            paramList[0] = mnem;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Remove new items from list.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        public void RemoveFromList(string list) {
            string cmd = "GisRemoveFromList";
            object[] paramList = new object[1];
            paramList[0] = list;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Remove list attribute value.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="mnem"> Attribute name. </param>
        public void RemoveListAtt(string list, string mnem) {
            string cmd = "GisRemoveListAtt";
            object[] paramList = new object[2];
            paramList[0] = list;
            paramList[1] = mnem;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Remove an overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Position. </param>
        public void RemoveOverlay(int pos) {
            string cmd = "GisRemoveOverlay";
            object[] paramList = new object[1];
            paramList[0] = pos;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Remove a theme from an overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Overlay position. </param>
        /// <param name="nTheme"> Theme number. </param>
        public void RemoveOverlayTheme(int pos, int nTheme) {
            string cmd = "GisRemoveOverlayTheme";
            object[] paramList = new object[2];
            paramList[0] = pos;
            paramList[1] = nTheme;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Remove a schema column.
        /// </summary>
        /// 
        /// <param name="nColumn"> Column number. </param>
        public void RemoveSchemaColumn(int nColumn) {
            string cmd = "GisRemoveSchemaColumn";
            object[] paramList = new object[1];
            paramList[0] = nColumn;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Reorder overlay position in Overlays List.
        /// </summary>
        /// 
        /// <param name="oldPos"> Position of overlay in Overlays List to move. </param>
        /// <param name="newPos"> Position in Overlays List at which to move overlay. </param>
        public void ReorderOverlay(int oldPos, int newPos) {
            string cmd = "GisReorderOverlay";
            object[] paramList = new object[2];
            paramList[0] = oldPos;
            paramList[1] = newPos;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Start a GPS session replaying a log file.
        /// </summary>
        /// 
        /// <param name="filename"> Filename of log file. </param>
        /// <param name="replayrate"> Replay rate. </param>
        /// <param name="flags"> GPS bitmask flags. </param>
        public void ReplayGpsLog(string filename, int replayrate, int flags) {
            string cmd = "GisReplayGpsLog";
            object[] paramList = new object[3];
            paramList[0] = filename;
            paramList[1] = replayrate;
            paramList[2] = flags;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Save current window to a bitmap or metafile.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="typeBitmap"> Type of bitmap or metafile. </param>
        public void SaveBitmap(string filename, int typeBitmap) {
            string cmd = "GisSaveBitmap";
            object[] paramList = new object[2];
            paramList[0] = filename;
            paramList[1] = typeBitmap;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Save dataset.
        /// </summary>
        /// 
        /// <param name="dataset"> Dataset name. </param>
        public void SaveDataset(string dataset) {
            string cmd = "GisSaveDataset";
            object[] paramList = new object[1];
            paramList[0] = dataset;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set axes projection.
        /// </summary>
        /// 
        /// <param name="projection"> Projection mnemonic. </param>
        public void SetAxesPrj(string projection) {
            string cmd = "GisSetAxesPrj";
            object[] paramList = new object[1];
            paramList[0] = projection;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set combined filter clause.
        /// </summary>
        /// 
        /// <param name="filter"> Combined filter name. </param>
        /// <param name="aclass"> Class. </param>
        /// <param name="flag"> Flag. </param>
        /// <param name="clause"> Clause. </param>
        public void SetCombinedFilterClause(string filter, string aclass, int flag, string clause) {
            string cmd = "GisSetCombinedFilterClause";
            object[] paramList = new object[4];
            paramList[0] = filter;
            paramList[1] = aclass;
            paramList[2] = flag;
            paramList[3] = clause;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set coordinate units and precision when converted to text.
        /// </summary>
        /// 
        /// <param name="ndim"> Number of dimensions. </param>
        /// <param name="units"> Units value. </param>
        /// <param name="places"> Number of decimal places. </param>
        public void SetCoordUnits(int ndim, int units, int places) {
            string cmd = "GisSetCoordUnits";
            object[] paramList = new object[3];
            paramList[0] = ndim;
            paramList[1] = units;
            paramList[2] = places;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set projection of dataset.
        /// </summary>
        /// 
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="projection"> Projection mnemonic. </param>
        public void SetDatasetPrj(int nDataset, string projection) {
            string cmd = "GisSetDatasetPrj";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = projection;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set Float Property.
        /// </summary>
        /// 
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <param name="value"> Property value. </param>
        public void SetFlt(int objectType, int nObject, string propertyName, Double value) {
            string cmd = "GisSetFlt";
            object[] paramList = new object[4];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = propertyName;
            paramList[3] = value;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set the gazetteer view.
        /// </summary>
        /// 
        /// <param name="clsGazetteer"> Gazetteer class, e.g. "PLZ.Gazetteer.Nol". </param>
        /// <param name="parameters"> URL query string style parameters. </param>
        public void SetGazetteerView(string clsGazetteer, string parameters) {
            string cmd = "GisSetGazetteerView";
            object[] paramList = new object[2];
            paramList[0] = clsGazetteer;
            paramList[1] = parameters;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set geometry point coordinate.
        /// </summary>
        /// 
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="nPt"> Index of point in geometry. </param>
        /// <param name="x"> X coordinate. </param>
        /// <param name="y"> Y coordinate. </param>
        /// <param name="z"> Z coordinate. </param>
        public void SetGeomPt(int nGeom, int nPt, Double x, Double y, Double z) {
            string cmd = "GisSetGeomPt";
            object[] paramList = new object[5];
            paramList[0] = nGeom;
            paramList[1] = nPt;
            paramList[2] = x;
            paramList[3] = y;
            paramList[4] = z;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set the bulge of a geometry segment.
        /// </summary>
        /// 
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="nSeg"> Index of segment. </param>
        /// <param name="bulge"> Bulge (tan(angle/4)). </param>
        public void SetGeomSegBulge(int nGeom, int nSeg, Double bulge) {
            string cmd = "GisSetGeomSegBulge";
            object[] paramList = new object[3];
            paramList[0] = nGeom;
            paramList[1] = nSeg;
            paramList[2] = bulge;
            // The bulge is tan(angle/4). A semicircular arc, with an angle of 180°, gives tan(45°)
            // = 1.0, and a straight segment gives 0.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set Integer Property.
        /// </summary>
        /// 
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <param name="value"> Property value. </param>
        public void SetInt(int objectType, int nObject, string propertyName, int value) {
            string cmd = "GisSetInt";
            object[] paramList = new object[4];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = propertyName;
            paramList[3] = value;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set floating point attribute value of list.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <param name="value"> Attribute value. </param>
        public void SetListFlt(string list, string propertyName, Double value) {
            string cmd = "GisSetListFlt";
            object[] paramList = new object[3];
            paramList[0] = list;
            paramList[1] = propertyName;
            paramList[2] = value;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set list formula.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <param name="formula"> Formula. </param>
        public void SetListFormula(string list, string propertyName, string formula) {
            string cmd = "GisSetListFormula";
            object[] paramList = new object[3];
            paramList[0] = list;
            paramList[1] = propertyName;
            paramList[2] = formula;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set integer attribute value of list.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <param name="value"> Attribute value. </param>
        public void SetListInt(string list, string propertyName, int value) {
            string cmd = "GisSetListInt";
            object[] paramList = new object[3];
            paramList[0] = list;
            paramList[1] = propertyName;
            paramList[2] = value;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set attribute value of list.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <param name="value"> Attribute value. Can be int, float or string. </param>
        public void SetListProperty(string list, string propertyName, object value) {
            string cmd = "GisSetListProperty";
            object[] paramList = new object[3];
            paramList[0] = list;
            paramList[1] = propertyName;
            // The value keeps its runtime type when it is stored, so an int, a double and a string
            // reach the command as different boxed types.
            paramList[2] = value;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set string value of list.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <param name="value"> Property value. </param>
        public void SetListStr(string list, string propertyName, string value) {
            string cmd = "GisSetListStr";
            object[] paramList = new object[3];
            paramList[0] = list;
            paramList[1] = propertyName;
            paramList[2] = value;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set the dataset that an overlay is referring to.
        /// </summary>
        /// 
        /// <param name="pos"> Position of overlay in Overlays List. </param>
        /// <param name="nDataset"> Dataset number that overlay will refer to. </param>
        public void SetOverlayDataset(int pos, int nDataset) {
            string cmd = "GisSetOverlayDataset";
            object[] paramList = new object[2];
            paramList[0] = pos;
            paramList[1] = nDataset;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set filter of overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Position. </param>
        /// <param name="filter"> Filter name. </param>
        public void SetOverlayFilter(int pos, string filter) {
            string cmd = "GisSetOverlayFilter";
            object[] paramList = new object[2];
            paramList[0] = pos;
            paramList[1] = filter;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set the join table of an overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Position of overlay in Overlays List. </param>
        /// <param name="rs"> Recordset name. </param>
        /// <param name="formula"> Value List Formula for join values. </param>
        /// <param name="tablecolumn"> Table column. </param>
        /// <param name="bOneToMany"> Is join one-to-many? </param>
        public void SetOverlayJoinTable(int pos, string rs, string formula, string tablecolumn, int bOneToMany) {
            string cmd = "GisSetOverlayJoinTable";
            object[] paramList = new object[5];
            paramList[0] = pos;
            paramList[1] = rs;
            paramList[2] = formula;
            paramList[3] = tablecolumn;
            paramList[4] = bOneToMany;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set schema of overlay.
        /// </summary>
        /// 
        /// <param name="pos"> Position. </param>
        /// <param name="schema"> Schema name. </param>
        public void SetOverlaySchema(int pos, string schema) {
            string cmd = "GisSetOverlaySchema";
            object[] paramList = new object[2];
            paramList[0] = pos;
            paramList[1] = schema;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set world position of centre of photo.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate in axes. </param>
        /// <param name="y"> Y coordinate in axes. </param>
        /// <param name="z"> Z coordinate. </param>
        public void SetPhotoWorldCentre(Double x, Double y, Double z) {
            string cmd = "GisSetPhotoWorldCentre";
            object[] paramList = new object[3];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set profile string value.
        /// </summary>
        /// 
        /// <param name="propertyName"> Property name. </param>
        /// <param name="value"> Property value. </param>
        public void SetProfileStr(string propertyName, string value) {
            string cmd = "GisSetProfileStr";
            object[] paramList = new object[2];
            paramList[0] = propertyName;
            paramList[1] = value;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set object attribute value.
        /// </summary>
        /// 
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <param name="value"> Property value. Can be int, float or string. </param>
        public void SetProperty(int objectType, int nObject, string propertyName, object value) {
            string cmd = "GisSetProperty";
            object[] paramList = new object[4];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = propertyName;
            // The value's runtime type is sent as it is. Passing 1 sends an Int32 and passing 1.0
            // sends a Double.
            paramList[3] = value;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set string value of object.
        /// </summary>
        /// 
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <param name="value"> Property value. </param>
        public void SetStr(int objectType, int nObject, string propertyName, string value) {
            string cmd = "GisSetStr";
            object[] paramList = new object[4];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = propertyName;
            paramList[3] = value;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set preferred map units.
        /// </summary>
        /// 
        /// <param name="units"> Units name. </param>
        /// <param name="places"> Decimal places. </param>
        public void SetUnits(string units, int places) {
            string cmd = "GisSetUnits";
            object[] paramList = new object[2];
            paramList[0] = units;
            paramList[1] = places;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set axes coordinated extent of current view and redraw.
        /// </summary>
        /// 
        /// <param name="x1"> Left (axes units). </param>
        /// <param name="y1"> Bottom (axes units). </param>
        /// <param name="z1"> Z coordinate. </param>
        /// <param name="x2"> Right (axes units). </param>
        /// <param name="y2"> Top (axes units). </param>
        /// <param name="z2"> Z coordinate. </param>
        public void SetViewExtent(Double x1, Double y1, Double z1, Double x2, Double y2, Double z2) {
            string cmd = "GisSetViewExtent";
            object[] paramList = new object[6];
            paramList[0] = x1;
            paramList[1] = y1;
            paramList[2] = z1;
            paramList[3] = x2;
            paramList[4] = y2;
            paramList[5] = z2;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set view projection.
        /// </summary>
        /// 
        /// <param name="projection"> Projection mnemonic. </param>
        public void SetViewPrj(string projection) {
            string cmd = "GisSetViewPrj";
            object[] paramList = new object[1];
            paramList[0] = projection;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Start a GPS session logging data to a file.
        /// </summary>
        /// 
        /// <param name="filename"> Filename of log file. </param>
        public void StartGpsLog(string filename) {
            string cmd = "GisStartGpsLog";
            object[] paramList = new object[1];
            paramList[0] = filename;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Stop the GPS logging session.
        /// </summary>
        public void StopGpsLog() {
            string cmd = "GisStopGpsLog";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Stop the GPS replay session.
        /// </summary>
        public void StopGpsReplay() {
            string cmd = "GisStopGpsReplay";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Store current line as area.
        /// </summary>
        public void StoreAsArea() {
            string cmd = "GisStoreAsArea";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Store current line.
        /// </summary>
        public void StoreAsLine() {
            string cmd = "GisStoreAsLine";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Store currently defined schema.
        /// </summary>
        /// 
        /// <param name="schema"> Definition name. </param>
        public void StoreSchema(string schema) {
            string cmd = "GisStoreSchema";
            object[] paramList = new object[1];
            paramList[0] = schema;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Store currently defined theme.
        /// </summary>
        /// 
        /// <param name="theme"> Definition name. </param>
        public void StoreTheme(string theme) {
            string cmd = "GisStoreTheme";
            object[] paramList = new object[1];
            paramList[0] = theme;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Update currently open item from cursor.
        /// </summary>
        /// 
        /// <param name="cursor"> Cursor name. </param>
        public void UpdateCursorItem(string cursor) {
            string cmd = "GisUpdateCursorItem";
            object[] paramList = new object[1];
            paramList[0] = cursor;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Update currently open item.
        /// </summary>
        public void UpdateItem() {
            string cmd = "GisUpdateItem";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Write a named object.
        /// </summary>
        /// 
        /// <param name="url"> URL naming the object. </param>
        /// <param name="contenttype"> Content mime type. </param>
        /// <param name="content"> Content of object. </param>
        public void UpdateObject(string url, string contenttype, object content) {
            string cmd = "GisUpdateObject";
            object[] paramList = new object[3];
            paramList[0] = url;
            paramList[1] = contenttype;
            paramList[2] = content;
            // The content goes out as whatever object the caller supplied. The MIME type string is
            // not checked against it.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Zoom to extent.
        /// </summary>
        public void ZoomExtent() {
            string cmd = "GisZoomExtent";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Zoom view by a given factor.
        /// </summary>
        /// 
        /// <param name="f"> Zoom factor. </param>
        public void ZoomView(Double f) {
            string cmd = "GisZoomView";
            object[] paramList = new object[1];
            paramList[0] = f;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Activate window by number.
        /// </summary>
        /// 
        /// <param name="number"> Window number. </param>
        public void ActivateWnd(int number) {
            string cmd = "GisActivateWnd";
            object[] paramList = new object[1];
            paramList[0] = number;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Exit the application.
        /// </summary>
        /// 
        /// <param name="savecode"> Tells application what to ask about saving. </param>
        public void Exit(int savecode) {
            string cmd = "GisExit";
            object[] paramList = new object[1];
            paramList[0] = savecode;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Close current simple workspace definition.
        /// </summary>
        /// 
        /// <param name="savecode"> Save code. </param>
        public void SwdClose(int savecode) {
            string cmd = "GisSwdClose";
            object[] paramList = new object[1];
            paramList[0] = savecode;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a new simple workspace definition.
        /// </summary>
        public void SwdNew() {
            string cmd = "GisSwdNew";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a new simple workspace definition from saved template.
        /// </summary>
        /// 
        /// <param name="template"> Filename of template (*.swt). </param>
        public void SwdNewFromSwt(string template) {
            string cmd = "GisSwdNewFromSwt";
            object[] paramList = new object[1];
            paramList[0] = template;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a new map display window.
        /// </summary>
        /// 
        /// <param name="x1"> Left. </param>
        /// <param name="y1"> Bottom. </param>
        /// <param name="z1"> Z coordinate. </param>
        /// <param name="x2"> Right. </param>
        /// <param name="y2"> Top. </param>
        /// <param name="z2"> Z coordinate. </param>
        public void SwdNewWindow(Double x1, Double y1, Double z1, Double x2, Double y2, Double z2) {
            string cmd = "GisSwdNewWindow";
            object[] paramList = new object[6];
            paramList[0] = x1;
            paramList[1] = y1;
            paramList[2] = z1;
            paramList[3] = x2;
            paramList[4] = y2;
            paramList[5] = z2;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a new table window.
        /// </summary>
        public void SwdNewWindowTable() {
            string cmd = "GisSwdNewWindowTable";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open an existing simple workspace definition.
        /// </summary>
        /// 
        /// <param name="filename"> Filename of simple workspace definition (*.swd). </param>
        /// <param name="unused"> Unused. Set to 0. </param>
        public void SwdOpen(string filename, int unused) {
            string cmd = "GisSwdOpen";
            object[] paramList = new object[2];
            paramList[0] = filename;
            paramList[1] = unused;
            // The doc asks for unused to be 0, but it is sent as given.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Save current simple workspace definition.
        /// </summary>
        public void SwdSave() {
            string cmd = "GisSwdSave";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Save current simple workspace definition with new filename.
        /// </summary>
        /// 
        /// <param name="filename"> Filename of simple workspace definition (*.swd). </param>
        public void SwdSaveAs(string filename) {
            string cmd = "GisSwdSaveAs";
            object[] paramList = new object[1];
            paramList[0] = filename;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Save current simple workspace definition as template (*.swt).
        /// </summary>
        /// 
        /// <param name="filename"> Filename of template (*.swt). </param>
        public void SwdSaveAsSwt(string filename) {
            string cmd = "GisSwdSaveAsSwt";
            object[] paramList = new object[1];
            paramList[0] = filename;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Close current simple workspace template.
        /// </summary>
        /// 
        /// <param name="savecode"> Save code. </param>
        public void SwtClose(int savecode) {
            string cmd = "GisSwtClose";
            object[] paramList = new object[1];
            paramList[0] = savecode;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create a new simple workspace template.
        /// </summary>
        public void SwtNew() {
            string cmd = "GisSwtNew";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open an existing simple workspace template.
        /// </summary>
        /// 
        /// <param name="filename"> Filename of simple workspace template (*.swt). </param>
        public void SwtOpen(string filename) {
            string cmd = "GisSwtOpen";
            object[] paramList = new object[1];
            paramList[0] = filename;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Save current simple workspace template.
        /// </summary>
        public void SwtSave() {
            string cmd = "GisSwtSave";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Save current simple workspace template with new filename.
        /// </summary>
        /// 
        /// <param name="filename"> Filename of simple workspace template (*.swt). </param>
        public void SwtSaveAs(string filename) {
            string cmd = "GisSwtSaveAs";
            object[] paramList = new object[1];
            paramList[0] = filename;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Update the workspace window.
        /// </summary>
        public void UpdateWorkspaceWindow() {
            string cmd = "GisUpdateWorkspaceWindow";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Close the workspace.
        /// </summary>
        /// 
        /// <param name="savecode"> Save code. </param>
        public void WorkspaceClose(int savecode) {
            string cmd = "GisWorkspaceClose";
            object[] paramList = new object[1];
            paramList[0] = savecode;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open a workspace.
        /// </summary>
        /// 
        /// <param name="folder"> Name of workspace folder. </param>
        /// <param name="savecode"> Save code. </param>
        public void WorkspaceOpen(string folder, int savecode) {
            string cmd = "GisWorkspaceOpen";
            object[] paramList = new object[2];
            paramList[0] = folder;
            paramList[1] = savecode;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Allow a list of commands.
        /// </summary>
        /// 
        /// <param name="flag"> Boolean to allow. </param>
        /// <param name="listcom"> Named commands, separated by |. </param>
        public void AllowCommands(int flag, string listcom) {
            string cmd = "GisAllowCommands";
            object[] paramList = new object[2];
            paramList[0] = flag;
            paramList[1] = listcom;
            // The flag comes first and the command list second. Commands are separated by "|"
            // inside one string, not passed as separate arguments.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Run the command described by its name.
        /// </summary>
        /// 
        /// <param name="comname"> Name of command. </param>
        public void CallCommand(string comname) {
            string cmd = "GisCallCommand";
            object[] paramList = new object[1];
            paramList[0] = comname;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Copy list items to clipboard.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="bDelete"> Empty list when completed? </param>
        public void Copy(string list, int bDelete) {
            string cmd = "GisCopy";
            object[] paramList = new object[2];
            paramList[0] = list;
            paramList[1] = bDelete;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Create list from current selection.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        public void CreateListFromSelection(string list) {
            string cmd = "GisCreateListFromSelection";
            object[] paramList = new object[1];
            paramList[0] = list;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Deselect all items.
        /// </summary>
        public void DeselectAll() {
            string cmd = "GisDeselectAll";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Run the command described by its name.
        /// </summary>
        /// 
        /// <param name="comname"> Name of command. </param>
        public void DoCommand(string comname) {
            string cmd = "GisDoCommand";
            object[] paramList = new object[1];
            paramList[0] = comname;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Draw list items.
        /// </summary>
        /// 
        /// <param name="drawcode"> Draw code. </param>
        /// <param name="list"> List name. </param>
        /// <param name="pen"> Pen name, or empty string for none. </param>
        /// <param name="brush"> Brush name, or empty string for none. </param>
        /// <param name="shape"> Shape name, or empty string for none. </param>
        /// <param name="font"> Font name, or empty string for no text. </param>
        public void DrawList(int drawcode, string list, string pen, string brush, string shape, string font) {
            string cmd = "GisDrawList";
            object[] paramList = new object[6];
            paramList[0] = drawcode;
            paramList[1] = list;
            paramList[2] = pen;
            paramList[3] = brush;
            paramList[4] = shape;
            paramList[5] = font;
            // Empty strings for pen, brush, shape or font mean none, according to the doc. null is
            // sent as null.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Run the export command described by its class.
        /// </summary>
        /// 
        /// <param name="clsExport"> Class ("PLZ.Export.Bitmap.Gif"). </param>
        /// <param name="filename"> Filename. </param>
        /// <param name="parameters"> URL query string style parameters. </param>
        public void Export(string clsExport, string filename, string parameters) {
            string cmd = "GisExport";
            object[] paramList = new object[3];
            paramList[0] = clsExport;
            paramList[1] = filename;
            paramList[2] = parameters;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Export drawing in current window to a BDS dataset.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="precision"> Precision. </param>
        public void ExportBds(string filename, int precision) {
            string cmd = "GisExportBds";
            object[] paramList = new object[2];
            paramList[0] = filename;
            paramList[1] = precision;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Export drawing in current window to bitmap format.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="bMono"> Save a monochrome bitmap? </param>
        /// <param name="w"> Required width in pixels. </param>
        /// <param name="h"> Required height in pixels. </param>
        public void ExportBmp(string filename, int bMono, int w, int h) {
            string cmd = "GisExportBmp";
            object[] paramList = new object[4];
            paramList[0] = filename;
            paramList[1] = bMono;
            paramList[2] = w;
            paramList[3] = h;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Export cursor dataset to external dataset.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="pos"> Overlay position. </param>
        public void ExportCursorDataset(string filename, int pos) {
            string cmd = "GisExportCursorDataset";
            object[] paramList = new object[2];
            paramList[0] = filename;
            paramList[1] = pos;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Export drawing in current window to GIF bitmap format.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="w"> Required width in pixels. </param>
        /// <param name="h"> Required height in pixels. </param>
        public void ExportGif(string filename, int w, int h) {
            string cmd = "GisExportGif";
            object[] paramList = new object[3];
            paramList[0] = filename;
            paramList[1] = w;
            paramList[2] = h;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Export drawing in current window to JPEG bitmap format.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="w"> Required width in pixels. </param>
        /// <param name="h"> Required height in pixels. </param>
        public void ExportJpeg(string filename, int w, int h) {
            string cmd = "GisExportJpeg";
            object[] paramList = new object[3];
            paramList[0] = filename;
            paramList[1] = w;
            paramList[2] = h;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Export list to external dataset.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        /// <param name="clsExport"> Export dataset class name, e.g. "PLZ.Dataset.Text". </param>
        /// <param name="filename"> Filename. </param>
        /// <param name="parameters"> URL query string style parameters. </param>
        public void ExportList(string list, string clsExport, string filename, string parameters) {
            string cmd = "GisExportList";
            object[] paramList = new object[4];
            paramList[0] = list;
            paramList[1] = clsExport;
            paramList[2] = filename;
            paramList[3] = parameters;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Export drawing in current window to PDF format.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="paperFormat"> Paper format. </param>
        /// <param name="parameters"> URL query string style parameters. </param>
        public void ExportPdf(string filename, string paperFormat, string parameters) {
            string cmd = "GisExportPdf";
            object[] paramList = new object[3];
            paramList[0] = filename;
            paramList[1] = paperFormat;
            paramList[2] = parameters;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Export drawing in current window to PNG bitmap format.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="w"> Required width in pixels. </param>
        /// <param name="h"> Required height in pixels. </param>
        public void ExportPng(string filename, int w, int h) {
            string cmd = "GisExportPng";
            object[] paramList = new object[3];
            paramList[0] = filename;
            paramList[1] = w;
            paramList[2] = h;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Run the raster export command described by its class.
        /// </summary>
        /// 
        /// <param name="clsExport"> Class ("PLZ.Export.Bitmap.Gif"). </param>
        /// <param name="filename"> Filename. </param>
        /// <param name="parameters"> URL query string style parameters. </param>
        public void ExportRaster(string clsExport, string filename, string parameters) {
            string cmd = "GisExportRaster";
            object[] paramList = new object[3];
            paramList[0] = clsExport;
            paramList[1] = filename;
            paramList[2] = parameters;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Export drawing in current window to TIFF bitmap format.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="w"> Required width in pixels. </param>
        /// <param name="h"> Required height in pixels. </param>
        /// <param name="tiffType"> TIFF type. </param>
        /// <param name="bNormalised"> Normalised? </param>
        public void ExportTiff(string filename, int w, int h, int tiffType, int bNormalised) {
            string cmd = "GisExportTiff";
            object[] paramList = new object[5];
            paramList[0] = filename;
            paramList[1] = w;
            paramList[2] = h;
            paramList[3] = tiffType;
            paramList[4] = bNormalised;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Export drawing in current window to WMF file.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        public void ExportWmf(string filename) {
            string cmd = "GisExportWmf";
            object[] paramList = new object[1];
            paramList[0] = filename;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Pop-up a message box.
        /// </summary>
        /// 
        /// <param name="message"> Message text. </param>
        public void Message(string message) {
            string cmd = "GisMessage";
            object[] paramList = new object[1];
            paramList[0] = message;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open item from selection list.
        /// </summary>
        /// 
        /// <param name="nsel"> Selected item number, zero-based. </param>
        public void OpenSel(int nsel) {
            string cmd = "GisOpenSel";
            object[] paramList = new object[1];
            paramList[0] = nsel;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Paste from the clipboard.
        /// </summary>
        public void Paste() {
            string cmd = "GisPaste";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Paste file.
        /// </summary>
        /// 
        /// <param name="filename"> Filename. </param>
        /// <param name="bLinked"> Paste as linked? </param>
        public void PasteFrom(string filename, int bLinked) {
            string cmd = "GisPasteFrom";
            object[] paramList = new object[2];
            paramList[0] = filename;
            paramList[1] = bLinked;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Ask user for a text string.
        /// </summary>
        /// 
        /// <param name="prompt"> Prompt text. </param>
        public void Prompt(string prompt) {
            string cmd = "GisPrompt";
            object[] paramList = new object[1];
            paramList[0] = prompt;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Run the publish command described by its class.
        /// </summary>
        /// 
        /// <param name="clsPublish"> Class ("PLZ.Publish.WebLinks"). </param>
        /// <param name="filename"> Filename. </param>
        /// <param name="parameters"> URL query string style parameters. </param>
        public void Publish(string clsPublish, string filename, string parameters) {
            string cmd = "GisPublish";
            object[] paramList = new object[3];
            paramList[0] = clsPublish;
            paramList[1] = filename;
            paramList[2] = parameters;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Redraw all open windows.
        /// </summary>
        /// 
        /// <param name="redrawcode"> Redraw code. </param>
        public void Redraw(int redrawcode) {
            string cmd = "GisRedraw";
            object[] paramList = new object[1];
            paramList[0] = redrawcode;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Redraw a given extent.
        /// </summary>
        /// 
        /// <param name="redrawcode"> Redraw code. </param>
        /// <param name="x1"> Left. </param>
        /// <param name="y1"> Bottom. </param>
        /// <param name="z1"> Z coordinate. </param>
        /// <param name="x2"> Right. </param>
        /// <param name="y2"> Top. </param>
        /// <param name="z2"> Z coordinate. </param>
        public void RedrawExtent(int redrawcode, Double x1, Double y1, Double z1, Double x2, Double y2, Double z2) {
            string cmd = "GisRedrawExtent";
            object[] paramList = new object[7];
            paramList[0] = redrawcode;
            paramList[1] = x1;
            paramList[2] = y1;
            paramList[3] = z1;
            paramList[4] = x2;
            paramList[5] = y2;
            paramList[6] = z2;
            // The redraw code comes first, followed by the six extent values with each corner
            // grouped.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Scroll current window.
        /// </summary>
        /// 
        /// <param name="dx"> Display units. </param>
        /// <param name="dy"> Display units. </param>
        public void ScrollView(int dx, int dy) {
            string cmd = "GisScrollView";
            object[] paramList = new object[2];
            paramList[0] = dx;
            paramList[1] = dy;
            // dx and dy are display units passed as ints, not axes units.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Select all items.
        /// </summary>
        public void SelectAll() {
            string cmd = "GisSelectAll";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Open item by user picking.
        /// </summary>
        public void SelectItem() {
            string cmd = "GisSelectItem";
            object[] paramList = new object[0];
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Select list.
        /// </summary>
        /// 
        /// <param name="list"> List name. </param>
        public void SelectList(string list) {
            string cmd = "GisSelectList";
            object[] paramList = new object[1];
            paramList[0] = list;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Send drawing in current window to an output file or printer.
        /// </summary>
        /// 
        /// <param name="driver"> Printer driver name. </param>
        /// <param name="device"> Device or file name. </param>
        /// <param name="outputName"> Document name. </param>
        /// <param name="forceColour"> Force full colour. </param>
        /// <param name="fStretch"> Stretch factor. </param>
        public void SendPrint(string driver, string device, string outputName, int forceColour, Double fStretch) {
            string cmd = "GisSendPrint";
            object[] paramList = new object[5];
            paramList[0] = driver;
            paramList[1] = device;
            paramList[2] = outputName;
            paramList[3] = forceColour;
            paramList[4] = fStretch;
            // The stretch factor is the only double and comes last.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set default projection.
        /// </summary>
        /// 
        /// <param name="projection"> Projection mnemonic. </param>
        public void SetDefaultPrj(string projection) {
            string cmd = "GisSetDefaultPrj";
            object[] paramList = new object[1];
            paramList[0] = projection;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Set home view for workspace.
        /// </summary>
        /// 
        /// <param name="view"> View name. </param>
        public void SetViewHome(string view) {
            string cmd = "GisSetViewHome";
            object[] paramList = new object[1];
            paramList[0] = view;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Show a dialog for a NOL object.
        /// </summary>
        /// 
        /// <param name="nPos"> Position. </param>
        /// <param name="aclass"> Class. </param>
        /// <param name="name"> Name of NOL object. </param>
        /// <param name="bReadonly"> Boolean for dialog to be read-only. </param>
        public void ShowNolObjectDialog(int nPos, string aclass, string name, int bReadonly) {
            string cmd = "GisShowNolObjectDialog";
            object[] paramList = new object[4];
            paramList[0] = nPos;
            paramList[1] = aclass;
            paramList[2] = name;
            paramList[3] = bReadonly;
            // The read-only flag is the last slot.
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Snap given point.
        /// </summary>
        /// 
        /// <param name="x"> X coordinate in axes. </param>
        /// <param name="y"> Y coordinate in axes. </param>
        /// <param name="z"> Z coordinate. </param>
        public void Snap(Double x, Double y, Double z) {
            string cmd = "GisSnap";
            object[] paramList = new object[3];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            DoExecute(cmd, paramList);
        }


        /// <summary>
        /// Switch the application to another command.
        /// </summary>
        /// 
        /// <param name="comname"> Name of command. </param>
        public void SwitchCommand(string comname) {
            string cmd = "GisSwitchCommand";
            object[] paramList = new object[1];
            paramList[0] = comname;
            DoExecute(cmd, paramList);
        }


        public void SetForegroundWindow(IntPtr hWndForm) 
        {
            // This bypasses the command channel completely and hands the window handle straight to
            // the base class. IntPtr.Zero is passed on unchanged.
            DoSetForegroundWindow(hWndForm);
        }


        //----- MapManager ----- (Functions)


        /// <summary>
        /// Create a named object.
        /// </summary>
        /// <param name="url"> URL naming the object. </param>
        /// <param name="contenttype"> Mime type, e.g. text/plain, text/xml, application/pdf, image/svg+xml, image/png, image/jpeg, image/gif. </param>
        /// <param name="content"> Object content. </param>
        /// <returns> Returned value. </returns>
        public object CreateObject(string url, string contenttype, object content) 
        {
            string cmd = "GisCreateObject@";
            // This is a request rather than an action: it uses DoRequest, and the "@" suffix
            // leaves the result uncast.
            object[] paramList = new object[3];
            paramList[0] = url;
            paramList[1] = contenttype;
            paramList[2] = content;
            // The "@" suffix marks a request whose result is returned as a plain object with no
            // cast. The caller gets whatever boxed type comes back and must test it before
            // unboxing.
            return DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Define a recordset.
        /// </summary>
        /// <param name="rs"> Recordset identifier. </param>
        /// <param name="connect"> Connection string that starts with a recognised recordset scheme, e.g. mysqlc://[[user:password@]host:port]/dbname, psql://[[user:password@]host:port]/dbname, sqlite3://path/to/file.db, odbc://[[user:password@]dsn], oledb://[[user:password@]dsource]. </param>
        /// <param name="tables"> Tables. Separate multiple tables by +. </param>
        /// <param name="columns"> Columns. Separate multiple columns by +. </param>
        /// <param name="aliases"> Separate multiple aliases by +. </param>
        /// <param name="sqlwhere"> Optional WHERE clause. </param>
        /// <returns> Returned string. </returns>
        public string DefineRecordset(string rs, string connect, string tables, string columns, string aliases, string sqlwhere) 
        {
            string cmd = "GisDefineRecordset$";
            object[] paramList = new object[6];
            paramList[0] = rs;
            paramList[1] = connect;
            paramList[2] = tables;
            paramList[3] = columns;
            paramList[4] = aliases;
            paramList[5] = sqlwhere;
            // The "$" suffix pairs with a string cast. Unlike the value-type casts, a null result
            // passes through as null instead of throwing, so callers may receive null.
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Evaluate expression for an object.
        /// </summary>
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="formula"> Expression. </param>
        /// <returns> Evaluated value. </returns>
        public object Evaluate(int objectType, int nObject, string formula) 
        {
            string cmd = "GisEvaluate@";
            object[] paramList = new object[3];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = formula;
            // The evaluated value has no fixed type. Use EvaluateFlt, EvaluateInt or EvaluateStr
            // when a specific type is needed, because those three cast the result.
            return DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Evaluate floating point expression for an object.
        /// </summary>
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="formula"> Expression. </param>
        /// <returns> Evaluated value. </returns>
        public double EvaluateFlt(int objectType, int nObject, string formula) 
        {
            string cmd = "GisEvaluateFlt#";
            object[] paramList = new object[3];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = formula;
            // The "#" suffix on the command name pairs with a Double result here. Unboxing with
            // (Double) throws InvalidCastException if the request hands back any other boxed type,
            // such as an int or a float, and NullReferenceException if it returns null. Keep the
            // suffix and the cast in step when either one changes.
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Evaluate integer expression for an object.
        /// </summary>
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="formula"> Expression. </param>
        /// <returns> Evaluated value. </returns>
        public int EvaluateInt(int objectType, int nObject, string formula) 
        {
            string cmd = "GisEvaluateInt&";
            object[] paramList = new object[3];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = formula;
            // The "&" suffix pairs with an int cast. An unbox to int succeeds only for a boxed
            // Int32, so a boxed long or short from the request throws rather than converting.
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Evaluate string expression for an object.
        /// </summary>
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="formula"> Expression. </param>
        /// <returns> Evaluated value. </returns>
        public string EvaluateStr(int objectType, int nObject, string formula) 
        {
            string cmd = "GisEvaluateStr$";
            object[] paramList = new object[3];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = formula;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Find position of overlay using given dataset, starting at specified overlay.
        /// </summary>
        /// <param name="nDataset"> Dataset number to search for. </param>
        /// <param name="pos"> Overlay position. </param>
        /// <param name="bForwards"> Find forwards? </param>
        /// <returns> Overlay position. </returns>
        public int FindDatasetOverlay(int nDataset, int pos, int bForwards) 
        {
            // This command ends in "%" rather than "&", yet the result is still unboxed as int.
            // Both suffixes are read back the same way throughout this class, so a change to the
            // boxed type behind either one breaks every int cast that uses it.
            string cmd = "GisFindDatasetOverlay%";
            object[] paramList = new object[3];
            paramList[0] = nDataset;
            paramList[1] = pos;
            paramList[2] = bForwards;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Find an external dataset.
        /// </summary>
        /// <param name="dataset"> Dataset name. </param>
        /// <returns> Position of dataset. </returns>
        public int FindExternalDataset(string dataset) 
        {
            string cmd = "GisFindExternalDataset&";
            object[] paramList = new object[1];
            paramList[0] = dataset;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get axes angle.
        /// </summary>
        /// <returns> Angle. </returns>
        public double GetAxesAngle() 
        {
            // Parameterless requests pass a fresh zero-length array rather than null, keeping the
            // parameter list non-null like every other call in this class.
            return (Double)DoRequest("GisGetAxesAngle#", new object[0]);
        }

        /// <summary>
        /// Get axes coordinates from latitude, longitude and height.
        /// </summary>
        /// <param name="lat"> Latitude. </param>
        /// <param name="lon"> Longitude. </param>
        /// <param name="hgt"> Height. </param>
        /// <param name="datum"> Datum name. </param>
        /// <returns> Axes position string. </returns>
        public string GetAxesFromLatLonHgt(Double lat, Double lon, Double hgt, string datum) 
        {
            string cmd = "GisGetAxesFromLatLonHgt$";
            object[] paramList = new object[4];
            paramList[0] = lat;
            paramList[1] = lon;
            paramList[2] = hgt;
            paramList[3] = datum;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get axes type.
        /// </summary>
        /// <returns> Axes type. </returns>
        public int GetAxesType() 
        {
            // The "%" suffix goes with an int cast, the same pairing used by the other "%"
            // requests in this class.
            return (int)DoRequest("GisGetAxesType%", new object[0]);
        }

        /// <summary>
        /// Get axes extent of a blob in given format.
        /// </summary>
        /// <param name="blob"> Blob data. </param>
        /// <param name="prj"> Projection of blob. </param>
        /// <param name="fmt"> Blob format. </param>
        /// <returns> Extent string. </returns>
        public string GetBlobExtent(string blob, string prj, int fmt) 
        {
            string cmd = "GisGetBlobExtent$";
            object[] paramList = new object[3];
            paramList[0] = blob;
            paramList[1] = prj;
            paramList[2] = fmt;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get values of class tree filter.
        /// </summary>
        /// <param name="filter"> Filter name. </param>
        /// <returns> Value list. </returns>
        public string GetClassTreeFilterValues(string filter) 
        {
            string cmd = "GisGetClassTreeFilterValues$";
            object[] paramList = new object[1];
            paramList[0] = filter;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get closest point to an axes point within given tolerance.
        /// </summary>
        /// <param name="x"> X coordinate. </param>
        /// <param name="y"> Y coordinate. </param>
        /// <param name="r"> Radius. </param>
        /// <returns> Closest point, or empty string. </returns>
        public string GetClosestPt(Double x, Double y, Double r) 
        {
            string cmd = "GisGetClosestPt$";
            object[] paramList = new object[3];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = r;
            // The doc says an empty string means no point was found within r. Because of the
            // string cast, a null result would also come through as null.
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get closest vertex to an axes point within given tolerance.
        /// </summary>
        /// <param name="x"> X coordinate. </param>
        /// <param name="y"> Y coordinate. </param>
        /// <param name="r"> Radius. </param>
        /// <returns> Closest vertex, or empty string. </returns>
        public string GetClosestVertex(Double x, Double y, Double r) 
        {
            string cmd = "GisGetClosestVertex$";
            object[] paramList = new object[3];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = r;
            // As with GetClosestPt, an empty string means no vertex was found within the radius.
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get axes coordinate extent of coordinate.
        /// </summary>
        /// <param name="coordClass"> Class of coordinate. </param>
        /// <param name="coord"> Coordinate. </param>
        /// <returns> Extent string. </returns>
        public string GetCoordExtent(string coordClass, string coord) 
        {
            string cmd = "GisGetCoordExtent$";
            object[] paramList = new object[2];
            paramList[0] = coordClass;
            paramList[1] = coord;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get string of coordinate.
        /// </summary>
        /// <param name="coordClass"> Class of coordinate. </param>
        /// <param name="x"> X coordinate. </param>
        /// <param name="y"> Y coordinate. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <returns> Coordinate string. </returns>
        public string GetCoordString(string coordClass, Double x, Double y, Double z) 
        {
            string cmd = "GisGetCoordString$";
            object[] paramList = new object[4];
            paramList[0] = coordClass;
            paramList[1] = x;
            paramList[2] = y;
            paramList[3] = z;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get coordinate units.
        /// </summary>
        /// <param name="ndim"> Number of dimensions. </param>
        /// <returns> Units value. </returns>
        public int GetCoordUnits(int ndim) 
        {
            string cmd = "GisGetCoordUnits%";
            object[] paramList = new object[1];
            paramList[0] = ndim;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get description of field.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="nField"> Field number. </param>
        /// <returns> Description. </returns>
        public string GetCursorFieldDescription(string cursor, int nField) 
        {
            string cmd = "GisGetCursorFieldDescription$";
            object[] paramList = new object[2];
            paramList[0] = cursor;
            paramList[1] = nField;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get field as a floating point value.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="nField"> Field number. </param>
        /// <returns> Field value. </returns>
        public double GetCursorFieldFlt(string cursor, int nField) 
        {
            string cmd = "GisGetCursorFieldFlt#";
            object[] paramList = new object[2];
            paramList[0] = cursor;
            paramList[1] = nField;
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get formula of field.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="nField"> Field number. </param>
        /// <returns> Formula string. </returns>
        public string GetCursorFieldFormula(string cursor, int nField) 
        {
            string cmd = "GisGetCursorFieldFormula$";
            object[] paramList = new object[2];
            paramList[0] = cursor;
            paramList[1] = nField;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get field as an integer value.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="nField"> Field number. </param>
        /// <returns> Field value. </returns>
        public int GetCursorFieldInt(string cursor, int nField) 
        {
            string cmd = "GisGetCursorFieldInt&";
            object[] paramList = new object[2];
            paramList[0] = cursor;
            paramList[1] = nField;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get statistics of field.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="nField"> Field number. </param>
        /// <returns> Statistics string. </returns>
        public string GetCursorFieldStatistics(string cursor, int nField) 
        {
            string cmd = "GisGetCursorFieldStatistics$";
            object[] paramList = new object[2];
            paramList[0] = cursor;
            paramList[1] = nField;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get field as a string value.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="nField"> Field number. </param>
        /// <returns> Field value. </returns>
        public string GetCursorFieldStr(string cursor, int nField) 
        {
            string cmd = "GisGetCursorFieldStr$";
            object[] paramList = new object[2];
            paramList[0] = cursor;
            paramList[1] = nField;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get field as a value.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="nField"> Field number. </param>
        /// <returns> Field value. </returns>
        public object GetCursorFieldValue(string cursor, int nField) 
        {
            string cmd = "GisGetCursorFieldValue@";
            object[] paramList = new object[2];
            paramList[0] = cursor;
            paramList[1] = nField;
            // The field value is returned uncast, so its boxed type depends on the field.
            return DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get field values of the current record as a string.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="separator"> Separator string. </param>
        /// <param name="nullValue"> String representing a NULL field value. </param>
        /// <returns> Values separated by separator. </returns>
        public string GetCursorFieldValues(string cursor, string separator, string nullValue) 
        {
            string cmd = "GisGetCursorFieldValues$";
            object[] paramList = new object[3];
            paramList[0] = cursor;
            paramList[1] = separator;
            paramList[2] = nullValue;
            // The field values are joined with the caller's separator, and NULL fields appear as
            // nullValue. Choose a separator that cannot occur inside any value, or the result
            // cannot be split back apart.
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get values of a field over the cursor as a string.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="nField"> Field number. </param>
        /// <param name="nDelta"> Row step. </param>
        /// <param name="separator"> Separator string. </param>
        /// <param name="nullValue"> String representing a NULL field value. </param>
        /// <returns> Values separated by separator. </returns>
        public string GetCursorValues(string cursor, int nField, int nDelta, string separator, string nullValue) 
        {
            string cmd = "GisGetCursorValues$";
            object[] paramList = new object[5];
            paramList[0] = cursor;
            paramList[1] = nField;
            paramList[2] = nDelta;
            paramList[3] = separator;
            paramList[4] = nullValue;
            // nDelta is the row step between the values collected.
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get number of current dataset.
        /// </summary>
        /// <returns> Dataset number. </returns>
        public int GetDataset() 
        {
            return (int)DoRequest("GisGetDataset&", new object[0]);
        }

        /// <summary>
        /// Get container of dataset.
        /// </summary>
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="nContainer"> Container number. </param>
        /// <returns> Container. </returns>
        public int GetDatasetContainer(int nDataset, int nContainer) 
        {
            string cmd = "GisGetDatasetContainer&";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = nContainer;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get dataset extent.
        /// </summary>
        /// <param name="nDataset"> Dataset number. </param>
        /// <returns> Extent string. </returns>
        public string GetDatasetExtent(int nDataset) 
        {
            string cmd = "GisGetDatasetExtent$";
            object[] paramList = new object[1];
            paramList[0] = nDataset;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get extent.
        /// </summary>
        /// <returns> Extent string. </returns>
        public string GetExtent() 
        {
            return (string)DoRequest("GisGetExtent$", new object[0]);
        }

        /// <summary>
        /// Get feature filter branches.
        /// </summary>
        /// <param name="filter"> Filter name. </param>
        /// <param name="fcode"> Feature code. </param>
        /// <returns> Value list. </returns>
        public string GetFeatureFilterBranches(string filter, int fcode) 
        {
            string cmd = "GisGetFeatureFilterBranches$";
            object[] paramList = new object[2];
            paramList[0] = filter;
            paramList[1] = fcode;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get feature codes in a feature filter.
        /// </summary>
        /// <param name="filter"> Filter name. </param>
        /// <returns> Value list. </returns>
        public string GetFeatureFilterCodes(string filter) 
        {
            string cmd = "GisGetFeatureFilterCodes$";
            object[] paramList = new object[1];
            paramList[0] = filter;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get feature table of a feature filter.
        /// </summary>
        /// <param name="filter"> Filter name. </param>
        /// <returns> Feature table name. </returns>
        public string GetFeatureFilterTable(string filter) 
        {
            string cmd = "GisGetFeatureFilterTable$";
            object[] paramList = new object[1];
            paramList[0] = filter;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get object Float Property.
        /// </summary>
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <returns> Property value. </returns>
        public double GetFlt(int objectType, int nObject, string propertyName) 
        {
            string cmd = "GisGetFlt#";
            object[] paramList = new object[3];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = propertyName;
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get angle at a given distance along geometry.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="arclen"> Arc length from start of geometry. </param>
        /// <returns> Angle. </returns>
        public double GetGeomAngleFromLength(int nGeom, Double arclen) 
        {
            string cmd = "GisGetGeomAngleFromLength#";
            object[] paramList = new object[2];
            paramList[0] = nGeom;
            paramList[1] = arclen;
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get geometry dimension.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <returns> Dimension. </returns>
        public int GetGeomDim(int nGeom) 
        {
            string cmd = "GisGetGeomDim&";
            object[] paramList = new object[1];
            paramList[0] = nGeom;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get intersections of geometry with a list.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="list"> List name. </param>
        /// <returns> Intersections string. </returns>
        public string GetGeomIntersections(int nGeom, string list) 
        {
            string cmd = "GisGetGeomIntersections$";
            object[] paramList = new object[2];
            paramList[0] = nGeom;
            paramList[1] = list;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get length of geometry.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <returns> Arc-length. </returns>
        public double GetGeomLength(int nGeom) 
        {
            string cmd = "GisGetGeomLength#";
            object[] paramList = new object[1];
            paramList[0] = nGeom;
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get length along geometry up to a position.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="arclenStart"> Starting arc length. </param>
        /// <param name="x"> X coordinate. </param>
        /// <param name="y"> Y coordinate. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <returns> Arc-length. </returns>
        public double GetGeomLengthUpto(int nGeom, Double arclenStart, Double x, Double y, Double z) 
        {
            string cmd = "GisGetGeomLengthUpto#";
            object[] paramList = new object[5];
            paramList[0] = nGeom;
            paramList[1] = arclenStart;
            paramList[2] = x;
            paramList[3] = y;
            paramList[4] = z;
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get number of points in geometry.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <returns> Number of points. </returns>
        public int GetGeomNumPt(int nGeom) 
        {
            string cmd = "GisGetGeomNumPt&";
            object[] paramList = new object[1];
            paramList[0] = nGeom;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get number of segments in geometry.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <returns> Number of segments. </returns>
        public int GetGeomNumSeg(int nGeom) 
        {
            string cmd = "GisGetGeomNumSeg&";
            object[] paramList = new object[1];
            paramList[0] = nGeom;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get position at a given distance along geometry.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="arclen"> Arc length from start of geometry. </param>
        /// <returns> Position string. </returns>
        public string GetGeomPosFromLength(int nGeom, Double arclen) 
        {
            string cmd = "GisGetGeomPosFromLength$";
            object[] paramList = new object[2];
            paramList[0] = nGeom;
            paramList[1] = arclen;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get point coordinate.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="nPt"> Index of point in geometry. </param>
        /// <returns> Position string. </returns>
        public string GetGeomPt(int nGeom, int nPt) 
        {
            string cmd = "GisGetGeomPt$";
            object[] paramList = new object[2];
            paramList[0] = nGeom;
            paramList[1] = nPt;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get segment axis.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="nSeg"> Index of segment in geometry. </param>
        /// <returns> Segment axis string. </returns>
        public string GetGeomSegAxis(int nGeom, int nSeg) 
        {
            string cmd = "GisGetGeomSegAxis$";
            object[] paramList = new object[2];
            paramList[0] = nGeom;
            paramList[1] = nSeg;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get the bulge of a geometry segment.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="nSeg"> Index of segment. </param>
        /// <returns> Bulge (tan(angle/4)). </returns>
        public double GetGeomSegBulge(int nGeom, int nSeg) 
        {
            string cmd = "GisGetGeomSegBulge#";
            object[] paramList = new object[2];
            paramList[0] = nGeom;
            paramList[1] = nSeg;
            // The bulge is tan(angle/4), the same encoding SetGeomSegBulge uses. A result of 1.0
            // is a half circle.
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get segment shape.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="nSeg"> Index of segment in geometry. </param>
        /// <returns> Segment shape. </returns>
        public int GetGeomSegShape(int nGeom, int nSeg) 
        {
            string cmd = "GisGetGeomSegShape%";
            object[] paramList = new object[2];
            paramList[0] = nGeom;
            paramList[1] = nSeg;
            // The "%" suffix goes with an int cast.
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get self intersection of geometry.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="arclenStart"> Starting arc length. </param>
        /// <returns> Arc length of intersection. </returns>
        public double GetGeomSelfIntersection(int nGeom, Double arclenStart) 
        {
            string cmd = "GisGetGeomSelfIntersection#";
            object[] paramList = new object[2];
            paramList[0] = nGeom;
            paramList[1] = arclenStart;
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get tangent vector of geometry.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <param name="arclen"> Arc-length. </param>
        /// <returns> Tangent string. </returns>
        public string GetGeomTgtFromLength(int nGeom, Double arclen) 
        {
            string cmd = "GisGetGeomTgtFromLength$";
            object[] paramList = new object[2];
            paramList[0] = nGeom;
            paramList[1] = arclen;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get current GPS position.
        /// </summary>
        /// <returns> Position string. </returns>
        public string GetGpsPosition() 
        {
            return (string)DoRequest("GisGetGpsPosition$", new object[0]);
        }

        /// <summary>
        /// Get hook.
        /// </summary>
        /// <returns> Hook string. </returns>
        public string GetHook() 
        {
            return (string)DoRequest("GisGetHook$", new object[0]);
        }

        /// <summary>
        /// Get string of implicit NOL object.
        /// </summary>
        /// <param name="aclass"> Class. </param>
        /// <param name="aname"> Object name. </param>
        /// <returns> Object string. </returns>
        public string GetImplicitNolObject(string aclass, string aname) 
        {
            string cmd = "GisGetImplicitNolObject$";
            object[] paramList = new object[2];
            paramList[0] = aclass;
            paramList[1] = aname;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get integer object attribute value.
        /// </summary>
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <returns> Property value. </returns>
        public int GetInt(int objectType, int nObject, string propertyName) 
        {
            string cmd = "GisGetInt&";
            object[] paramList = new object[3];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = propertyName;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get latitude, longitude and height from axes.
        /// </summary>
        /// <param name="x"> Axes x-coordinate. </param>
        /// <param name="y"> Axes y-coordinate. </param>
        /// <param name="z"> Axes z-coordinate. </param>
        /// <param name="datum"> Datum name. </param>
        /// <returns> Position string. </returns>
        public string GetLatLonHgtFromAxes(Double x, Double y, Double z, string datum) 
        {
            string cmd = "GisGetLatLonHgtFromAxes$";
            object[] paramList = new object[4];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = z;
            paramList[3] = datum;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get layer filter values.
        /// </summary>
        /// <param name="filter"> Filter name. </param>
        /// <returns> Values separated by |. </returns>
        public string GetLayerFilterValues(string filter) 
        {
            string cmd = "GisGetLayerFilterValues$";
            object[] paramList = new object[1];
            paramList[0] = filter;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get link filter ids.
        /// </summary>
        /// <param name="filter"> Filter name. </param>
        /// <returns> Ids separated by |. </returns>
        public string GetLinkFilterIds(string filter) 
        {
            string cmd = "GisGetLinkFilterIds$";
            object[] paramList = new object[1];
            paramList[0] = filter;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get list details.
        /// </summary>
        /// <param name="list"> List name. </param>
        /// <returns> List details string. </returns>
        public string GetListDetails(string list) 
        {
            string cmd = "GisGetListDetails$";
            object[] paramList = new object[1];
            paramList[0] = list;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get axes coordinate extent of list.
        /// </summary>
        /// <param name="list"> List name. </param>
        /// <returns> Extent string. </returns>
        public string GetListExtent(string list) 
        {
            string cmd = "GisGetListExtent$";
            object[] paramList = new object[1];
            paramList[0] = list;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get floating point value from an item in a list.
        /// </summary>
        /// <param name="list"> List name. </param>
        /// <param name="n"> Zero-based position in list. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <returns> Attribute value. </returns>
        public double GetListItemFlt(string list, int n, string propertyName) 
        {
            string cmd = "GisGetListItemFlt#";
            object[] paramList = new object[3];
            paramList[0] = list;
            paramList[1] = n;
            paramList[2] = propertyName;
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get integer value from an item in a list.
        /// </summary>
        /// <param name="list"> List name. </param>
        /// <param name="n"> Zero-based position in list. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <returns> Attribute value. </returns>
        public int GetListItemInt(string list, int n, string propertyName) 
        {
            string cmd = "GisGetListItemInt&";
            object[] paramList = new object[3];
            paramList[0] = list;
            paramList[1] = n;
            paramList[2] = propertyName;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get string value from an item in a list.
        /// </summary>
        /// <param name="list"> List name. </param>
        /// <param name="n"> Zero-based position in list. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <returns> Property value. </returns>
        public string GetListItemStr(string list, int n, string propertyName) 
        {
            string cmd = "GisGetListItemStr$";
            object[] paramList = new object[3];
            paramList[0] = list;
            paramList[1] = n;
            paramList[2] = propertyName;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get number of items in list.
        /// </summary>
        /// <param name="list"> List name. </param>
        /// <returns> Number of items in list. </returns>
        public int GetListSize(string list) 
        {
            string cmd = "GisGetListSize&";
            object[] paramList = new object[1];
            paramList[0] = list;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get number of fields in a cursor.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <returns> Number of fields. </returns>
        public int GetNumCursorFields(string cursor) 
        {
            string cmd = "GisGetNumCursorFields&";
            object[] paramList = new object[1];
            paramList[0] = cursor;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get number of geometry items.
        /// </summary>
        /// <returns> Number of geometry items. </returns>
        public int GetNumGeom() 
        {
            return (int)DoRequest("GisGetNumGeom&", new object[0]);
        }

        /// <summary>
        /// Get number of NOL files.
        /// </summary>
        /// <returns> Count. </returns>
        public int GetNumNol() 
        {
            return (int)DoRequest("GisGetNumNol%", new object[0]);
        }

        /// <summary>
        /// Get a row of an overlay theme's legend.
        /// </summary>
        /// <param name="pos"> Overlay position. </param>
        /// <param name="nTheme"> Theme number. </param>
        /// <param name="projection"> Projection. </param>
        /// <param name="fmt"> Format. </param>
        /// <param name="precision"> Decimal places. </param>
        /// <returns> Legend string. </returns>
        public string GetOverlayThemeLegend(int pos, int nTheme, string projection, int fmt, int precision) 
        {
            string cmd = "GisGetOverlayThemeLegend$";
            object[] paramList = new object[5];
            paramList[0] = pos;
            paramList[1] = nTheme;
            paramList[2] = projection;
            paramList[3] = fmt;
            paramList[4] = precision;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get world position of photo coordinate.
        /// </summary>
        /// <param name="paperX"> X coordinate of photo, in paper units. </param>
        /// <param name="paperY"> Y coordinate of photo, in paper units. </param>
        /// <returns> Position string. </returns>
        public string GetPhotoWorldPos(Double paperX, Double paperY) 
        {
            string cmd = "GisGetPhotoWorldPos$";
            object[] paramList = new object[2];
            paramList[0] = paperX;
            paramList[1] = paperY;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get the code of a projection.
        /// </summary>
        /// <param name="prj"> Projection mnemonic. </param>
        /// <returns> Projection code. </returns>
        public int GetPrjCode(string prj) 
        {
            string cmd = "GisGetPrjCode&";
            object[] paramList = new object[1];
            paramList[0] = prj;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get the scale at the centre of a projection.
        /// </summary>
        /// <param name="prj"> Projection mnemonic. </param>
        /// <returns> Scale. </returns>
        public double GetPrjScaleAtCentre(string prj) 
        {
            string cmd = "GisGetPrjScaleAtCentre#";
            object[] paramList = new object[1];
            paramList[0] = prj;
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get profile string value.
        /// </summary>
        /// <param name="propertyName"> Property name. </param>
        /// <param name="defaultValue"> Default value. </param>
        /// <returns> Property value. </returns>
        public string GetProfileStr(string propertyName, string defaultValue) 
        {
            string cmd = "GisGetProfileStr$";
            object[] paramList = new object[2];
            paramList[0] = propertyName;
            paramList[1] = defaultValue;
            // defaultValue is passed through to the request. This code supplies no default of its
            // own.
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get object attribute value.
        /// </summary>
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <returns> Property value. </returns>
        public object GetProperty(int objectType, int nObject, string propertyName) 
        {
            string cmd = "GisGetProperty@";
            object[] paramList = new object[3];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = propertyName;
            // The property value comes back uncast.
            return DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get description of attribute property.
        /// </summary>
        /// <param name="prop"> Mnemonic. </param>
        /// <returns> Description. </returns>
        public string GetPropertyDescription(string prop) 
        {
            string cmd = "GisGetPropertyDescription$";
            object[] paramList = new object[1];
            paramList[0] = prop;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get property filter formula.
        /// </summary>
        /// <param name="filter"> Filter name. </param>
        /// <returns> Formula. </returns>
        public string GetPropertyFilterFormula(string filter) 
        {
            string cmd = "GisGetPropertyFilterFormula$";
            object[] paramList = new object[1];
            paramList[0] = filter;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get shape extent.
        /// </summary>
        /// <param name="shape"> Shape name. </param>
        /// <returns> Extent string. </returns>
        public string GetShapeExtent(string shape) 
        {
            string cmd = "GisGetShapeExtent$";
            object[] paramList = new object[1];
            paramList[0] = shape;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get string value of object.
        /// </summary>
        /// <param name="objectType"> Object type. </param>
        /// <param name="nObject"> Object number. </param>
        /// <param name="propertyName"> Property name. </param>
        /// <returns> Property value. </returns>
        public string GetStr(int objectType, int nObject, string propertyName) 
        {
            string cmd = "GisGetStr$";
            object[] paramList = new object[3];
            paramList[0] = objectType;
            paramList[1] = nObject;
            paramList[2] = propertyName;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get value list filter property.
        /// </summary>
        /// <param name="filter"> Filter name. </param>
        /// <returns> Property name. </returns>
        public string GetValueListFilterProperty(string filter) 
        {
            string cmd = "GisGetValueListFilterProperty$";
            object[] paramList = new object[1];
            paramList[0] = filter;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get values of value list filter.
        /// </summary>
        /// <param name="filter"> Filter name. </param>
        /// <returns> Value list. </returns>
        public string GetValueListFilterValues(string filter) 
        {
            string cmd = "GisGetValueListFilterValues$";
            object[] paramList = new object[1];
            paramList[0] = filter;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get current view extent.
        /// </summary>
        /// <returns> Extent string. </returns>
        public string GetViewExtent() 
        {
            return (string)DoRequest("GisGetViewExtent$", new object[0]);
        }

        /// <summary>
        /// Query if an attribute column in a dataset is indexed.
        /// </summary>
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="column"> Column name. </param>
        /// <returns> Nonzero if indexed. </returns>
        public int IsColumnIndexed(int nDataset, string column) 
        {
            string cmd = "GisIsColumnIndexed%";
            object[] paramList = new object[2];
            paramList[0] = nDataset;
            paramList[1] = column;
            // Nonzero means indexed. The result is an int, not a bool, so compare it with 0 rather
            // than 1.
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Test whether geometry is clockwise.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <returns> Nonzero if clockwise. </returns>
        public int IsGeomClockwise(int nGeom) 
        {
            string cmd = "GisIsGeomClockwise%";
            object[] paramList = new object[1];
            paramList[0] = nGeom;
            // Nonzero means clockwise. Test against 0.
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Test if a geometry is closed.
        /// </summary>
        /// <param name="nGeom"> Geometry index. </param>
        /// <returns> Nonzero if closed. </returns>
        public int IsGeomClosed(int nGeom) 
        {
            string cmd = "GisIsGeomClosed%";
            object[] paramList = new object[1];
            paramList[0] = nGeom;
            // Nonzero means closed. Test against 0.
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Query whether an overlay theme is enabled.
        /// </summary>
        /// <param name="pos"> Overlay position. </param>
        /// <param name="nTheme"> Theme number. </param>
        /// <returns> Boolean. </returns>
        public int IsOverlayThemeEnabled(int pos, int nTheme) 
        {
            string cmd = "GisIsOverlayThemeEnabled%";
            object[] paramList = new object[2];
            paramList[0] = pos;
            paramList[1] = nTheme;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Convert a string to metres.
        /// </summary>
        /// <param name="s"> String to convert. </param>
        /// <returns> Value converted. </returns>
        public double MetreFromStr(string s) 
        {
            string cmd = "GisMetreFromStr#";
            object[] paramList = new object[1];
            paramList[0] = s;
            return (Double)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Move a cursor.
        /// </summary>
        /// <param name="cursor"> Cursor name. </param>
        /// <param name="nDelta"> Number of records to move by. </param>
        /// <returns> Nonzero if record is available. </returns>
        public int MoveCursor(string cursor, int nDelta) 
        {
            string cmd = "GisMoveCursor&";
            object[] paramList = new object[2];
            paramList[0] = cursor;
            paramList[1] = nDelta;
            // Nonzero means a record is available after the move. A negative nDelta is sent as it
            // is.
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get a catalog of NOL objects of given class.
        /// </summary>
        /// <param name="aclass"> Class. </param>
        /// <param name="bCurOnly"> Current only? </param>
        /// <returns> Catalog string. </returns>
        public string NolCatalog(string aclass, int bCurOnly) 
        {
            string cmd = "GisNolCatalog$";
            object[] paramList = new object[2];
            paramList[0] = aclass;
            paramList[1] = bCurOnly;
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Read a named object.
        /// </summary>
        /// <param name="url"> URL naming the object. </param>
        /// <returns> Object content. </returns>
        public object ReadObject(string url) 
        {
            string cmd = "GisReadObject@";
            object[] paramList = new object[1];
            paramList[0] = url;
            // The content comes back as an uncast object.
            return DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Scan items.
        /// </summary>
        /// <param name="list"> List name. </param>
        /// <param name="stat"> Statuses. </param>
        /// <param name="filter"> Filter. </param>
        /// <param name="locus"> Locus. </param>
        /// <returns> Number of items added. </returns>
        public int Scan(string list, string stat, string filter, string locus) 
        {
            string cmd = "GisScan&";
            object[] paramList = new object[4];
            paramList[0] = list;
            paramList[1] = stat;
            paramList[2] = filter;
            paramList[3] = locus;
            // The result is the number of items added, which is 0 when nothing matched.
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Scan dataset.
        /// </summary>
        /// <param name="list"> List name. </param>
        /// <param name="nDataset"> Dataset number. </param>
        /// <param name="filter"> Filter. </param>
        /// <param name="locus"> Locus. </param>
        /// <returns> Number of items added. </returns>
        public int ScanDataset(string list, int nDataset, string filter, string locus) 
        {
            string cmd = "GisScanDataset&";
            object[] paramList = new object[4];
            paramList[0] = list;
            paramList[1] = nDataset;
            paramList[2] = filter;
            paramList[3] = locus;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Scan using current geometry.
        /// </summary>
        /// <param name="list"> List name. </param>
        /// <param name="geomTest"> Geometry test mask. </param>
        /// <param name="geomMode"> Geometry test mode. </param>
        /// <param name="filter"> Filter. </param>
        /// <param name="locus"> Locus. </param>
        /// <returns> Number of items added. </returns>
        public int ScanGeometry(string list, int geomTest, int geomMode, string filter, string locus) 
        {
            string cmd = "GisScanGeometry&";
            object[] paramList = new object[5];
            paramList[0] = list;
            paramList[1] = geomTest;
            paramList[2] = geomMode;
            paramList[3] = filter;
            paramList[4] = locus;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Scan a list.
        /// </summary>
        /// <param name="listOut"> Output list name. </param>
        /// <param name="listIn"> List name to scan. </param>
        /// <param name="filter"> Filter. </param>
        /// <param name="locus"> Locus. </param>
        /// <returns> Number of items added. </returns>
        public int ScanList(string listOut, string listIn, string filter, string locus) 
        {
            string cmd = "GisScanList&";
            object[] paramList = new object[4];
            paramList[0] = listOut;
            paramList[1] = listIn;
            paramList[2] = filter;
            paramList[3] = locus;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Scan an overlay.
        /// </summary>
        /// <param name="list"> List name. </param>
        /// <param name="pos"> Overlay position. </param>
        /// <param name="filter"> Filter. </param>
        /// <param name="locus"> Locus. </param>
        /// <returns> Number of items added. </returns>
        public int ScanOverlay(string list, int pos, string filter, string locus) 
        {
            string cmd = "GisScanOverlay&";
            object[] paramList = new object[4];
            paramList[0] = list;
            paramList[1] = pos;
            paramList[2] = filter;
            paramList[3] = locus;
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Snap given axes point to closest item geometry.
        /// </summary>
        /// <param name="x"> X coordinate. </param>
        /// <param name="y"> Y coordinate. </param>
        /// <param name="r"> Radius. </param>
        /// <param name="bEditOnly"> Edit only? </param>
        /// <param name="codes"> Feature codes. </param>
        /// <param name="filter"> Filter. </param>
        /// <param name="locus"> Locus. </param>
        /// <returns> Snapped position string. </returns>
        public string Snap2D(Double x, Double y, Double r, int bEditOnly, string codes, string filter, string locus) 
        {
            string cmd = "GisSnap2D$";
            object[] paramList = new object[7];
            paramList[0] = x;
            paramList[1] = y;
            paramList[2] = r;
            paramList[3] = bEditOnly;
            paramList[4] = codes;
            paramList[5] = filter;
            paramList[6] = locus;
            // The snapped position comes back as a string. Split it with SplitPos to get the
            // numbers.
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Split a combined filter.
        /// </summary>
        /// <param name="filter"> Combined filter name. </param>
        /// <param name="filter1"> Name of first filter. </param>
        /// <param name="filter2"> Name of second filter. </param>
        /// <returns> Filter type. </returns>
        public int SplitCombinedFilter(string filter, string filter1, string filter2) 
        {
            string cmd = "GisSplitCombinedFilter&";
            object[] paramList = new object[3];
            paramList[0] = filter;
            paramList[1] = filter1;
            paramList[2] = filter2;
            // The int result is the filter type. filter1 and filter2 are sent as inputs, and this
            // method does not fill them in.
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Create a string representing a number of metres in native units.
        /// </summary>
        /// <param name="metre"> Number of metres. </param>
        /// <param name="ndim"> Number of dimensions. </param>
        /// <param name="showunits"> Show units? </param>
        /// <returns> Formatted value. </returns>
        public string StrFromMetre(Double metre, int ndim, int showunits) 
        {
            string cmd = "GisStrFromMetre$";
            object[] paramList = new object[3];
            paramList[0] = metre;
            paramList[1] = ndim;
            paramList[2] = showunits;
            // showunits is sent as an int flag.
            return (string)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get number of workspace definitions open.
        /// </summary>
        /// <returns> Count. </returns>
        public int GetNumSwd() 
        {
            return (int)DoRequest("GisGetNumSwd%", new object[0]);
        }

        /// <summary>
        /// Get number of windows open.
        /// </summary>
        /// <returns> Count. </returns>
        public int GetNumWnd() 
        {
            return (int)DoRequest("GisGetNumWnd%", new object[0]);
        }

        /// <summary>
        /// Query whether a command is available.
        /// </summary>
        /// <param name="comname"> Name of command. </param>
        /// <returns> Nonzero if enabled. </returns>
        public int CanDoCommand(string comname) 
        {
            string cmd = "GisCanDoCommand%";
            object[] paramList = new object[1];
            paramList[0] = comname;
            // Nonzero means the command is available.
            return (int)DoRequest(cmd, paramList);
        }

        /// <summary>
        /// Get display extent.
        /// </summary>
        /// <returns> Extent string. </returns>
        public string GetDisplayExtent() 
        {
            return (string)DoRequest("GisGetDisplayExtent$", new object[0]);
        }

        /// <summary>
        /// Get draw extent.
        /// </summary>
        /// <returns> Extent string. </returns>
        public string GetDrawExtent() 
        {
            return (string)DoRequest("GisGetDrawExtent$", new object[0]);
        }

        /// <summary>
        /// Get the number of selected items.
        /// </summary>
        /// <returns> Number of items. </returns>
        public int GetNumSel() 
        {
            return (int)DoRequest("GisGetNumSel%", new object[0]);
        }

        /// <summary>
        /// Get the extended number of selected items.
        /// </summary>
        /// <returns> Number of items. </returns>
        public int GetNumSelEx() 
        {
            // This uses the "&" suffix, whereas GetNumSel uses "%". Both are unboxed as int.
            return (int)DoRequest("GisGetNumSelEx&", new object[0]);
        }

        /// <summary>
        /// Get position.
        /// </summary>
        /// <param name="x"> X. </param>
        /// <param name="y"> Y. </param>
        /// <param name="z"> Z. </param>
        /// <returns> Result code. </returns>
        public int GetPos(out double x, out double y, out double z) {
            // The three coordinates come back through out parameters from the base class, not
            // through the command and array path. The int return is a result code, so check it
            // before trusting x, y and z.
            return DoGetPos(out x, out y, out z);
        }

        /// <summary>
        /// Get position (extended).
        /// </summary>
        /// <param name="x"> X. </param>
        /// <param name="y"> Y. </param>
        /// <param name="z"> Z. </param>
        /// <returns> Result code. </returns>
        public int GetPosEx(out double x, out double y, out double z) {
            // This is the same out-parameter shape as GetPos, but it calls the separate extended
            // base method.
            return DoGetPosEx(out x, out y, out z);
        }

        /// <summary>
        /// Split an extent string into its components.
        /// </summary>
        /// <param name="x1"> Left. </param>
        /// <param name="y1"> Bottom. </param>
        /// <param name="z1"> Z coordinate. </param>
        /// <param name="x2"> Right. </param>
        /// <param name="y2"> Top. </param>
        /// <param name="z2"> Z coordinate. </param>
        /// <param name="ext"> Extent string. </param>
        /// <returns> Result code. </returns>
        public int SplitExtent(out double x1, out double y1, out double z1, out double x2, out double y2, out double z2, string ext) {
            // The extent string is the last argument, after the six outputs, which is the reverse
            // of the order the other methods use for their inputs. Callers have to pass it
            // positionally last. The outputs are assigned by the base method whatever its result
            // code.
            return DoSplitExtent(out x1, out y1, out z1, out x2, out y2, out z2, ext);
        }

        /// <summary>
        /// Split a position string into its components.
        /// </summary>
        /// <param name="x"> X coordinate. </param>
        /// <param name="y"> Y coordinate. </param>
        /// <param name="z"> Z coordinate. </param>
        /// <param name="pos"> Position string. </param>
        /// <returns> Result code. </returns>
        public int SplitPos(out double x, out double y, out double z, string pos) {
            // The position string comes last, after the three out coordinates. The int result is a
            // status code and carries no coordinate data.
            return DoSplitPos(out x, out y, out z, pos);
        }

    } /* end class MapManager */
} /* end namespace */
