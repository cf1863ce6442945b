using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.Database;
using Talbenor.SIS.GisLink.Library;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Linq;
namespace WorkloadModeller
{
    /// <summary>
    /// Represents a collection of DeploymentRuleElements. For a given incident, the collection of DeploymentRuleElements are searched for the matching
    /// incident types, property types, and time periods. From these, the resulting list of appliances that should be sent as the response is decided.
    /// </summary>
    public class DeploymentRule
    {
        #region Private Fields
        /// <summary>
        /// Primary key for the deployment rule
        /// </summary>
        private int deploymentRulePk = -1;
        /// <summary>
        /// Name of the deployment rule
        /// </summary>
        private string deploymentRuleName = string.Empty;
        /// <summary>
        /// Comment for the deployment rule
        /// </summary>
        private string deploymentRuleComment = string.Empty;
        /// <summary>
        /// Comma separated list of incident fields that will be shown when a fire incident occurs. For instance: DETECTORS,OCCUPIER,OUTBUILDINGS,EXPOSURES.
        /// </summary>
        private string deploymentRuleIncidentField = string.Empty;
        /// <summary>
        /// Collection of deployment rule elements, each containing an incident type, property type, named period, a resulting appliance that should be sent, and a number of that appliance.
        /// </summary>
        private List<DeploymentRuleElement> deploymentRuleElements;
        /// <summary>
        /// Collection of named periods. Can be supplied to the deployment rule object and then available from the incidentResponse code.
        /// </summary>
        private namedPeriods deploymentNamedPeriods;
        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="name">Gives the name of the deploymentRule. If this matches an existing deploymentRule then
        /// the collection of deploymentRuleElements is loaded from the database</param>
        /// <param name="dgv">gives a reference to the deployment rules data grid view - if supplied and if the name exists as 
        /// an existing deployment rule the collection of deploymentRuleElements is loaded from the database and the data grid view is populated with these</param>
        public DeploymentRule(string name = "", DataGridView dgv = null)
        {
            deploymentRuleElements = new List<DeploymentRuleElement>();
            deploymentRuleName = name;
            // The lookup runs only for a non-blank name. A name with no database record leaves the
            // element list empty and the pk at -1, and it leaves the grid untouched.
            if (!string.IsNullOrWhiteSpace(name) && EstablishIfDeploymentRuleExists(deploymentRuleName))
            {
                if (dgv != null)
                {
                    PopulateDeploymentDataGridView(dgv);
                }
            }
        }

        private bool EstablishIfDeploymentRuleExists(string inDeploymentRuleName)
        {
            // The elements are read only after the header row is found, because they are fetched
            // by the pk that ReadData sets.
            if (!ReadData(inDeploymentRuleName))
                return false;
            return ReadDeploymentRuleElements();
        }

        private bool ReadData(string inDeploymentRuleName)
        {
            DataTable dr = ModellerUtilities.Database.GetData(Select.RetrieveDeploymentRuleRecord, inDeploymentRuleName);
            if (dr.Rows.Count > 0)
            {
                // Columns are read by position: pk, name, comment, then incident field. A change
                // to the query's column order would break these reads.
                deploymentRulePk = Convert.ToInt32(dr.Rows[0][0]);
                deploymentRuleName = Convert.ToString(dr.Rows[0][1]);
                if (dr.Rows[0][2] != DBNull.Value)
                    deploymentRuleComment = Convert.ToString(dr.Rows[0][2]);
                else
                    deploymentRuleComment = string.Empty;
                if (dr.Rows[0][3] != DBNull.Value)
                    deploymentRuleIncidentField = Convert.ToString(dr.Rows[0][3]);
                else
                    deploymentRuleIncidentField = string.Empty;
                return true;
            }
            return false;
        }

        private bool ReadDeploymentRuleElements()
        {
            // The element list is created empty in the constructor and only this read fills it, so
            // it holds no duplicates.
            DataTable dtbl = ModellerUtilities.Database.GetData(Select.RetrieveDeploymentRuleElements, deploymentRulePk.ToString());
            foreach (DataRow dr in dtbl.Rows)
            {
                DeploymentRuleElement dre = new DeploymentRuleElement(dr);
                deploymentRuleElements.Add(dre);
            }
            return true;
        }

        private void PopulateDeploymentDataGridView(DataGridView inDeploymentRulesGridView)
        {
            // The grid is cleared first so rows from a previously shown rule do not remain.
            inDeploymentRulesGridView.Rows.Clear();
            foreach (DeploymentRuleElement deployRuleElemItem in deploymentRuleElements)
            {
                DataGridViewRow dgvr = new DataGridViewRow();
                inDeploymentRulesGridView.Rows.Add(dgvr);

                // The row is added while the grid keeps its trailing blank new-entry row, so the
                // row just added sits second from the end. With two elements already shown and the
                // blank row, Rows.Count is 4 after the Add, and index 2 is the new row. This only
                // holds while the grid allows user-added rows; without that blank row, this index
                // would point one row too high.
                int row = inDeploymentRulesGridView.Rows.Count - 2;
                inDeploymentRulesGridView.Rows[row].Cells[EmbeddedStringLoader.GetString(942362873)].Value = deployRuleElemItem.incidentType;
                inDeploymentRulesGridView.Rows[row].Cells[EmbeddedStringLoader.GetString(942362774)].Value = deployRuleElemItem.propertyType;
                inDeploymentRulesGridView.Rows[row].Cells[EmbeddedStringLoader.GetString(942362787)].Value = deployRuleElemItem.namedPeriod;
                inDeploymentRulesGridView.Rows[row].Cells[EmbeddedStringLoader.GetString(942362815)].Value = deployRuleElemItem.applianceClass;
                inDeploymentRulesGridView.Rows[row].Cells[EmbeddedStringLoader.GetString(942362710)].Value = deployRuleElemItem.numAppliances;
            }

        }

