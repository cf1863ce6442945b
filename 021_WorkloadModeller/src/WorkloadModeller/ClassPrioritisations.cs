using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using Talbenor.WorkloadModeller.Database;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.Globalization;

namespace WorkloadModeller
{
    /// <summary>
    /// methods and properties for managing all prioritisation rules
    /// </summary>
    public class ClassPrioritisations
    {
        List<prioritisationSet> sets;

        public ClassPrioritisations()
        {
            sets = new List<prioritisationSet>();
        }

        #region methods

        /// <summary>
        /// return true if the supplied string matched an extant prioritisation set
        /// </summary>
        /// <param name="name">set name to compare to</param>
        /// <returns>true if match, false if not</returns>
        public bool NameExists(string name)
        {
            int pk;
            double limit;
            string comment;

            return load(name, out pk, out limit, out comment);
        }

        /// <summary>
        /// load a prioritisation set
        /// </summary>
        /// <param name="name">name of set to look for</param>
        /// <param name="pk">out int as the pk</param>
        /// <param name="limit">out double as the limit for overriding priority choices</param>
        /// <param name="comment">out string as the comment for this set</param>
        /// <returns>true if match, false if not</returns>
        static private bool load(string name, out int pk, out double limit, out string comment)
        {
            bool found = false;
            pk = -1;
            limit = 0;
            comment = String.Empty;

            DataTable setData = ModellerUtilities.Database.GetData(Select.PrioritisationSetFromName, name);
            // A name counts as found only when exactly one row matches. Zero rows and duplicate
            // names both report false and leave pk at -1.
            if (setData.Rows.Count == 1)
            {
                found = true;
                // Columns are read by position: 0 is the pk, 2 is the comment, 3 is the limit. A
                // change to the column order of the query breaks these reads.
                pk = Convert.ToInt32(setData.Rows[0][0]);

                if (setData.Rows[0][2] != DBNull.Value)
                {
                    comment = Convert.ToString(setData.Rows[0][2]);
                }
                if (setData.Rows[0][3] != DBNull.Value)
                {
                    // A NULL limit in the database comes back as 0 here, while the set loaded from
                    // the database keeps its default of -1.
                    limit = Convert.ToDouble(setData.Rows[0][3]);
                }
            }

            return found;
        }

        /// <summary>
        /// save a prioritisation set defined in a form
        /// </summary>
        /// <param name="name">prioritisation name</param>
        /// <param name="comment">comment</param>
        /// <param name="limit">limit</param>
        /// <param name="dgv">datagridview whith the set</param>
        public void SaveFromForm(string name, string comment, string limit, DataGridView dgv)
        {
            prioritisationSet formSet = new prioritisationSet(name, comment, limit, dgv);

            formSet.Save();
        }

        /// <summary>
        /// update a prioritisationSet
        /// </summary>
        /// <param name="name">name of the set, this won't change</param>
        /// <param name="comment">new comment to that the set</param>
        /// <param name="limit">new limit for the set</param>
        /// <param name="dgv">inputs</param>
        public void UpdateFromForm(string name, string comment, string limit, DataGridView dgv)
        {
            // This takes the pk of the last set in Sets, not a pk looked up by name. The caller
            // must make sure that set is the one being edited. An empty Sets throws
            // ArgumentOutOfRangeException.
            int pk = Sets[Sets.Count - 1].pk;  // last one in the list of sets

            prioritisationSet formSet = new prioritisationSet(name, comment, limit, dgv);
            formSet.pk = pk;

            // update the main record
            ModellerUtilities.Database.UpdateData(Update.UpdatePrioritisationRuleDetails, pk, comment, limit);
            
            // delete the old list elements
            ModellerUtilities.Database.Delete(Delete.DeletePrioritisationElementsForPrioritisation, pk);

            // insert all the new list elements
            foreach (prioritisationSetElement elem in formSet.elements)
            {
                elem.insertElementRecord(pk);
            }
        }

