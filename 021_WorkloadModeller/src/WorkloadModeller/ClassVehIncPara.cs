/*
 * Wraps one database row of vehicle and incident parameters as read-only properties. The
 * constructor copies each of six columns only when it is not DBNull, so missing values stay at 0
 * for the numbers and null for the strings. The string properties then turn null into an empty
 * string, except incidentCode, which can return null.
 */
using System;
using System.Data;

namespace WorkloadModeller
{
    public class ClassVehIncPara
    {
        int pk;
        string vehicleClass;
        int stored;
        string category;
        string parameter1;
        string per;

        /// <summary>
        /// Each column name must exist in the row's table, because indexing a DataRow by an unknown
        /// name throws ArgumentException; non-numeric VEHINCPK or STORED values make Convert throw.
        /// </summary>
        public ClassVehIncPara(DataRow dbRecord)
        {
            if (dbRecord["VEHINCPK"] != DBNull.Value)
            {
                pk = Convert.ToInt32(dbRecord["VEHINCPK"]);
            }

            if (dbRecord["VEHICLECLASS"] != DBNull.Value)
            {
                vehicleClass = Convert.ToString(dbRecord["VEHICLECLASS"]);
            }

            if (dbRecord["STORED"] != DBNull.Value)
            {
                stored = Convert.ToInt32(dbRecord["STORED"]);
            }

            if (dbRecord["CAT"] != DBNull.Value)
            {
                category = Convert.ToString(dbRecord["CAT"]);
            }

            if (dbRecord["PARA1"] != DBNull.Value)
            {
                parameter1 = Convert.ToString(dbRecord["PARA1"]);
            }

            if (dbRecord["PER"] != DBNull.Value)
            {
                per = Convert.ToString(dbRecord["PER"]);
            }
        }

        public int VehicleCodePk
        {
            get { return pk; }
        }

        /// <summary>
        /// Returns the VEHICLECLASS column, just as mustAccompany returns the STORED column.
        /// </summary>
        public string incidentCode
        {
            get { return vehicleClass; }
        }

        public int mustAccompany
        {
            get { return stored; }
        }

        public string qualifier
        {
            get 
            {
                if (category == null)
                {
                    return string.Empty;
                }
                return category; 
            }
        }

        public string para1
        {
            get 
            {
                if (parameter1 == null)
                {
                    return string.Empty;
                }
                return parameter1; 
            }
        }

        public string namedPeriod
        {
            get 
            {
                if (per == null)
                {
                    return string.Empty;
                }
                return per; 
            }
        }
    }
}
