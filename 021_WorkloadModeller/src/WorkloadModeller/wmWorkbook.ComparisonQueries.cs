/*
 * Looks up ids, text values and detail rows in a SQLite database through a SQLiteCommand that the
 * caller owns and passes into every helper. Each helper overwrites the command's CommandText, runs
 * a reader, reads at most the first row (the list builders read every row) and closes the reader
 * before returning, so the same command can be reused for the next call. ResolveAndLoadDetails
 * chains the others: LoadRecordAndCheckText decides whether the stored reference can be used
 * directly, otherwise TryParseEntry and FindLookupValue produce a substitute, and LoadMatchDetails
 * fills the caller's ref outputs. The Select and Load helpers catch every exception and fall back
 * to sentinel values, while the list and count builders let exceptions reach the caller.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Text;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {
        /// <summary>
        /// Returns the first column of the first row as an int: 0 when the query returns no rows,
        /// and -2 when anything throws. For example, poolRole 9 makes GetPeriodLabel throw inside
        /// the try block, so the caller gets -2 rather than an exception.
        /// </summary>
        private int SelectIdByFilters(SQLiteCommand command, int year_from, int poolRole, string poolName, int asset_identifier)
        {
            int result = -2;
            SQLiteDataReader poolScaleReader = null;

            try
            {
                // Arguments fill placeholders {0} to {3} in order: year, period label for the
                // role, pool name after the shared Replace pair, and the asset id.
                command.CommandText = string.Format(EmbeddedStringLoader.GetString(942279564), new object[]
                {
                    year_from,
                    GetPeriodLabel(poolRole),
                    poolName.Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108)),
                    asset_identifier
                });

                poolScaleReader = command.ExecuteReader();

                // The HasRows check lets an empty result (0) be told apart from a failure (-2).
                if (!poolScaleReader.HasRows)
                {
                    result = 0;
                }
                else
                {
                    poolScaleReader.Read();
                    result = poolScaleReader.GetInt32(0);
                }
            }
            catch (Exception)
            {
            }

            // The reader is closed after the catch so it is released on both paths; it stays null
            // when ExecuteReader itself threw.
            if (poolScaleReader != null && !poolScaleReader.IsClosed)
            {
                poolScaleReader.Close();
            }

            return result;
        }

        /// <summary>
        /// Unlike SelectIdByFilters there is no HasRows check. An empty result makes Read return
        /// false, GetInt32 then throws with no current row, and the catch turns that into -2, so
        /// here -2 covers both "no row" and "error".
        /// </summary>
        private int SelectScalarId(SQLiteCommand command, int year_from, int poolRole, int asset_identifier)
        {
            int result = -2;
            SQLiteDataReader poolScaleReader = null;

            try
            {
                command.CommandText = string.Format(EmbeddedStringLoader.GetString(942279547), year_from, GetPeriodLabel(poolRole), asset_identifier);

                poolScaleReader = command.ExecuteReader();
                poolScaleReader.Read();

                result = poolScaleReader.GetInt32(0);
            }
            catch (Exception)
            {
            }

            if (poolScaleReader != null && !poolScaleReader.IsClosed)
            {
                poolScaleReader.Close();
            }

            return result;


        }

        /// <summary>
        /// Returns -2 when the first column is NULL as well as on error or an empty result
        /// (IsDBNull throws with no current row). A caller cannot tell those three cases apart.
        /// </summary>
        private int SelectNullableId(SQLiteCommand command, int year_from, int poolRole, string poolName)
        {
            int result = -2;
            SQLiteDataReader poolScaleReader = null;

            try
            {
                command.CommandText = string.Format(EmbeddedStringLoader.GetString(942279905), year_from,  GetPeriodLabel(poolRole), poolName.Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108)));

                poolScaleReader = command.ExecuteReader();
                poolScaleReader.Read();

                if (!poolScaleReader.IsDBNull(0))
                {
                    result = poolScaleReader.GetInt32(0);
                }
            }
            catch (Exception)
            {
            }

            if (poolScaleReader != null && !poolScaleReader.IsClosed)
            {
                poolScaleReader.Close();
            }

            return result;


        }

        /// <summary>
        /// Defaults to 0 rather than -2, so a missing row, a NULL value and a failed query all
        /// return 0. The first format argument is another loaded string and the second is the
        /// filter after the shared Replace pair.
        /// </summary>
        private int SelectIdByName(SQLiteCommand command, string filter)
        {
            int result = 0;
            SQLiteDataReader assetSchemaReader = null;

            try
            {
                command.CommandText = string.Format(EmbeddedStringLoader.GetString(942279754), EmbeddedStringLoader.GetString(942306330), filter.Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108)));

                assetSchemaReader = command.ExecuteReader();
                assetSchemaReader.Read();

                if (!assetSchemaReader.IsDBNull(0))
                {
                    result = assetSchemaReader.GetInt32(0);
                }
            }
            catch (Exception)
            {
            }
            if (assetSchemaReader != null && !assetSchemaReader.IsClosed)
            {
                assetSchemaReader.Close();
            }

            return result;
        }

        /// <summary>
        /// Every ref output is reset to its sentinel first (empty text, -1, false, -999), so a
        /// caller sees those values whenever no row matches or the query fails. The query is a base
        /// clause plus optional clauses for the workload count and the AI text.
        /// </summary>
        private void LoadMatchDetails(SQLiteCommand command, CellLabel workload, int scaleId, string poolName, string AI, ref string timeShiftPerUnit, ref double cost_per_unit, ref int capacity_min, ref int capacity_max, ref bool ignoreHoliday, ref double maxVisits)
        {
            timeShiftPerUnit = string.Empty;
            cost_per_unit = -1.0;
            capacity_min = -1;
            capacity_max = -1;
            ignoreHoliday = false;
            maxVisits = -999;

            SQLiteDataReader poolTimingReader = null;
            StringBuilder QueryBuilder = new StringBuilder(string.Format(EmbeddedStringLoader.GetString(942279710), scaleId, poolName.Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108)), workload.GetTitle().Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108))));
            // The count clause is added only for a positive count; a count of 0 or below leaves
            // the query unfiltered by count.
            if (workload.GetCount() > 0)
            {
                QueryBuilder.Append(string.Format(EmbeddedStringLoader.GetString(942280117), workload.GetCount()));
            }
            if (!string.IsNullOrWhiteSpace(AI))
            {
                // When AI contains the marker string, the text before its first occurrence decides
                // the clause form. For example, with AI "12<marker>x" the prefix "12" parses as
                // Int32 and the first form is used. A prefix such as "AB" uses the second form,
                // which also receives the prefix itself.
                if (AI.Contains(EmbeddedStringLoader.GetString(942304278)))
                {
                    string scaRefReplaced = AI.Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108));
                    // The prefix is cut from the already-replaced text, so the prefix passed to
                    // the second form carries the same substitution as the full AI.
                    scaRefReplaced = scaRefReplaced.Substring(0, scaRefReplaced.IndexOf(EmbeddedStringLoader.GetString(942304278)));

                    int tempVar = 0;
                    if (Int32.TryParse(scaRefReplaced, out tempVar))
                    {
                        QueryBuilder.Append(string.Format(EmbeddedStringLoader.GetString(942280011), AI.Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108))));
                    }
                    else
                    {
                        QueryBuilder.Append(string.Format(EmbeddedStringLoader.GetString(942280035), AI.Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108)), scaRefReplaced));
                    }
                }
                else
                {
                    QueryBuilder.Append(string.Format(EmbeddedStringLoader.GetString(942279959), AI.Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108))));
                }
            }
            try
            {
                command.CommandText = QueryBuilder.ToString();
                poolTimingReader = command.ExecuteReader();

                // Only the first row is read. Columns 0 to 5 map to the six outputs in order, and
                // a NULL column leaves that output at its sentinel.
                if (poolTimingReader.HasRows)
                {
                    poolTimingReader.Read();

                    if (!poolTimingReader.IsDBNull(0))
                    {
                        timeShiftPerUnit = poolTimingReader.GetString(0);
                    }

                    if (!poolTimingReader.IsDBNull(1))
                    {
                        cost_per_unit = poolTimingReader.GetDouble(1);
                    }

                    if (!poolTimingReader.IsDBNull(2))
                    {
                        capacity_min = poolTimingReader.GetInt32(2);
                    }

                    if (!poolTimingReader.IsDBNull(3))
                    {
                        capacity_max = poolTimingReader.GetInt32(3);
                    }

                    if (!poolTimingReader.IsDBNull(4))
                    {
                        // ignoreHoliday becomes true only when column 4 equals the loaded string
                        // under the current culture, ignoring case, kana type and width. Any other
                        // non-NULL text sets it to false.
                        ignoreHoliday = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(poolTimingReader.GetString(4), EmbeddedStringLoader.GetString(942305470), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
                    }

                    if (!poolTimingReader.IsDBNull(5))
                    {
                        maxVisits = poolTimingReader.GetDouble(5);
                    }
                }
            }
            catch (Exception)
            {
            }

            if (poolTimingReader != null && !poolTimingReader.IsClosed)
            {
                poolTimingReader.Close();
            }
        }

        /// <summary>
        /// The outputs are reset here as well because the lookup path may never call
        /// LoadMatchDetails, and the caller must still get the sentinels. A true result from
        /// LoadRecordAndCheckText means a row was found whose reference is not an integer, so that
        /// reference is queried directly. Otherwise, a substitute AI is looked up.
        /// </summary>
        private void ResolveAndLoadDetails(SQLiteCommand command, CellLabel workload, int scaleId, string poolName, string AI, ref string timeShiftPerUnit, ref double cost_per_unit, ref int capacity_min, ref int capacity_max, ref bool ignoreHoliday, ref double maxVisits)
        {
            timeShiftPerUnit = string.Empty;
            cost_per_unit = -1.0;
            capacity_min = -1;
            capacity_max = -1;
            ignoreHoliday = false;
            maxVisits = -999;


            string scaRef = string.Empty;
            string gisType = string.Empty;

            string assetType = string.Empty;
            string assetGid = string.Empty;
            string assetIdField = string.Empty;
            if (!LoadRecordAndCheckText(command, scaleId, AI, ref scaRef, ref gisType, ref assetType, ref assetGid, ref assetIdField))
            {

                // When the record supplied no gisType (including when no row was found), AI and
                // the ref fields are passed to TryParseEntry. When a row with a numeric reference
                // did supply gisType, the record's own values are used unchanged.
                if (string.IsNullOrEmpty(gisType))
                {
                    TryParseEntry(AI, ref scaRef, ref gisType, ref assetType, ref assetGid);
                }

                // An empty lookup result skips LoadMatchDetails, which leaves the sentinel values
                // set above.
                string tempAI = FindLookupValue(command, scaleId, gisType, assetType, assetGid);
                if (!string.IsNullOrEmpty(tempAI))
                {
                    LoadMatchDetails(command, workload, scaleId, poolName, tempAI, ref timeShiftPerUnit, ref cost_per_unit, ref capacity_min, ref capacity_max, ref ignoreHoliday, ref maxVisits);
                }


            }
            else
            {

                // scaRef can be empty here when column 0 was NULL, because TryParse of an empty
                // string fails and the result is then true. LoadMatchDetails then omits its AI
                // clause.
                LoadMatchDetails(command, workload, scaleId, poolName, scaRef, ref timeShiftPerUnit, ref cost_per_unit, ref capacity_min, ref capacity_max, ref ignoreHoliday, ref maxVisits);


            }


        }

        /// <summary>
        /// The returned bool does not mean "row found". It is true only when a row exists and its
        /// first column does not parse as Int32. For example, "1234" gives false, "AB12" gives
        /// true, and a NULL value (left as empty text) gives true. No row or an exception gives
        /// false. The five ref outputs are cleared first and filled only from non-NULL columns.
        /// </summary>
        private bool LoadRecordAndCheckText(SQLiteCommand command, int workLoadAssetIndex, string rootAI, ref string scaRef, ref string gisType, ref string gid_type, ref string gid, ref string gid_idField)
        {
            var result = false;

            scaRef = string.Empty;
            gisType = string.Empty;
            gid_type = string.Empty;
            gid = string.Empty;
            gid_idField = string.Empty;

            SQLiteDataReader assetTypeSchemaReader = null;

            try
            {

                command.CommandText = string.Format(EmbeddedStringLoader.GetString(942280386), rootAI.Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108)), workLoadAssetIndex);

                assetTypeSchemaReader = command.ExecuteReader();

                if (assetTypeSchemaReader.HasRows)
                {
                    assetTypeSchemaReader.Read();

                    if (!assetTypeSchemaReader.IsDBNull(0))
                    {
                        scaRef = assetTypeSchemaReader.GetString(0);
                    }

                    if (!assetTypeSchemaReader.IsDBNull(1))
                    {
                        gisType = assetTypeSchemaReader.GetString(1);
                    }

                    if (!assetTypeSchemaReader.IsDBNull(2))
                    {
                        gid_type = assetTypeSchemaReader.GetString(2);
                    }
                    if (!assetTypeSchemaReader.IsDBNull(3))
                    {
                        gid = assetTypeSchemaReader.GetString(3);
                    }

                    if (!assetTypeSchemaReader.IsDBNull(4))
                    {
                        gid_idField = assetTypeSchemaReader.GetString(4);
                    }

                    //I don't like this, but we need to determine if we
                    //are handling a number or a string, and if its a string
                    //then its obviously not numeric, and we need to look up
                    //the SCA_REF in a diff way

                    int tempVar = 0;
                    if (Int32.TryParse(scaRef, out tempVar))
                    {
                        result = false;
                    }
                    else
                    {
                        result = true;
                    }

                }
            }
            catch (Exception)
            {
            }

            if (assetTypeSchemaReader != null && !assetTypeSchemaReader.IsClosed)
            {
                assetTypeSchemaReader.Close();
            }

            return result;
        }

        /// <summary>
        /// Runs two queries in sequence. The first is specific and includes the GID, and it runs
        /// only when GID is not blank. If that yields nothing, or is skipped, a broader query on
        /// scale, GIS type and GID type alone is run. The text arguments are upper-cased and passed
        /// through a Replace pair before formatting. An empty string means neither query found a
        /// value.
        /// </summary>
        private string FindLookupValue(SQLiteCommand command, int scaleId, string gisType, string gidType, string GID)
        {
            string result = string.Empty;
            string engGID = string.Empty;

            if (!string.IsNullOrWhiteSpace(GID))
            {

                string APS = string.Format(EmbeddedStringLoader.GetString(942280222), new object[]
                {
                    scaleId,
                    gisType.ToUpper().Replace(EmbeddedStringLoader.GetString(942400888), EmbeddedStringLoader.GetString(942360108)),
                    gidType.ToUpper().Replace(EmbeddedStringLoader.GetString(942400888), EmbeddedStringLoader.GetString(942360108)),
                    GID.ToUpper().Replace(EmbeddedStringLoader.GetString(942400888), EmbeddedStringLoader.GetString(942360108))
                });

                engGID = SelectFirstStringWithSuffix(command, APS);
            }

            if (string.IsNullOrEmpty(engGID))
            {
                string APS = string.Format(EmbeddedStringLoader.GetString(942280568), scaleId, gisType.ToUpper().Replace(EmbeddedStringLoader.GetString(942400888), EmbeddedStringLoader.GetString(942360108)), gidType.ToUpper().Replace(EmbeddedStringLoader.GetString(942400888), EmbeddedStringLoader.GetString(942360108)));

                engGID = SelectFirstStringWithSuffix(command, APS);
            }

            if (!string.IsNullOrEmpty(engGID))
            {
                result = engGID;
            }

            return result;
        }

        /// <summary>
        /// Appends the loaded suffix unless the query already ends with it. The check upper-cases
        /// only the query, so it matches only when the suffix's stored form is itself upper case.
        /// Returns the first column of the first row, or empty text when there are no rows, the
        /// value is NULL or the query throws.
        /// </summary>
        private string SelectFirstStringWithSuffix(SQLiteCommand command, string query)
        {
            string gid = string.Empty;
            string queryFull = query;
            if (!(queryFull.ToUpper().EndsWith(EmbeddedStringLoader.GetString(942276673))))
            {
                queryFull = query + EmbeddedStringLoader.GetString(942276673);
            }

            SQLiteDataReader engGIDReader = null;

            try
            {
                command.CommandText = queryFull;

                engGIDReader = command.ExecuteReader();

                if (engGIDReader.HasRows)
                {
                    engGIDReader.Read();

                    if (!engGIDReader.IsDBNull(0))
                    {
                        gid = engGIDReader.GetString(0);
                    }
                }
            }
            catch (Exception)
            {
            }

            if (engGIDReader != null && !engGIDReader.IsClosed)
            {
                engGIDReader.Close();
            }

            return gid;
        }


        /// <summary>
        /// Maps a role index from 0 to 7 to one of eight loaded labels, and throws
        /// ApplicationException outside that range. For example, 3 returns the fourth entry. The
        /// callers above invoke it inside their try blocks, so an out-of-range role becomes their
        /// failure sentinel.
        /// </summary>
        private string GetPeriodLabel(int engineerType)
        {
            if (engineerType < 0 | engineerType > 7)
            {
                throw new ApplicationException(EmbeddedStringLoader.GetString(942276688));
            }

            string[] roles = new string[] {EmbeddedStringLoader.GetString(942360239), EmbeddedStringLoader.GetString(942360273), EmbeddedStringLoader.GetString(942360294), EmbeddedStringLoader.GetString(942360308), EmbeddedStringLoader.GetString(942360196),
                                        EmbeddedStringLoader.GetString(942360203), EmbeddedStringLoader.GetString(942360216), EmbeddedStringLoader.GetString(942387583) };
            return roles[engineerType];
        }

        /// <summary>
        /// Uses the same 0 to 7 range and error as GetPeriodLabel but a second, parallel set of
        /// eight labels. Index n in one array corresponds to index n in the other.
        /// </summary>
        private string GetShortPeriodLabel(int engineerType)
        {
            if (engineerType < 0 | engineerType > 7)
            {
                throw new ApplicationException(EmbeddedStringLoader.GetString(942276688));
            }

            string[] roles = new string[] { EmbeddedStringLoader.GetString(942276608), EmbeddedStringLoader.GetString(942276618), EmbeddedStringLoader.GetString(942276636), EmbeddedStringLoader.GetString(942276647), EmbeddedStringLoader.GetString(942276649),
                                        EmbeddedStringLoader.GetString(942276668), EmbeddedStringLoader.GetString(942277062), EmbeddedStringLoader.GetString(942277064) };

            return roles[engineerType];
        }

        /// <summary>
        /// Reads every row for the year and builds a CellLabel from the name and value, with a NULL
        /// value becoming -1. An item is appended only if it is not in poolSchema (a null
        /// poolSchema excludes nothing) and not already in recordsList, both judged by CellLabel's
        /// own equality. Exceptions are not caught here.
        /// </summary>
        private void FillItemListExcluding(SQLiteCommand voCommand, int year_from, List<CellLabel> recordsList, List<CellLabel> poolSchema)
        {
            voCommand.CommandText = string.Format(EmbeddedStringLoader.GetString(942277075), year_from);

            SQLiteDataReader poolReader = voCommand.ExecuteReader();

            if (poolReader.HasRows)
            {
                while (poolReader.Read())
                {
                    string name = poolReader.GetString(0);

                    int value = -1;
                    if (!poolReader.IsDBNull(1))
                    {
                        value = poolReader.GetInt32(1);
                    }

                    CellLabel item = new CellLabel(name, value);

                    if (poolSchema == null || !(poolSchema.Contains(item)))
                    {
                        if (!(recordsList.Contains(item)))
                        {
                            recordsList.Add(item);

                        }
                    }
                }
            }

            poolReader.Close();
        }


        /// <summary>
        /// Same exclusion and de-duplication rules as FillItemListExcluding, but every item gets
        /// value 0 and the query is filtered by engineer text and scale id.
        /// </summary>
        private void FillItemsFromNames(SQLiteCommand command, string engineer, int scaleId, List<CellLabel> recordsList, List<CellLabel> poolSchema)
        {
            command.CommandText = string.Format(EmbeddedStringLoader.GetString(942277035), engineer, scaleId);

            SQLiteDataReader activityReader = command.ExecuteReader();
            if (activityReader.HasRows)
            {
                while (activityReader.Read())
                {
                    CellLabel item = new CellLabel(activityReader.GetString(0), 0);

                    if (poolSchema == null || !(poolSchema.Contains(item)))
                    {
                        if (!(recordsList.Contains(item)))
                        {
                            recordsList.Add(item);
                        }
                    }

                }
            }
            activityReader.Close();
        }
        /// <summary>
        /// The table name is appended directly after the loaded query prefix, and the int in the
        /// first column of the single result row is returned. Exceptions reach the caller.
        /// </summary>
        private int CountRowsMatching(SQLiteCommand command, string table_name)
        {
            int result = 0;

            command.CommandText = EmbeddedStringLoader.GetString(942276980) + table_name;

            SQLiteDataReader q_reader = command.ExecuteReader();

            q_reader.Read();

            result = q_reader.GetInt32(0);

            q_reader.Close();


            return result;
        }

        /// <summary>
        /// Collects the first column of every row as text, in the order the reader returns them. A
        /// query with no rows gives an empty list, not null.
        /// </summary>
        private List<string> ReadStringColumn(SQLiteCommand command, string query)
        {
            List<string> result = new List<string>();
            command.CommandText = query;

            SQLiteDataReader q_reader = command.ExecuteReader();

            if (q_reader.HasRows)
            {
                while (q_reader.Read())
                {
                    result.Add(q_reader.GetString(0));
                }
            }

            q_reader.Close();


            return result;
        }

    }
}