        /// <summary>
        /// convert an applies to enum type to a string
        /// </summary>
        /// <param name="applies">enum</param>
        /// <returns>string for database</returns>
        public static string AppliesString(AppliesTo applies)
        {
            string appliesString = null;

            switch (applies)
            {
                case AppliesTo.IncidentNumber:
                    appliesString = EmbeddedStringLoader.GetString(942359399);  //"Incident number";
                    break;

                case AppliesTo.IncidentType:
                    appliesString = EmbeddedStringLoader.GetString(942359421);  // "Incident type";
                    break;

                case AppliesTo.LifeRiskCategory:
                    appliesString = EmbeddedStringLoader.GetString(942359305);  // "Life risk category";
                    break;
		        
                // Unrecognised has no database string, so storing an element of that kind throws
                // here.
                default:
                    throw new Exception(EmbeddedStringLoader.GetString(942359330));  // "Internal error, unrecognised \"applies to\" type";
            }
            return appliesString;
        }

        /// <summary>
        /// convert a string to an applies to enum type
        /// </summary>
        /// <param name="appliesString">string</param>
        /// <returns>enum</returns>
        public static AppliesTo AppliesEnum(string appliesString)
        {
            // ToUpper never returns null, so the ?? has no effect. A null appliesString throws
            // NullReferenceException before the compare is reached.
            string s = appliesString.ToUpper() ?? string.Empty;
            // The compare ignores case, kana type and width, so for example "incident number" and
            // "INCIDENT NUMBER" both match.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, EmbeddedStringLoader.GetString(942359759), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)  // "INCIDENT NUMBER"
            {
                return AppliesTo.IncidentNumber;
            }

            s = appliesString.ToUpper() ?? string.Empty;
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, EmbeddedStringLoader.GetString(942359781), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)  // "INCIDENT TYPE"
            {
                return AppliesTo.IncidentType;
            }

            s = appliesString.ToUpper() ?? string.Empty;
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(s, EmbeddedStringLoader.GetString(942359793), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)  // "LIFE RISK CATEGORY"
            {
                return AppliesTo.LifeRiskCategory;
            }

            // Any text that matches none of the three names comes back as Unrecognised rather than
            // throwing. Callers use this value to skip rows.
            return AppliesTo.Unrecognised;
        }

        #endregion methods

        #region properties

        /// <summary>
        /// prioritisation sets
        /// </summary>
        public List<prioritisationSet> Sets
        {
            get { return sets; }
        }

        #endregion

        #region prioritisationSet class

        public class prioritisationSet
        {
            private int pkSetId = -1;
            private string name;
            private string comment;
            private double limit = -1;

            private List<prioritisationSetElement> list;

            public prioritisationSet()  //default constructor
            {
                list = new List<prioritisationSetElement>();
                name = String.Empty;
                comment = String.Empty;
            }

            /// <summary>
            /// construct a set from user input on a form
            /// </summary>
            /// <param name="name">name of set</param>
            /// <param name="comment">comment for set</param>
            /// <param name="limit">limit for set</param>
            /// <param name="dgv">input data grid view</param>
            public prioritisationSet(string name, string comment, string limit, DataGridView dgv)
            {
                list = new List<prioritisationSetElement>();
                this.name = name;
                this.comment = comment;
                this.limit = Convert.ToDouble(limit);

                foreach (DataGridViewRow row in dgv.Rows)
                {
                    // Both the type cell and the value cell are read with .ToString(). An empty
                    // cell, including the grid's new-row placeholder, throws
                    // NullReferenceException unless the grid fills those cells in.
                    AppliesTo appliesTo = ClassPrioritisations.AppliesEnum(row.Cells[0].Value.ToString());
                    // Rows whose type text is not recognised are dropped without any message, so
                    // the saved set can hold fewer elements than the grid shows.
                    if (appliesTo != AppliesTo.Unrecognised)
                    {
                        this.list.Add(new prioritisationSetElement(appliesTo, row.Cells[1].Value.ToString()));
                    }
                }
            }