        /// <summary>
        /// Load the collection of deployment rule elements from the data in the supplied deployment rule data grid view.
        /// </summary>
        /// <param name="inDeploymentRulesGridView"></param>
        /// <param name="isComplete">Ref parameter set to true if the deployment rules are complete - that is all fields are populated</param>
        /// <returns>true if successful, false if not.</returns>
        private bool LoadFromGrid(DataGridView inDeploymentRulesGridView, ref bool isComplete)
        {
            // The previous elements are discarded even if reading the grid then fails. On a
            // failure part-way through, the elements read before the failing row remain in the
            // list.
            deploymentRuleElements.Clear();
            isComplete = true;
            int ruleElemCount = 0;
            foreach (DataGridViewRow row in inDeploymentRulesGridView.Rows)
            {
                ruleElemCount++;
                ///When ReadOnly = true for this grid view the last row will have a null value for the first column, we do not want to attempt to read this.
                if (row.Cells[EmbeddedStringLoader.GetString(942362873)].Value != null)
                {
                    DeploymentRuleElement deploymentRuleElement = new DeploymentRuleElement();
                    bool allFieldsSupplied = true;
                    if (deploymentRuleElement.loadFromGridRow(row, ref allFieldsSupplied))
                    {
                        deploymentRuleElements.Add(deploymentRuleElement);
                        if (allFieldsSupplied == false)
                        {
                            isComplete = false;
                        }
                    }
                    else
                    {
                        // The first invalid row stops the whole load. The message has already been
                        // shown by loadFromGridRow.
                        return false; //some error occurred, such as the number of appliance not being able to be converted to int
                    }

                }
            }
            ///if there are not as many row elements as there are rows in the grid view then at least one row has not been completed - the isComplete condition will be set to false
            if (deploymentRuleElements.Count < inDeploymentRulesGridView.RowCount - 1) /// -1 is for RO grid view blank last row
            {
                isComplete = false;
            }

            ///Cannot save if there's no rule elements.
            if (deploymentRuleElements.Count == 0)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942362729), MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
                return false;
            }
            return (true);
        }

        public bool InsertIntoDatabase()
        {
            // A pk of -1 means the header insert failed, and no elements are written. If an
            // element insert fails, the elements already written before it stay in the database.
            deploymentRulePk = ModellerUtilities.Database.InsertDeploymentRuleName(deploymentRuleName, deploymentRuleComment, deploymentRuleIncidentField);
            if (deploymentRulePk != -1 && InsertDeploymentRuleElements())
                return true;
            return (false);
        }
        private bool InsertDeploymentRuleElements()
        {
            foreach (DeploymentRuleElement dre in deploymentRuleElements)
            {
                // The stored value is the appliance class pk, not the name shown in the grid, so
                // the name must resolve through applianceClassPk.
                if (!ModellerUtilities.Database.InsertDeploymentRuleElement(deploymentRulePk, dre.incidentType, dre.propertyType, dre.namedPeriod, dre.applianceClassPk, Convert.ToInt32(dre.numAppliances)))
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Load the collection of deployment rule elements from the supplied deployment rule data grid view.
        /// </summary>
        /// <param name="dgv"></param>
        /// <param name="rulesAreComplete">Set to true if all fields of the deployment rules are populated.</param>
        /// <returns>true if successful, false if not.</returns>
        public bool loadFromGrid(DataGridView dgv, ref bool rulesAreComplete)
        {
            return LoadFromGrid(dgv, ref rulesAreComplete);
        }

        #region Properties
        /// <summary>
        /// Gets or sets the name of the DeploymentRule.
        /// </summary>
        /// <returns>The name of the DeploymentRule.</returns>
        public string Name
        {
            get { return deploymentRuleName; }
            set { deploymentRuleName = value; }
        }

        /// <summary>
        /// Gets or sets the comment for the DeploymentRule.
        /// </summary>
        /// <returns>The comment for the DeploymentRule.</returns>
        public string Comment
        {
            get { return deploymentRuleComment; }
            set { deploymentRuleComment = value; }
        }

        /// <summary>
        /// Gets or sets an incident field that is available in the incident details (e.g. for Fire FSEC: Occupier, Exposures, Detectors, Outbuildings, ResponseArrangements)
        /// </summary>
        public string incidentField
        {
            get { return deploymentRuleIncidentField; }
            set { deploymentRuleIncidentField = value; }
        }

        /// <summary>
        /// i.e. the primary key for the Deployment Rule.
        /// </summary>
        public int pk
        {
            get { return deploymentRulePk; }
        }
        #endregion

        /// <summary>
        /// Work through the rule elements to find a match with the given parameters.
        /// </summary>
        /// <param name="incidentType"></param>
        /// <param name="propertyType"></param>
        /// <param name="incidentDateTime"></param>
        /// <param name="response"></param>
        /// <param name="reportTableName">Pass String.Empty to not produce a report.</param>
        /// <param name="incidentNo"></param>
        /// <returns></returns>
        public bool incidentResponse(string incidentType, string propertyType, DateTime incidentDateTime, List<int> response, string reportTableName, long incidentNo)
        {
            // The caller's list is reused and emptied here, so the caller must not depend on its
            // previous contents.
            response.Clear();
            List<string> arrangedResponses = new List<string>();
            string matchedIncidentType = string.Empty;
            string matchedPropertyType = string.Empty;

            //Create a list of deployment rule elements that are applicable.
            //Start by filtering by incident type.
            List<DeploymentRuleElement> ruleElements = new List<DeploymentRuleElement>();
            bool ruleFound = false;
            foreach (var item in elements)
            {
                if (!item.incidentTypeHasWildcard)
                {
                    // Exact matches take precedence, and wildcard elements are only considered
                    // when no exact incident type matched. item.incidentType must be non-null here
                    // because ToUpper is called before the ?? fallback. Every exact match is kept,
                    // so several elements with the same incident type all contribute.
                    if (String.Compare(item.incidentType.ToUpper() ?? string.Empty, incidentType.ToUpper() ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                    {
                        ruleFound = true;
                        ruleElements.Add(item);
                        matchedIncidentType = item.incidentType;
                    }
                }
            }

            if (!ruleFound)
            {
                int longestWildcardMatch = -1;
                string longestWildcardMatchIncidentType = string.Empty;
                foreach (var item in elements)
                {
                    // Only wildcard elements whose count of non-wildcard characters beats the best
                    // so far are tested, so the most specific pattern wins. If patterns with 3 and
                    // 5 non-wildcard characters both match, the 5 is kept. On a tie the comparison
                    // is strict, so the first element in list order keeps the match.
                    if (item.incidentTypeHasWildcard && item.incidentTypeNonWildcardLength > longestWildcardMatch)
                    {
                        // Regex.IsMatch throws on a null input, so the incidentType argument must
                        // not be null once the wildcard search is reached.
                        if (Regex.IsMatch(incidentType, item.incidentTypeRegExPattern))
                        {
                            //This is the longest match rule so far.
                            longestWildcardMatch = item.incidentTypeNonWildcardLength;
                            longestWildcardMatchIncidentType = item.incidentType;
                            matchedIncidentType = item.incidentType;
                        }
                    }
                }
                // The winner is remembered by its text, not by the element, so every element
                // sharing that exact wildcard string is collected in the next loop. This includes
                // elements with different property types or periods.
                if (!String.IsNullOrEmpty(longestWildcardMatchIncidentType))
                {
                    //Now get all rules with this incident type.
                    foreach (var item in elements)
                    {
                        if (String.Compare((item.incidentType ?? string.Empty), (longestWildcardMatchIncidentType ?? string.Empty), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                        {
                            ruleElements.Add(item);
                        }
                    }
                }


            }
            
            if (ruleElements.Count > 0)
            {
                //Now filter by property type.
                List<DeploymentRuleElement> ruleElements2 = new List<DeploymentRuleElement>();
                ruleFound = false;
                foreach (DeploymentRuleElement rule in ruleElements)
                {
                    if (!rule.propertyTypeHasWildcard)
                    {
                        if (String.Compare(rule.propertyType.ToUpper() ?? string.Empty, propertyType.ToUpper() ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                        {
                            ruleFound = true;
                            ruleElements2.Add(rule);
                            matchedPropertyType = rule.propertyType;
                        }
                    }
                }
                // The property-type stage repeats the incident-type rules, but only over the
                // elements that survived the incident-type stage. An exact property type beats any
                // wildcard, and the longest wildcard wins otherwise.
                if (!ruleFound)
                {
                    int longestWildcardMatch = -1;
                    string longestWildcardMatchPropertyType = string.Empty;
                    foreach (DeploymentRuleElement rule in ruleElements)
                    {
                        if (rule.propertyTypeHasWildcard && rule.propertyTypeNonWildcardLength > longestWildcardMatch)
                        {
                            if (Regex.IsMatch(propertyType, rule.propertyTypeRegExPattern))
                            {
                                //This is the longest match rule so far.
                                longestWildcardMatch = rule.propertyTypeNonWildcardLength;
                                longestWildcardMatchPropertyType = rule.propertyType;
                                matchedPropertyType = rule.propertyType;
                            }
                        }
                    }
                    if (!String.IsNullOrEmpty(longestWildcardMatchPropertyType))
                    {
                        //Now get all rules with this property type.
                        foreach (DeploymentRuleElement rule in ruleElements)
                        {
                            if (String.Compare(rule.propertyType ?? string.Empty, longestWildcardMatchPropertyType ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                            {
                                ruleElements2.Add(rule);
                            }
                        }
                    }
                }
                //Now we've got the names of matching incident types in ruleElements, and the property types in ruleElements2.
                ruleElements.Clear();
                if (ruleElements2.Count > 0)
                {
                    // namedPeriodList must be assigned before calling this method, which does not
                    // create one itself, unlike TestCoverage. The throw happens only once both
                    // type stages have matched, so a rule with no periods set can still answer
                    // unmatched incidents without error.
                    if (deploymentNamedPeriods == null)
                        throw new ApplicationException(EmbeddedStringLoader.GetString(942362657));
                    foreach (var item in ruleElements2)
                    {
                        string period = string.Empty;
                        // An element contributes only if the incident time falls inside its named
                        // period. Several elements can match at once, and all of them add
                        // appliances.
                        if (deploymentNamedPeriods.dateTimeInPeriod(item.namedPeriod, incidentDateTime, ref period) == true)
                        {
                            // Each arranged response is a formatted string that is later split on
                            // commas. The format must therefore put the appliance class pk first
                            // and the count second, as fields [0] and [1]. Anything after them,
                            // such as the period text, is never read back.
                            arrangedResponses.Add(String.Format(EmbeddedStringLoader.GetString(942363109), item.applianceClassPk, item.numAppliances, period));
                            //When we've got a positive match insert a row into the diagnostic report if one has been requested.
                            if (!String.IsNullOrEmpty(reportTableName))
                                ModellerUtilities.Database.InsertArtMatchReportRecord(reportTableName, (int)incidentNo, matchedIncidentType, matchedPropertyType, period, item.applianceClass, Convert.ToInt32(item.numAppliances));
                        }
                    }
                    //If there was no match then insert a blank row into the diagnostic report if one has been requested.
#pragma warning disable S875 // "&" and "|" operands should not be used instead of "&&" and "||"
                    if (arrangedResponses.Count == 0 & !String.IsNullOrEmpty(reportTableName))
                        ModellerUtilities.Database.InsertArtMatchReportRecord(reportTableName, (int)incidentNo, matchedIncidentType, matchedPropertyType, string.Empty, string.Empty, 0);
#pragma warning restore S875 // "&" and "|" operands should not be used instead of "&&" and "||"
                    ruleElements2.Clear();
                }
                else
                {
                    //incident type matched but not property type, so insert  a row into the diagnostic report if one has been requested.
                    if (!String.IsNullOrEmpty(reportTableName))
                        ModellerUtilities.Database.InsertArtMatchReportRecord(reportTableName, (int)incidentNo, matchedIncidentType, string.Empty, string.Empty, string.Empty, 0);
                }
            }
            else
            {
                //no incident type match, so insert a blank row into the diagnostic report if one has been requested.
                if (!String.IsNullOrEmpty(reportTableName))
                    ModellerUtilities.Database.InsertArtMatchReportRecord(reportTableName, (int)incidentNo, string.Empty, string.Empty, string.Empty, string.Empty, 0);

            }
            // The response is built in two passes. Entries whose pk text equals either of the two
            // loaded strings are added first, then all others. The order of the response list
            // therefore depends on this split, and merging the loops would change it.
            foreach (string s in arrangedResponses)
            {
                string[] arrangedResponse1 = s.Split(',');
                if (String.Compare(arrangedResponse1[0], EmbeddedStringLoader.GetString(942363127), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 | String.Compare(arrangedResponse1[0], EmbeddedStringLoader.GetString(942363128), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                    for (int i = 0; i <= Convert.ToInt32(arrangedResponse1[1]) - 1; i++)
                        response.Add(Convert.ToInt32(arrangedResponse1[0]));
            }
            foreach (string s in arrangedResponses)
            {
                string[] arrangedResp = s.Split(',');
                if (String.Compare(arrangedResp[0], EmbeddedStringLoader.GetString(942363127), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0 & String.Compare(arrangedResp[0], EmbeddedStringLoader.GetString(942363128), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                    for (int i = 0; i <= Convert.ToInt32(arrangedResp[1]) - 1; i++)
                        response.Add(Convert.ToInt32(arrangedResp[0]));
            }
            // The method returns false whenever no appliance was added, including a successful
            // match whose counts are all zero. The response list is cleared at the start, so a
            // false result leaves it empty.
            return (response.Count > 0);

        }
        /// <summary>
        /// Gets a reference to the collection of deployment rule DeploymentRuleElements.
        /// </summary>
        public List<DeploymentRuleElement> elements
        {
            get { return deploymentRuleElements; }
        }

        /// <summary>
        /// An optional reference to a named periods object that, if populated, will be used to demultiplex a given time into a named period during the testing code.
        /// </summary>
        public namedPeriods namedPeriodList
        {
            get { return deploymentNamedPeriods; }
            set { deploymentNamedPeriods = value; }
        }

        /// <summary>
        /// Tests the coverage for this deployment rule (takes all incidents from the supplied view and
        /// ensures that there is a deployment rule that supports the incident type, property type, and named period).
        /// </summary>
        /// The testReport parameter will contain one line for each combination not covered by the deployment rule,
        /// together with the number of incidents having that combination.
        /// <param name="incidentView">View containing incidents to be tested.</param>
        /// <param name="testReport">A string containing only the uncovered deployment rules.</param>
        /// <param name="numIncidents">The total number of incidents tested.</param>
        /// <param name="numMatches">The total number of matches found between all incidents and this dployment rule.</param>
        /// <returns>A boolean, true means this rule has complete coverage, false means it is lacking.</returns>
        public bool TestCoverage(string incidentView, ref string testReport, ref int numIncidents, ref int numMatches)
        {
            // Each tally key describes one uncovered combination, and the value is how many
            // incidents share it. Three key shapes are used: the incident type alone (no incident
            // match), incident and property types (no property match), and incident type, property
            // type and date/time (no period match).
            Dictionary<string, int> testResults = new Dictionary<string, int>();
            bool allIncidentsMatch = true;
            StringBuilder stBld = new StringBuilder();
            // testReport stays null when every incident is covered. Callers should test for null
            // rather than for an empty string.
            testReport = null;
            // TestCoverage supplies an empty namedPeriods when none was set, so the throw inside
            // the loop cannot occur here. The new object stays assigned to this rule afterwards.
            if (deploymentNamedPeriods == null)
                deploymentNamedPeriods = new namedPeriods();

            //Prepare a report on the differences between the rule and the incident view.
            numIncidents = 0;
            numMatches = 0;
            DataTable dtbl = ModellerUtilities.Database.GetData(Select.GetArtTestReportData, incidentView, incidentField);
            for (int ii = 0; ii <= dtbl.Rows.Count - 1; ii++)
            {
                numIncidents += 1;
                int incidentNo = Convert.ToInt32(dtbl.Rows[ii][EmbeddedStringLoader.GetString(942363009)]);
                string incidentType = string.Empty;
                string propertyType = string.Empty;
                // A null date leaves DateTime.MinValue, which is then checked against the named
                // periods like any other time.
                DateTime incidentDateTime = new DateTime();
                if (dtbl.Rows[ii][EmbeddedStringLoader.GetString(942363026)] != DBNull.Value)
                {
                    incidentType = Convert.ToString(dtbl.Rows[ii][EmbeddedStringLoader.GetString(942363026)]);
                }
                if (dtbl.Rows[ii][EmbeddedStringLoader.GetString(942363053)] != DBNull.Value)
                {
                    propertyType = Convert.ToString(dtbl.Rows[ii][EmbeddedStringLoader.GetString(942363053)]);
                }
                if (dtbl.Rows[ii][EmbeddedStringLoader.GetString(942363064)] != DBNull.Value)
                {
                    incidentDateTime = Convert.ToDateTime(dtbl.Rows[ii][EmbeddedStringLoader.GetString(942363064)]);
                }

                List<string> arrangedResponses = new List<string>();
                //Create a list of deployment rule elements that are applicable.
                //Start by filtering by incident type.
                List<DeploymentRuleElement> ruleElements = new List<DeploymentRuleElement>();
                bool ruleFound = false;
                // The matching below follows the same exact-then-longest-wildcard rules as
                // incidentResponse, so coverage results agree with real responses. A change to one
                // copy must be made in the other as well.
                foreach (var item in elements)
                {
                    if (!item.incidentTypeHasWildcard)
                    {
                        if (String.Compare(item.incidentType.ToUpper() ?? string.Empty, incidentType.ToUpper() ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                        {
                            ruleFound = true;
                            ruleElements.Add(item);
                        }
                    }
                }

                if (!ruleFound)
                {
                    int longestWildcardMatch = -1;
                    string longestWildcardMatchIncidentType = string.Empty;
                    foreach (var item in elements)
                    {
                        if (item.incidentTypeHasWildcard && item.incidentTypeNonWildcardLength > longestWildcardMatch)
                        {
                            if (Regex.IsMatch(incidentType, item.incidentTypeRegExPattern))
                            {
                                //This is the longest match rule so far.
                                longestWildcardMatch = item.incidentTypeNonWildcardLength;
                                longestWildcardMatchIncidentType = item.incidentType;
                            }
                        }
                    }
                    if (!String.IsNullOrEmpty(longestWildcardMatchIncidentType))
                    {
                        //Now get all rules with this incident type.
                        foreach (var item in elements)
                        {
                            if (String.Compare((item.incidentType ?? string.Empty), (longestWildcardMatchIncidentType ?? string.Empty), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                            {
                                ruleElements.Add(item);
                            }
                        }
                    }


                }

                if (ruleElements.Count > 0)
                {
                    //Now filter by property type.
                    List<DeploymentRuleElement> ruleElements2 = new List<DeploymentRuleElement>();
                    ruleFound = false;
                    foreach (DeploymentRuleElement rule in ruleElements)
                    {
                        if (!rule.propertyTypeHasWildcard)
                        {
                            if (String.Compare(rule.propertyType.ToUpper() ?? string.Empty, propertyType.ToUpper() ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                            {
                                ruleFound = true;
                                ruleElements2.Add(rule);
                            }
                        }
                    }
                    if (!ruleFound)
                    {
                        int longestWildcardMatch = -1;
                        string longestWildcardMatchPropertyType = string.Empty;
                        foreach (DeploymentRuleElement rule in ruleElements)
                        {
                            if (rule.propertyTypeHasWildcard && rule.propertyTypeNonWildcardLength > longestWildcardMatch)
                            {
                                if (Regex.IsMatch(propertyType, rule.propertyTypeRegExPattern))
                                {
                                    //This is the longest match rule so far.
                                    longestWildcardMatch = rule.propertyTypeNonWildcardLength;
                                    longestWildcardMatchPropertyType = rule.propertyType;
                                }
                            }
                        }
                        if (!String.IsNullOrEmpty(longestWildcardMatchPropertyType))
                        {
                            //Now get all rules with this property type.
                            foreach (DeploymentRuleElement rule in ruleElements)
                            {
                                if (String.Compare(rule.propertyType ?? string.Empty, longestWildcardMatchPropertyType ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                                {
                                    ruleElements2.Add(rule);
                                }
                            }
                        }
                    }
                    //Now we've got the names of matching incident types in ruleElements, and the property types in ruleElements2.
                    ruleElements.Clear();

                    if (ruleElements2.Count > 0)
                    {
                        if (deploymentNamedPeriods == null)
                            throw new ApplicationException(EmbeddedStringLoader.GetString(942362657));
                        foreach (var item in ruleElements2)
                        {
                            string period = string.Empty;
                            if (deploymentNamedPeriods.dateTimeInPeriod(item.namedPeriod, incidentDateTime, ref period) == true)
                            {
                                arrangedResponses.Add(String.Format(EmbeddedStringLoader.GetString(942363109), item.applianceClassPk, item.numAppliances, period));
                            }
                        }
                        if (arrangedResponses.Count == 0)
                        {
                            //When no match has been found with any combination of incident type, property type, and date/time, add it to the tally of unmatched items.
                            string res1 = incidentType + EmbeddedStringLoader.GetString(942362956) + propertyType + EmbeddedStringLoader.GetString(942362956) + incidentDateTime.ToString();
                            int nm = 0;
                            if (testResults.TryGetValue(res1, out nm))
                                testResults[res1] = nm + 1;
                            else
                                testResults.Add(res1, 1);
                        }
                        else
                        {
                            // numMatches counts incidents with at least one in-period element, not
                            // the number of appliances or elements matched.
                            numMatches += 1;
                        }
                        ruleElements2.Clear();
                    }
                    else
                    {
                        //incident type matched, but not property type.
                        string res2 = incidentType + EmbeddedStringLoader.GetString(942362956) + propertyType + EmbeddedStringLoader.GetString(942362956);
                        int nm = 0;
                        if (testResults.TryGetValue(res2, out nm))
                            testResults[res2] = nm + 1;
                        else
                            testResults.Add(res2, 1);
                    }
                }
                else
                {
                    //No incident type matched.
                    string res = incidentType + EmbeddedStringLoader.GetString(942362964);
                    int nm = 0;
                    if (testResults.TryGetValue(res, out nm))
                        testResults[res] = nm + 1;
                    else
                        testResults.Add(res, 1);
                }
            }

            //Now form the report.
            if (testResults.Count > 0)
            {
                //We know we don't have complete coverage if there are some results.
                allIncidentsMatch = false;
                List<string> Keys = testResults.Keys.ToList();
                // Keys are sorted so the report lists combinations in a stable, alphabetical
                // order.
                Keys.Sort();
                foreach (var item in Keys)
                {
                    stBld.AppendFormat(EmbeddedStringLoader.GetString(942362973), item, EmbeddedStringLoader.GetString(942362956), testResults[item], EmbeddedStringLoader.GetString(942362984));
                }
            }

            if (stBld.Length > 0)
                testReport = stBld.ToString();
            return (allIncidentsMatch);
        }
    }

    /// <summary>
    /// An element (i.e. a row record) in a deployment rule, it contains
    /// text fields that specify the incident type, property type, named period, applianceClass name, and number of appliances to send.
    /// </summary>
    /// <example>
    /// Incident type WELFARE, property type GARDEN, time period MORNINGWEEKDAYPEAK is the incident match criteria,
    /// 1 FIREENGINERETAINED,1 FIREENGINERETAINEDSQLSTATOP4X4 is the result that will happen if the above criteria are met.
    /// That is if there is an incident type as stated and property type as stated and the date and time matches the morning peak weekday period then
    /// send 2 appliances - 1 FIREENGINERETAINED and 1 FIREENGINERETAINEDSQLSTATOP4X4.
    /// </example>
    public class DeploymentRuleElement
    {
        #region Private Fields
        private string elementIncidentType = string.Empty;
        private string elementPropertyType = string.Empty;
        private string elementNamedPeriod = string.Empty;
        private string elementApplianceClass = string.Empty;
        private string elementNumAppliances = string.Empty;
        #endregion

        public DeploymentRuleElement()
        {
        }

        /// <summary>
        /// Every column is optional: a DBNull column leaves the field empty.
        /// </summary>
        public DeploymentRuleElement(DataRow Dr)
        {

            //- Type of incident that invokes the vehicle type to be mobilised 

            //- Property type that invokes the vehicle type to be mobilised. 

            //- Time band that invokes the vehicle type to be mobilised. 
            
            //- Appliance that is to be used. 
            
            //- Number of appliances of this type.

            if (Dr[EmbeddedStringLoader.GetString(942363026)] != DBNull.Value)
            {
                this.elementIncidentType = Convert.ToString(Dr[EmbeddedStringLoader.GetString(942363026)]);
            }
            if (Dr[EmbeddedStringLoader.GetString(942363053)] != DBNull.Value)
            {
                this.elementPropertyType = Convert.ToString(Dr[EmbeddedStringLoader.GetString(942363053)]);
            }
            if (Dr[EmbeddedStringLoader.GetString(942362992)] != DBNull.Value)
            {
                this.elementNamedPeriod = Convert.ToString(Dr[EmbeddedStringLoader.GetString(942362992)]);
            }
            if (Dr[EmbeddedStringLoader.GetString(942362882)] != DBNull.Value)
            {
                Int32 i = Convert.ToInt32(Dr[EmbeddedStringLoader.GetString(942362882)]);
                // The pks -1 and -2 do not point at vehicle classes. They map to fixed names, and
                // applianceClassPk maps those names back, so they survive a save and reload.
                if (i == -1)
                {
                    this.elementApplianceClass = EmbeddedStringLoader.GetString(942362911);
                }
                else if  (i == -2)
                {
                    this.elementApplianceClass = EmbeddedStringLoader.GetString(942362932);
                }
                else
                {
                    // A pk with no class record leaves the appliance class empty, and
                    // applianceClassPk later turns that empty value into -2.
                    DataTable dt1 = ModellerUtilities.Database.GetData(Select.RetrieveVehicleClassName, i.ToString());
                    if (dt1.Rows.Count > 0)
                        this.elementApplianceClass = Convert.ToString(dt1.Rows[0][0]);
                }
            }
            if (Dr[EmbeddedStringLoader.GetString(942363330)] != DBNull.Value)
            {
                this.elementNumAppliances = Convert.ToString(Dr[EmbeddedStringLoader.GetString(942363330)]);
            }
        }
        public DeploymentRuleElement(string incidentType, string propertyType, string namedPeriod, string applianceClass, string numAppliances)
        {
            elementIncidentType = incidentType;
            elementPropertyType = propertyType;
            elementNamedPeriod = namedPeriod;
            elementApplianceClass = applianceClass;
            elementNumAppliances = numAppliances;

        }
        #region Properties
        /// <summary>
        /// Gets or sets the incident type for this DeploymentRuleElement.
        /// </summary>
        public string incidentType
        {
            get { return elementIncidentType; }
            set { elementIncidentType = value; }
        }

        /// <summary>
        /// Gets or sets the property type for this DeploymentRuleElement.
        /// </summary>
        public string propertyType
        {
            get { return elementPropertyType; }
            set { elementPropertyType = value; }
        }

        /// <summary>
        /// Gets or sets the named period for this DeploymentRuleElement.
        /// </summary>
        public string namedPeriod
        {
            get { return elementNamedPeriod; }
            set { elementNamedPeriod = value; }
        }

        /// <summary>
        /// Gets or sets the name of this appliance or appliance class for this DeploymentRuleElement.
        /// </summary>
        public string applianceClass
        {
            get { return elementApplianceClass; }
            set { elementApplianceClass = value; }
        }

        /// <summary>
        /// Gets the class primary key of the appliance for this DeploymentRuleElement.
        /// </summary>
        public int applianceClassPk
        {
            get
            {
                // An empty class name is treated the same as the -2 names, so a blank class never
                // triggers a database lookup.
                if (string.IsNullOrEmpty(elementApplianceClass) | (String.Compare(elementApplianceClass, EmbeddedStringLoader.GetString(942362932), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 | String.Compare(elementApplianceClass, EmbeddedStringLoader.GetString(942359374), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0))
                {
                    return -2;
                }
                else if (String.Compare(elementApplianceClass, EmbeddedStringLoader.GetString(942362911), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    return -1;
                }
                else
                {
                    // This can only return the current class if the deployment rule has the class name of the appliance,
                    // not the individual appliance names. If no class is found, it returns 0.
                    int pk = ModellerUtilities.Database.GetVehicleClassPk(elementApplianceClass);
                    // An unknown class name gives 0, which keeps it apart from the special -1 and
                    // -2 values.
                    if (pk != -1)
                    {
                        return pk;
                    }
                    else
                    {
                        return 0;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the number of appliances for this DeploymentRuleElement.
        /// </summary>
        public string numAppliances
        {
            get { return elementNumAppliances; }
            set { elementNumAppliances = value; }
        }
        #endregion

        /// <summary>
        /// Loads the incident type, property type, named period, applianceClass and numAppliances from a data grid view row,
        /// ready for saving to the database.
        /// </summary>
        /// <param name="dgvr"></param>
        /// <param name="allFieldsSupplied"></param>
        /// <returns></returns>
        public bool loadFromGridRow(DataGridViewRow dgvr, ref bool allFieldsSupplied)
        {
            try
            {
                allFieldsSupplied = true;
                // A null cell leaves the field unchanged and does not clear allFieldsSupplied.
                // Only a cell holding an empty string marks the row incomplete.
                if (dgvr.Cells[EmbeddedStringLoader.GetString(942362873)].Value != null)
                {
                    if (dgvr.Cells[EmbeddedStringLoader.GetString(942362873)].Value.ToString() != string.Empty)
                    {
                        elementIncidentType = Convert.ToString(dgvr.Cells[EmbeddedStringLoader.GetString(942362873)].Value);
                    }
                    else
                    {
                        allFieldsSupplied = false;
                    }
                }
                if (dgvr.Cells[EmbeddedStringLoader.GetString(942362774)].Value != null)
                {

                    if (dgvr.Cells[EmbeddedStringLoader.GetString(942362774)].Value.ToString() != string.Empty)
                    {
                        elementPropertyType = Convert.ToString(dgvr.Cells[EmbeddedStringLoader.GetString(942362774)].Value);
                    }
                    else
                    {
                        allFieldsSupplied = false;
                    }
                }
                if (dgvr.Cells[EmbeddedStringLoader.GetString(942362787)].Value != null)
                {
                    if (dgvr.Cells[EmbeddedStringLoader.GetString(942362787)].Value.ToString() != string.Empty)
                    {
                        elementNamedPeriod = Convert.ToString(dgvr.Cells[EmbeddedStringLoader.GetString(942362787)].Value);
                    }
                    else
                    {
                        allFieldsSupplied = false;
                    }
                }
                if (dgvr.Cells[EmbeddedStringLoader.GetString(942362815)].Value != null)
                {
                    if (dgvr.Cells[EmbeddedStringLoader.GetString(942362815)].Value.ToString() != string.Empty)
                    {
                        elementApplianceClass = Convert.ToString(dgvr.Cells[EmbeddedStringLoader.GetString(942362815)].Value);
                    }
                    else
                    {
                        allFieldsSupplied = false;
                    }
                }
                if (dgvr.Cells[EmbeddedStringLoader.GetString(942362710)].Value != null)
                {
                    int appquan = -1;
                    // The count must parse as an int and be zero or more. Zero is accepted. The
                    // original cell text is stored rather than the parsed number, so later
                    // Convert.ToInt32 calls parse it again.
                    if (!Int32.TryParse(Convert.ToString(dgvr.Cells[EmbeddedStringLoader.GetString(942362710)].Value), out appquan))
                    {
                        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942363358), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return false;
                    }
                    else
                    {
                        if (appquan >= 0)
                            elementNumAppliances = Convert.ToString(dgvr.Cells[EmbeddedStringLoader.GetString(942362710)].Value);
                        else
                        {
                            ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942363358), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return false;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any other failure in reading the row is shown to the user and reported as a
                // failed load, not rethrown.
                ModellerUtilities.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            return (true);
        }

        #region Incident Type, Property Type, IncidentResponse and TestCoverage-related members
        /// <summary>
        /// Flag set when the Incident Type contains a wildcard character.
        /// </summary>
        public bool incidentTypeHasWildcard
        {
            // This is evaluated on every access, so each read runs the regex again. The value
            // always follows the current incident type.
            get { return wildcardMatch(elementIncidentType); }
        }

        /// <summary>
        /// Flag set when the Property Type contains a wildcard character.
        /// </summary>
        public bool propertyTypeHasWildcard
        {
            get { return wildcardMatch(elementPropertyType); }
        }

        /// <summary>
        /// Flag set when the named period contains a wildcard character.
        /// </summary>
        public bool namedPeriodHasWildcard
        {
            get { return wildcardMatch(elementNamedPeriod); }
        }

        /// <summary>
        /// If there is a wildcard then this is the number of non-wildcard characters.
        /// </summary>
        public int incidentTypeNonWildcardLength
        {
            get { return nonWildcardLength(elementIncidentType); }
        }
        public string incidentTypeRegExPattern
        {
            get { return regExPattern(elementIncidentType); }
        }

        /// <summary>
        /// If there is a wildcard then this is the number of non-wildcard characters.
        /// </summary>
        public int propertyTypeNonWildcardLength
        {
            get { return nonWildcardLength(elementPropertyType); }
        }
        public string propertyTypeRegExPattern
        {
            get { return regExPattern(elementPropertyType); }
        }
        private bool wildcardMatch(string inString)
        {
            return Regex.IsMatch(inString, EmbeddedStringLoader.GetString(942363270));
        }
        private int nonWildcardLength(string inString)
        {
            int index = ModellerUtilities.CountCharOccurrences(inString, EmbeddedStringLoader.GetString(942363282));
            // The result is the text length minus the occurrences of the counted character. For an
            // 8-character value with 2 of them, the result is 6. A null value throws.
            return inString.Length - index;
        }
        private string regExPattern(string inString)
        {
            string pattern = inString;
            // The three replacements run in this order, and a later one also acts on the text
            // produced by an earlier one. Reordering them can change the resulting pattern.
            pattern = pattern.Replace(EmbeddedStringLoader.GetString(942359374), EmbeddedStringLoader.GetString(942359382));
            pattern = pattern.Replace(EmbeddedStringLoader.GetString(942359485), EmbeddedStringLoader.GetString(942363296));
            pattern = pattern.Replace(EmbeddedStringLoader.GetString(942363307), EmbeddedStringLoader.GetString(942363315));

            // The converted text is wrapped by a fixed format before it is used with
            // Regex.IsMatch.
            return String.Format(EmbeddedStringLoader.GetString(942363205), pattern);
        }
        #endregion
    }
}
