using System;
using System.Collections.Generic;
using System.Globalization;

namespace WorkloadModeller
{
	public class Overlay
    {
        //constructors
        #region "Constructors"

        /// <summary>
        /// Creates an instance of an Overlay, this is used when the database has been selected by the user for writing (Write Modelling Workbook -> classic or SQLite)
        /// </summary>
        /// <param name="sis">the SIS desktop</param>
        /// <param name="overlayNo">the overlay number</param>
        ///<returns>this instance</returns> 
        public Overlay(Talbenor.SIS.GisLink.Library.Desktop sis, int overlayNo)
        {
            _sis = sis;

            // The name is read before the modelling check below because that check tests the
            // upper-cased name, so a null name from the desktop would throw there.
            _name = _sis.GetStr(OverlayAttribute, overlayNo, EmbeddedStringLoader.GetString(942351397));

            // Determine if overlay is a modelling overlay or not

            int iStatus = _sis.GetInt(OverlayAttribute, overlayNo, EmbeddedStringLoader.GetString(942358144));

            // Non-short-circuit '&' means both conditions are always evaluated. Overlays that fail
            // this test keep status 0, dataset 0 and a null schema column list, so SchemaColumns
            // returns null for them.
            if (!_name.ToUpper().Contains(EmbeddedStringLoader.GetString(942358166)) & iStatus != 24)
            {
                _status = _sis.GetInt(OverlayAttribute, overlayNo, EmbeddedStringLoader.GetString(942358187));

                _dataSetNo = _sis.GetInt(OverlayAttribute, overlayNo, EmbeddedStringLoader.GetString(942357460));

                // Dataset class and schema columns are read only for a positive dataset number;
                // otherwise DatasetClass stays null and SchemaColumns stays null.
                if (_dataSetNo > 0)
                {
                    _datasetClass = _sis.GetStr(DatasetAttribute, _dataSetNo, EmbeddedStringLoader.GetString(942356518));
                    LoadSchemaColumns(overlayNo);
                }
            }

            // The overlay number is set after schema loading, which takes the number as a
            // parameter rather than reading this field.
            _overlayNo = overlayNo;
            ThisObject = this;
        }


        /// <summary>
        /// Creates an instance of an Overlay, this is used when the database has already been opened for writing 
        /// </summary>
        /// <param name="overlayNo">the overlay number</param>
        /// <param name="name">the overlay name</param>
        /// <param name="status">the overlay status</param>
        /// <returns>this instance</returns> 
        public Overlay(int overlayNo, string name, int status)
        {
            _overlayNo = overlayNo;
            _name = name;
            _status = status;
            _dataSetNo = 0;

            ThisObject = this;
        }
        #endregion

        //public interface
        #region "Public Interface"
        //attributes
        #region "Attributes"
        private Overlay _this = null;
        public Overlay ThisObject
        {
            get { return _this; }
            set { _this = value; }
        }




        public int OverlayNo
        {
            get { return _overlayNo; }
            set { _overlayNo = value; }
        }
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        public int Status
        {
            get { return _status; }
            set { _status = value; }
        }
        public int DatasetNo
        {
            get { return _dataSetNo; }
            set { _dataSetNo = value; }
        }

        public string DatasetClass
        {
            get { return _datasetClass; }
            set { _datasetClass = value; }
        }

        #endregion

        //helpful methods
        #region "Methods"

        /// <summary>
        /// Returns the name of the overlay
        /// </summary>
        /// <returns>string</returns> 
        public override string ToString()
        {
            return _name;
        }

        #endregion


        public List<SchemaColumn> SchemaColumns
        {
            get { return _schemaColumns; }

        }
        #endregion

        //private
        #region "Private"
        //private methods
        #region "Private methods"



        private void LoadSchemaColumns(int overlay)
        {
            // A new list replaces any earlier one on each load, so callers holding the old list
            // keep a stale copy.
            _schemaColumns = new List<SchemaColumn>();

            // With no desktop the list stays empty rather than null, which separates "no desktop"
            // from "not loaded".
            if (_sis != null)
            {
                _sis.GetOverlaySchema(overlay, EmbeddedStringLoader.GetString(942358202));

                _sis.LoadSchema(EmbeddedStringLoader.GetString(942358202));
                // The count is read after LoadSchema so it reflects the schema just fetched for
                // this overlay; columns are numbered 0 to count - 1.
                int iColumnCount = _sis.GetInt(SchemaAttribute, 0, EmbeddedStringLoader.GetString(942372512));

                for (int i = 0; i <= iColumnCount - 1; i++)
                {
                    SchemaColumn column = new SchemaColumn(_sis, i);

                    _schemaColumns.Add(column);
                }


            }
        }
        #endregion


        /// <summary>
        /// This adds a SchemaColumn to the overlay
        /// </summary>
        /// <param name="formula">The definition of the column</param> 
        public void AddSchemaColumn(string formula)
        {
            // Overlays built with the number/name/status constructor have no desktop, so this
            // method does nothing for them.
            if (_sis != null)
            {
                _sis.GetOverlaySchema(_overlayNo, EmbeddedStringLoader.GetString(942358202));

                _sis.LoadSchema(EmbeddedStringLoader.GetString(942358202));
                int iColumnCount = _sis.GetInt(SchemaAttribute, 0, EmbeddedStringLoader.GetString(942372512));

                bool blnDscrptnFound = false;




                for (int i = 0; i <= iColumnCount - 1; i++)
                {
                    // Null formulas compare as empty strings, so a null argument matches any
                    // column with an empty formula. Case, width and kana type are ignored, so
                    // "Abc" and "ABC" count as duplicates.
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(_sis.GetStr(SchemaColumnAttribute, i, EmbeddedStringLoader.GetString(942351416)) ?? "", formula ?? "",
                                        CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0)
                    {
                        blnDscrptnFound = true;
                        break;
                    }
                    else { continue; }
                }


                // A formula that already exists leaves the schema untouched, so repeated calls are
                // harmless.
                if (blnDscrptnFound == false)
                {
                    // Inserting at index iColumnCount appends after the last column. The schema
                    // must then be stored and set back on the overlay before reloading, or the
                    // reload would read the old columns.
                    _sis.InsertSchemaColumn(formula, iColumnCount);
                    _sis.StoreSchema(EmbeddedStringLoader.GetString(942358202));

                    _sis.SetOverlaySchema(_overlayNo, EmbeddedStringLoader.GetString(942358202));
                    // Clear is called on the list from the last load. For an overlay whose list
                    // was never loaded this field is null and the clear is skipped.
                    _schemaColumns?.Clear();
                    LoadSchemaColumns(_overlayNo);
                }

            }
        }


        #endregion

        //fields
        #region "Fields"
        private const short OverlayAttribute = 5;
        private const short DatasetAttribute = 6;
        private const short SchemaAttribute = 11;
        private const short SchemaColumnAttribute = 12;

        private Talbenor.SIS.GisLink.Library.Desktop _sis;
        private int _overlayNo =-1;
        private string _name;
        private int _status;
        private int _dataSetNo;
        private string _datasetClass;
        private List<SchemaColumn> _schemaColumns;
        #endregion

    }
}