            /// <summary>
            /// construct a complete set from the database
            /// </summary>
            /// <param name="name">name to look for</param>
            public prioritisationSet(string name)
            {
                list = new List<prioritisationSetElement>();
                DataTable setData = ModellerUtilities.Database.GetData(Select.PrioritisationSetFromName, name);
                // The set is filled in only when exactly one row matches the name. Otherwise pk
                // stays -1, list stays empty and limit stays -1. CopySet relies on that pk of -1,
                // and elements returns an empty list for such a set.
                if (setData.Rows.Count == 1)
                {
                    pkSetId = Convert.ToInt32(setData.Rows[0][0]);
                    this.name = name;
                    if (setData.Rows[0][2] != DBNull.Value)
                    {
                        comment = Convert.ToString(setData.Rows[0][2]);
                    }
                    if (setData.Rows[0][3] != DBNull.Value)
                    {
                        limit = Convert.ToDouble(setData.Rows[0][3]);
                    }

                    // get each element
                    list = new List<prioritisationSetElement>();
                    DataTable elementsData = ModellerUtilities.Database.GetData(Select.PrioritisationElementsForPrioritisation, pkSetId.ToString());
                    for (int i = 0, len = elementsData.Rows.Count; i <= len - 1; i++)
                    {
                        AppliesTo appliesTo = ClassPrioritisations.AppliesEnum(Convert.ToString(elementsData.Rows[i][EmbeddedStringLoader.GetString(942359136)]));
                        list.Add(new prioritisationSetElement(Convert.ToInt32(elementsData.Rows[i][EmbeddedStringLoader.GetString(942359154)]), pkSetId, appliesTo, Convert.ToString(elementsData.Rows[i][EmbeddedStringLoader.GetString(942359163)])));
                    }
                }
            }

            #region properties

            public string Name
            {
                get { return name; }
                set { name = value; }
            }

            public string Comment
            {
                get { return comment; }
                set { comment = value; }
            }

            public double Limit
            {
                get { return limit; }
                set { limit = value; }
            }

            public int pk
            {
                get { return pkSetId; }
                set { pkSetId = value; }
            }

            public List<prioritisationSetElement> elements
            {
                get { return list; }
            }

            #endregion properties

            #region methods

            /// <summary>
            /// insert a new prioritisation set, returns pk
            /// </summary>
            /// <returns>inserted set pk</returns>
            public int Save()
            {
                // -1 means the header insert failed or the new row could not be found again by
                // name.
                int pk = -1;

                // insert the main record
                if (ModellerUtilities.Database.InsertPrioritisationRule(name, comment, limit))
                {
                    // get the inserted pk
                    int primaryKey;
                    double lim;
                    string com;

                    // Elements can be inserted only after the header exists, because each element
                    // row needs the set's pk.
                    if (ClassPrioritisations.load(name, out primaryKey, out lim, out com))
                    {
                        pk = primaryKey;

                        // insert all the list elements once we have the pk.
                        foreach (prioritisationSetElement elem in this.list)
                        {
                            elem.insertElementRecord(primaryKey);
                        }
                    }
                }

                return pk;
            }

