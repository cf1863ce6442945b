using System;
using System.Xml.Serialization;

namespace WorkloadModeller
{
   //Need to set the include classes - otherwise you get an inexplicable error
    // When we are actually serializing one of these things the class needs to know 
    // the the classes that inherit the basic BatchOperation class.
    [XmlInclude(typeof(TurnOutModel))]
    [XmlInclude(typeof(PredictModel))]
    [XmlInclude(typeof(Filters))]
    [XmlInclude(typeof(Attendance))]
    [XmlInclude(typeof(Utilisation))]
    [XmlInclude(typeof(Incidents))]
    [XmlInclude(typeof(Comparison))]
    [XmlInclude(typeof(batchWorkbook))]

    [Serializable()]
    public class BatchOperation
    {

        private wmWorkbookType _workbookType;
        /// <summary>
        /// Field initializer reads the current database name, so a deserialized job gets it first
        /// and then the stored value overwrites it.
        /// </summary>
        private string _wmDatabase = ModellerUtilities.Database.DatabaseName;
        private string _operation = string.Empty;


        public BatchOperation()
        { }

        /// <summary>
        /// No-op by default; subclasses that talk to the desktop override it to receive the desktop
        /// after loading.
        /// </summary>
        public virtual void setSIS(Talbenor.SIS.GisLink.Library.Desktop sis)
        {
            
        }

        public void setWorkbookType(wmWorkbookType wmtype)
        {
            _workbookType = wmtype;
        }

        public wmWorkbookType getWorkbookType()
        {
            return _workbookType;
        }

        public string WmDatabase
        {
            get { return _wmDatabase; }
            set { _wmDatabase = value; }
        }

        public string Operation
        {
            get { return _operation; }
            set { _operation = value; }
        }

        /// <summary>
        /// Serializable twin of the get/set methods so the workbook type survives the XML round
        /// trip.
        /// </summary>
        public wmWorkbookType WorkbookType
        {
            get { return _workbookType; }
            set { _workbookType = value; }
        }
    }
}
