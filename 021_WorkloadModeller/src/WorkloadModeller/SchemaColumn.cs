/*
 * Reads one column of the schema the desktop currently holds, by zero-based index, keeping its
 * formula, description and numeric field-type code, and exposes type tests on that code. Overlay
 * builds one per column after loading an overlay's schema.
 */
using System;

namespace WorkloadModeller
{
    /// <summary>SchemaColumn provides methods and properties associated with a schema column in an overlay</summary>
    public class SchemaColumn
    {
        #region "Constructors"
        /// <summary>
        /// Formula stays null here while Description is empty, so ToString returns an empty string
        /// rather than null.
        /// </summary>
        public SchemaColumn() { _description = string.Empty; ThisObject = this; }


        public SchemaColumn(Talbenor.SIS.GisLink.Library.Desktop sis, int columnNo)
        {
           // Any exception from the reads is discarded, so later fields keep their defaults (for
           // example _index -1, _fieldType 0) and the object is still built.
           try
            {
                _formula = sis.GetStr(SchemaColumnAttribute, columnNo, EmbeddedStringLoader.GetString(942351416));
                _description = sis.GetStr(SchemaColumnAttribute, columnNo, EmbeddedStringLoader.GetString(942372529));
                _fieldType = sis.GetInt(SchemaColumnAttribute, columnNo, EmbeddedStringLoader.GetString(942354823));
                _index = columnNo;
            }
       
            catch (Exception) { }

            ThisObject = this;
        }


        #endregion

        #region "Public Interface"
        private SchemaColumn _this = null;
        public SchemaColumn ThisObject { get { return _this; }set { _this = value; } }

        public string Formula { get { return _formula; } }

        public string Description { get { return _description; } }

        public bool IsInt { get { return _fieldType == 2 | _fieldType == 3; } }

        public bool IsFloat { get { return _fieldType == 4 | _fieldType == 5 | _fieldType == 6 | _fieldType == 14; } }

        public bool IsIntOrFloat
        {
            // Accepts exactly the codes of IsInt plus IsFloat; keep the three lists in step.
            get { return _fieldType == 2 | _fieldType == 3 | _fieldType == 4 | _fieldType == 5 | _fieldType == 6 | _fieldType == 14; }
        }


        /// <summary>
        /// Returns the column description
        /// </summary>
        /// <returns>string</returns>
        public override string ToString()
        {
            return _description;
        }


        #endregion

        #region "private variables"
        private const short SchemaColumnAttribute = 12;

        private string _formula;
        private string _description;        
        private int _index = -1;
        private int _fieldType;
        #endregion

    }

}