            /// <summary>
            /// true if the prioritisation can be applied to the incident, false if not
            /// </summary>
            /// <param name="incidentCode">incident type code</param>
            /// <param name="lifeRiskCategory">life risk category</param>
            /// <param name="incidentNumber">incident number</param>
            /// <returns>true if prioritisation applies to the incident, false if not</returns>
            public bool IncidentIncluded(string incidentCode, string lifeRiskCategory, long incidentNumber)
            {
                bool included = false;

                // The loop does not stop at the first hit. Every element is checked, so an
                // exception from any one of them escapes even after the set has already matched.
                foreach (prioritisationSetElement elem in list)
                {
                    switch (elem.AppliesToTypeEnum)
                    {
                        case AppliesTo.IncidentNumber:
                            try
                            {
                                // AppliesToValue is converted as a 32-bit int but compared with a
                                // long. Text that does not parse, or that falls outside the Int32
                                // range, throws and is swallowed below, so that element simply
                                // never matches.
                                if (incidentNumber == Convert.ToInt32(elem.AppliesToValue))
                                {
                                    included = true;
                                }
                            }
                            catch //conversion fails, no match for number
                            { }
                            break;

                        case AppliesTo.IncidentType:
                            // The pattern is run as a .NET regex on the incident code, ignoring
                            // case. A null incidentCode makes Regex.IsMatch throw, and so does a
                            // pattern that is not a valid regex. Neither exception is caught here.
                            if (Regex.IsMatch(incidentCode, elem.Pattern, RegexOptions.IgnoreCase))
                            {
                                included = true;
                            }
                            break;

                        case AppliesTo.LifeRiskCategory:
                            // A null category and a null value both become empty strings before
                            // the compare. So an element with no value matches an incident with no
                            // category.
                            if (CultureInfo.CurrentCulture.CompareInfo.Compare(lifeRiskCategory ?? string.Empty, elem.AppliesToValue ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                            {
                                included = true;
                            }
                            break;
                    }
                }

                return included;
            }

            #endregion methods

        }  // end of prioritisationSet class

        #endregion prioritisationSet class

        #region prioritisationSetElement class

        /// <summary>
        /// Unrecognised is returned when the text cannot be parsed. It has no text form, so
        /// AppliesString throws for it.
        /// </summary>
        public enum AppliesTo
        { IncidentType, LifeRiskCategory, IncidentNumber, Unrecognised };

        public class prioritisationSetElement
        {
            private int pkElementId = -1;
            private int fkSetId = -1;
            AppliesTo appliesTo = AppliesTo.Unrecognised;
            string appliesToValue;
            string pattern;

            public prioritisationSetElement(AppliesTo appliesTo, string value)
            {
                this.appliesTo = appliesTo;
                this.appliesToValue = value;
                // The regex form is built once, here. A later change to AppliesToValue through its
                // setter does not update Pattern.
                pattern = convertSqlLikePatternToRegex(value);
            }

            public prioritisationSetElement(int pk, int entityPk, AppliesTo appliesTo, string value)
            {
                this.pkElementId = pk;
                this.fkSetId = entityPk;
                this.appliesTo = appliesTo;
                this.appliesToValue = value;
                pattern = convertSqlLikePatternToRegex(value);
            }

            public void insertElementRecord(int entityPk)
            {
                // The set pk is stored on the element before the insert, so the element keeps the
                // parent it was last written under.
                fkSetId = entityPk;
                ModellerUtilities.Database.InsertPrioritisationElement(fkSetId, ClassPrioritisations.AppliesString(appliesTo), appliesToValue);
            }

            #region properties

            public string AppliesToType
            {
                get { return ClassPrioritisations.AppliesString(appliesTo); }
                set { appliesTo = ClassPrioritisations.AppliesEnum(value); }
            }

            public AppliesTo AppliesToTypeEnum
            {
                get { return appliesTo; }
            }

            public string AppliesToValue
            {
                get { return appliesToValue; }
                set { appliesToValue = value; }     // "10_20_", "16__"
            }

            public string Pattern
            {
                get { return pattern; }
            }

            #endregion properties

            #region methods

            /// <summary>
            /// converts a string that's usable in an sql LIKE clause to a regular expression.
            ///  
            /// e.g. "2_7000", "2%"
            /// </summary>
            /// <param name="input">string that contains sql LIKE expression, e.g. 1_20, 1%</param>
            /// <returns>regular expression</returns>
            private string convertSqlLikePatternToRegex(string input)
            {
                string convertedString = input;

                // compare against sql regex strings (left) and equivalent .net regular expression (right)
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359051), EmbeddedStringLoader.GetString(942359059));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359076), EmbeddedStringLoader.GetString(942359084));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359093), EmbeddedStringLoader.GetString(942359101));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359494), EmbeddedStringLoader.GetString(942359502));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359511), EmbeddedStringLoader.GetString(942359519));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359520), EmbeddedStringLoader.GetString(942359528));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359537), EmbeddedStringLoader.GetString(942359545));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359426), EmbeddedStringLoader.GetString(942359434));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359443), EmbeddedStringLoader.GetString(942359451));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359468), EmbeddedStringLoader.GetString(942359476));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359485), EmbeddedStringLoader.GetString(942359365));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359374), EmbeddedStringLoader.GetString(942359382));
                convertedString = convertedString.Replace(EmbeddedStringLoader.GetString(942359391), EmbeddedStringLoader.GetString(942359365));

                // The result is the converted text with one fixed string added before it and
                // another after it. The leading string is the same one the fourth Replace looks
                // for, and the trailing string is the same one the third Replace looks for.
                return EmbeddedStringLoader.GetString(942359494) + convertedString + EmbeddedStringLoader.GetString(942359093);
            }

            #endregion methods
        } // end of prioritisationSetElement class

        #endregion prioritisationSetElement class


        #region methods

        /// <summary>
        /// makes a copy of existing set under a new name and comment
        /// </summary>
        /// <param name="oldName">name of the set to copy</param>
        /// <param name="newName">name of the new set</param>
        /// <param name="newComment">comment for the new set</param>
        public void CopySet(string oldName, string newName, string newComment)
        {
            // Loading by the old name gives a full copy, elements included. Save then inserts it
            // as a new set, so the copy ends up with its own pk.
            prioritisationSet newSet = new prioritisationSet(oldName);
            // If the old name is missing or duplicated, the copy is skipped without any message.
            if (newSet.pk != -1)
            {
                newSet.Name = newName;
                newSet.Comment = newComment;
                newSet.Save();
            }
        }

        /// <summary>
        /// add a set tot the sets
        /// </summary>
        /// <param name="name">set name</param>
        public void LoadSet(string name)
        {
            // The set is added even when the name was not found. It then sits in Sets with pk -1
            // and an empty element list.
            sets.Add(new prioritisationSet(name));
        }

        /// <summary>
        /// add all prioritisations to the sets
        /// </summary>
        public void LoadAll()
        {
            // Blank or whitespace names are skipped. A name that occurs more than once still
            // builds a set object, but that set stays empty with pk -1.
            foreach (string name in ModellerUtilities.GetColumnValues(Select.PrioritisationSetFromName, null, null, false, 0))
            {
                if (!String.IsNullOrWhiteSpace(name))
                {
                    sets.Add(new prioritisationSet(name));
                }
            }
        }

        /// <summary>
        /// clear all prioritisation
        /// </summary>
        public void Clear()
        {
            // empty each prioritisation's list of elements
            foreach (prioritisationSet set in sets)
            {
                // Clear() on a set that was never found does nothing, because its elements list is empty.
                set.elements.Clear();
            }

            // empty the list of prioritisations
            sets.Clear();
        }

        /// <summary>
        /// get a list of all prioritisation to which the incident is applicable
        /// </summary>
        /// <param name="incidentCode"></param>
        /// <param name="lifeRiskCategory"></param>
        /// <param name="incidentNumber"></param>
        /// <returns></returns>
        public ClassPrioritisations ApplicablePrioritisations(string incidentCode, string lifeRiskCategory, long incidentNumber)
        {
            // The result stays null when no set applies, so callers must check for null rather
            // than for an empty list.
            ClassPrioritisations applicablePrioritisations = null;

            foreach (prioritisationSet set in sets)
            {
                if (set.IncidentIncluded(incidentCode, lifeRiskCategory, incidentNumber))
                {
                    if (applicablePrioritisations == null)
                    {
                        applicablePrioritisations = new ClassPrioritisations();
                    }
                    applicablePrioritisations.Sets.Add(set);
                }
            }

            return applicablePrioritisations;
        }

        /// <summary>
        /// checks if prioritisation can be applied to the supplied incident
        /// </summary>
        /// <param name="PrioritisationPk"></param>
        /// <param name="incidentCode"></param>
        /// <param name="lifeRiskCategory"></param>
        /// <param name="incidentNumber"></param>
        /// <returns></returns>
        public bool PrioritisationApplicable(int PrioritisationPk, string incidentCode, string lifeRiskCategory, long incidentNumber)
        {
            bool applicable = false;

            foreach (prioritisationSet set in sets)
            {
                // check that this prioritisation can be applied to the incident
                if (set.pk == PrioritisationPk && set.IncidentIncluded(incidentCode, lifeRiskCategory, incidentNumber))
                {
                    applicable = true;
                    break;
                }
            }

           return applicable;
        }

        /// <summary>
        /// returns a prioritisation limit for a particular pk
        /// </summary>
        /// <param name="PrioritisationPk"></param>
        /// <returns></returns>
        public double PrioritisationLimit(int PrioritisationPk)
        {
            // An unknown pk gives 0, the same value a set loaded with a NULL limit has, so the two
            // cases cannot be told apart.
            double limit = 0;

            foreach (prioritisationSet set in sets)
            {
                if (set.pk == PrioritisationPk)
                {
                    limit = set.Limit;
                    break;
                }
            }
            return limit;
        }

        #endregion methods

    }  // End of class

}
