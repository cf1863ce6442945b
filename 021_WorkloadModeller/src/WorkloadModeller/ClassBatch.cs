/*
 * Holds the batch's operations in order. Because BatchOperation declares its subclasses with
 * XmlInclude, entries such as Attendance serialize through Models.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Windows.Forms;


namespace WorkloadModeller
{
    [Serializable()]
    public class ClassBatch
    {
        private List<BatchOperation> _models;

        public ClassBatch()
        {
            _models = new List<BatchOperation>();
        }

        public List<BatchOperation> Models
        {
            get { return _models; }
            set { _models = value; }
        }
    }
}
