using System;
using Talbenor.WorkloadModeller.Utilities;

namespace WorkloadModeller
{
    /// <summary>
    /// Holds only a workbook type and its path; nothing here checks that the file exists.
    /// </summary>
    public class batchWorkbook
    {

        #region "Constructors"
        public batchWorkbook() { }


        public batchWorkbook( wmWorkbookType workbookType, string fileLocation)
        {
            _workbookType = workbookType;
            _fileLocation =  fileLocation;
      
        }

        #endregion



        #region " Properties"


        /// <summary>
        /// Sets and returns the file location for a batch workbook
        /// </summary>
        /// <value> The full file specification.</value>
        /// <returns>String</returns>
        public string FileLocation { get { return _fileLocation; } set { _fileLocation = value; } }


        /// <summary>
        /// Sets and returns the type of batch workbook
        /// </summary>
        /// <value> wmWorkbookType.</value>
        /// <returns>wmWorkbookType</returns> 
        public wmWorkbookType WorkbookType { get { return _workbookType; } set { _workbookType = value; } }
        #endregion

        #region"Methods"
        /// <summary>
        /// Returns the file location
        /// </summary>
        /// <returns>string</returns>
        public override string ToString()
        {
            // Shows only the file name, so two workbooks in different folders can display the same
            // text.
            return  Common.GetFileNameFromFullPath(_fileLocation) ;
        }

        #endregion 

        #region "Variables"
        private wmWorkbookType _workbookType;
        private string _fileLocation = string.Empty;     
   

        #endregion 
    }
}
