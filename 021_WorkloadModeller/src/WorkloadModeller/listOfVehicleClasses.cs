/*
 * Loads every vehicle class row once, in the constructor, into the public items list, and answers
 * all lookups from that list without going back to the database. Rows whose key column is null are
 * skipped. A null in any other column leaves a default: an empty name, not dual staffed, or the
 * value vehicleClass already holds. Name lookups compare with the current culture, ignoring case,
 * kana type and width, treat a null name as empty, and return the first match. When nothing
 * matches they return -1, an empty string, false or null.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Text;
using Talbenor.WorkloadModeller.Database;

namespace WorkloadModeller
{
    public class listOfVehicleClasses
    {
        /// <summary>
        /// Filled only by the constructor; since the field is public, later changes by callers are
        /// seen by every lookup.
        /// </summary>
        public List<vehicleClass> items;

        public listOfVehicleClasses()
        {
            this.items = new List<vehicleClass>();
            int i;
            DataTable dtItems = ModellerUtilities.Database.GetData(Select.SELECT_VEHICLE_CLASSES);
            // An empty result leaves items empty rather than failing.
            if (dtItems.Rows.Count > 0)
            {
                for (i = 0; i <= dtItems.Rows.Count - 1; i++)
                {
                    if (dtItems.Rows[i][EmbeddedStringLoader.GetString(942366120)] != DBNull.Value)
                    {
                        int tempPk = Convert.ToInt32(dtItems.Rows[i][EmbeddedStringLoader.GetString(942366120)]);

                        string tempName = string.Empty;
                        if (dtItems.Rows[i][EmbeddedStringLoader.GetString(942364149)] != DBNull.Value)
                        {
                            tempName = Convert.ToString(dtItems.Rows[i][EmbeddedStringLoader.GetString(942364149)]);
                        }

                        bool tempIsDualStaffed = false;
                        if (dtItems.Rows[i][EmbeddedStringLoader.GetString(942351675)] != DBNull.Value)
                        {
                            tempIsDualStaffed = Convert.ToBoolean(dtItems.Rows[i][EmbeddedStringLoader.GetString(942351675)]);
                        }

                        vehicleClass vC = new vehicleClass(tempPk, tempName, tempIsDualStaffed);

                        // The optional columns are applied after construction, so a null column
                        // leaves the field as the vehicleClass constructor set it.
                        if (dtItems.Rows[i][EmbeddedStringLoader.GetString(942351650)] != DBNull.Value)
                        {
                            vC.inAttendanceTarget = Convert.ToDouble(dtItems.Rows[i][EmbeddedStringLoader.GetString(942351650)]);
                        }
                        if (dtItems.Rows[i][EmbeddedStringLoader.GetString(942352080)] != DBNull.Value)
                        {
                            vC.averageMPH = Convert.ToDouble(dtItems.Rows[i][EmbeddedStringLoader.GetString(942352080)]);
                        }
                        if (dtItems.Rows[i][EmbeddedStringLoader.GetString(942366110)] != DBNull.Value)
                        {
                            vC.description = Convert.ToString(dtItems.Rows[i][EmbeddedStringLoader.GetString(942366110)]);
                        }
                        if (dtItems.Rows[i][EmbeddedStringLoader.GetString(942345257)] != DBNull.Value)
                        {
                            vC.selectionOrder = Convert.ToInt32(dtItems.Rows[i][EmbeddedStringLoader.GetString(942345257)]);
                        }

                        this.items.Add(vC);
                    }
                }
            }

        }

        public int getPkFromName(string name)
        {
            // Linear scan; when two rows share a name, the one read first wins.
            foreach (vehicleClass vC in this.items)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(vC.name ?? "", name ?? "", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    return vC.ClassKey;
                }
            }
            return -1;
        }

        public string getNameFromPk(int pk)
        {
            foreach (vehicleClass vC in this.items)
            {
                // Pk comparison is exact; an unknown key gives an empty string, which callers
                // cannot tell apart from a class with an empty name.
                if (vC.ClassKey == pk)
                {
                    return vC.name;
                }
            }
            return string.Empty;
        }

        public bool isDualStaffed(string vehicleClassName)
        {
            foreach (vehicleClass vC in this.items)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(vC.name ?? "", vehicleClassName ?? "", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    return vC.isDualStaffed;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns null rather than an empty list when no class matches, so callers must check
        /// before iterating.
        /// </summary>
        public List<int> resourceList(string vehicleClassName)
        {
            foreach (vehicleClass vC in this.items)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(vC.name ?? "", vehicleClassName ?? "", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    return vC.resourcedBy;
                }
            }
            return null;
        }
    }
}
