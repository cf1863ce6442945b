/*
 * Loads one ClassVehIncPara for each row of the wmAdditVehInc query on the shared modeller
 * database during construction, and exposes that list through items.
 */
using System.Collections.Generic;
using System.Data;
using Talbenor.WorkloadModeller.Database;
using Talbenor.SIS.GisLink.Library;
using Newtonsoft.Json;

namespace WorkloadModeller
{
    public class ClassAdditVehIncParas
    {
        private List<ClassVehIncPara> _additveincparas;


        public ClassAdditVehIncParas()
        {
            _additveincparas = new List<ClassVehIncPara>();

            // The query runs once, here; the list is a snapshot that later database changes do not
            // update.
            foreach (DataRow drAdditVehIncPara in ModellerUtilities.Database.GetData(Select.wmAdditVehInc).Rows)
            {
                ClassVehIncPara classVehIncPara = new ClassVehIncPara(drAdditVehIncPara);
                _additveincparas.Add(classVehIncPara);
            }
        }


        public List<ClassVehIncPara> items
        {
            get { return _additveincparas; }
        }
    }
}
