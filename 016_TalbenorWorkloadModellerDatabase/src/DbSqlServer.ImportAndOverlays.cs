/*
 * Imports reference data into this SQL Server schema and manages the connections, counts, table
 * names and map overlays built on it. An XML document is first checked against structure.xsd by
 * ValidateXmlFile; each Import method then reads one section of the document, skips any row whose
 * key already exists and returns how many rows it inserted. ImportFromDatabase copies whole tables
 * from another database through DbAccess, and InsertTableRows writes each table inside one
 * transaction on the shared connection. The schemaValid field is shared between ValidateXmlFile
 * and HandleValidationEvent, and lastError carries the text of the most recent insert failure.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using System.IO;
using System.Xml.Schema;
using System.Text.RegularExpressions;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Utilities;
using System.Diagnostics;
using System.ComponentModel;
using System.Globalization;

namespace Talbenor.WorkloadModeller.Database
{
    public partial class DbSqlServer : DbGeneric
    {
        #region Private_Attributes
        #endregion
        #region Update_Tables
        /// <summary>
        /// The schema is verified by an XML file in the 'Xml_Tables' folder called 'structure.xsd', so
        /// check that it validates.
        /// </summary>
        /// <param name="XmlDocument">The full path and name to the table data.</param>
        /// <returns>True = the schema of the XML file was validated.</returns>
        private bool ValidateXmlFile(string XmlDocument)
        {
            // Reset first, because HandleValidationEvent can only clear the flag; a false left
            // over from an earlier call would otherwise fail this one.
            schemaValid = true;
            // The schema path is formed by plain string concatenation onto the application path.
            string SchemaFile = FileUtilities.ApplicationPath() + @"Xml_Tables\structure.xsd";
            // When structure.xsd is missing, the failure is reported but the method still returns
            // true, because nothing clears schemaValid on this branch.
            if (File.Exists(SchemaFile))
            {
                // Note the order, must read in the the schema, prior to seeing
                // whether the validation passed.
                XmlReader myXmlReader = XmlReader.Create(SchemaFile);
                XmlSchema myXmlSchema;
                try
                {
                    // Problems found while reading the schema go to HandleValidationEvent, so they
                    // mark the result invalid without stopping the method.
                    myXmlSchema = XmlSchema.Read(myXmlReader, HandleValidationEvent);
                }
                finally
                {
                    // The reader is disposed in finally so the schema file is released even when
                    // XmlSchema.Read throws; that exception still reaches the caller.
                    if (myXmlReader != null)
                    {
                        myXmlReader.Dispose();
                    }
                }

                var schemaSet = new XmlSchemaSet();
                schemaSet.Add(myXmlSchema);
                XmlReaderSettings settings = new XmlReaderSettings();
                settings.ValidationType = ValidationType.Schema;
                settings.Schemas = schemaSet;
                // ProcessIdentityConstraints makes the schema's key and unique constraints part of
                // the check, and ReportValidationWarnings sends warnings to the handler as well as
                // errors.
                settings.ValidationFlags = XmlSchemaValidationFlags.ReportValidationWarnings | XmlSchemaValidationFlags.ProcessIdentityConstraints;
                settings.ValidationEventHandler += new ValidationEventHandler(HandleValidationEvent);
                // The document is opened by path, so a missing or locked file throws here, before
                // the try block below.
                using (XmlReader validationReader = XmlReader.Create(XmlDocument, settings))
                {
                    try
                    {
                        // The loop body is empty on purpose: reading the document through to the
                        // end is what runs validation, and each problem raises
                        // HandleValidationEvent during Read.
                        while (validationReader.Read())
                        {
                        }
                    }
                    catch (Exception Ex)
                    {
                        // Exceptions such as malformed XML end the read at that point; the message
                        // is reported and the document is treated as invalid.
                        OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, Ex.Message));
                        schemaValid = false;
                    }
                }
            }
            else
            {
                OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, "Cannot find the file structure.xsd"));
            }
            // True only when the schema file was missing, or no validation event or exception
            // occurred.
            return schemaValid;
        }

        /// <summary>
        /// Shared by schema reading and document validation; since warnings are also reported, a
        /// warning alone is enough to fail validation.
        /// </summary>
        private void HandleValidationEvent(object sender, ValidationEventArgs e)
        {
            OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, e.Message));
            schemaValid = false;
        }

        /// <summary>
        /// Reads every designstandard node and inserts a Design_Standards row for each
        /// Call_Sign_Prefix not yet present, returning the number of successful inserts; rows that
        /// already exist are left unchanged.
        /// </summary>
        private int ImportNamedRecords(XmlDocument xmlDocument)
        {
            int Updated = 0;
            foreach (XmlNode Node in xmlDocument.SelectNodes("tables/table/designstandards/designstandard"))
            {
                // Doubling single quotes keeps values inside the SQL string literals, so O'Neil
                // becomes O''Neil. A node without this attribute or Incident_Category throws a
                // NullReferenceException.
                string CallSignPrefix = Node.Attributes["Call_Sign_Prefix"].Value.Replace("'", "''");
                string IncidentCode = Node.Attributes["Incident_Category"].Value.Replace("'", "''");
                string Notes = string.Empty;
                // InnerXml keeps markup and entities, so a note containing & is stored as &amp;.
                if (Node.SelectSingleNode("Notes") != null) Notes = Node.SelectSingleNode("Notes").InnerXml.Replace("'", "''");

                if (Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM {0}.Design_Standards WHERE Call_Sign_Prefix='{1}'", Schema, CallSignPrefix))) == 0)
                {
                    // The key is one more than the current maximum, so a maximum of 7 gives 8; it
                    // stays 1 when the scalar query returns null.
                    int PK = 1;
                    object Obj = ExecuteScalarQuery(string.Format("SELECT MAX(DS_PK) FROM {0}.Design_Standards", Schema));
                    if (Obj != null) PK = ((int)Obj) + 1;
                    string sql = string.Empty;
                    // With empty notes the Notes column is left out of the insert, so it takes its
                    // database default.
                    if (Notes != string.Empty)
                    {
                        sql = string.Format("INSERT INTO {0}.Design_Standards (DS_PK,Call_Sign_Prefix,Incident_Category,Notes) VALUES ({1},'{2}','{3}','{4}')",
                            Schema, PK, CallSignPrefix, IncidentCode, Notes);
                    }
                    else
                    {
                        sql = string.Format("INSERT INTO {0}.Design_Standards (DS_PK,Call_Sign_Prefix,Incident_Category) VALUES ({1},'{2}','{3}')",
                            Schema, PK, CallSignPrefix, IncidentCode);
                    }
                    // Counted whenever ExecuteNonQuery reports success; the affected-row count is
                    // not checked here.
                    if (ExecuteNonQuery(sql, false, out int RowsAffected))
                    {
                        Updated++;
                    }
                }
            }
            return Updated;
        }

        /// <summary>
        /// Reads every structure node and adds it to Database_Structure through InsertBaseRecord
        /// when no row with that Source_Name exists. Optional child elements that are absent reach
        /// InsertBaseRecord as null.
        /// </summary>
        private int ImportBases(XmlDocument xmlDocument)
        {
            int Updated = 0;
            foreach (XmlNode Node in xmlDocument.SelectNodes("tables/table/structures/structure"))
            {
                string TableName = Node.Attributes["Name"].Value.Replace("'", "''");
                // Source is only compared with "true" below, so it is not quote-escaped.
                string DataSource = Node.Attributes["Source"].Value;
                string Description = null;
                int? RowLimit = null;
                string Filter = null;
                int? OrderBy = null;
                double? XOffset = null;
                double? YOffset = null;
                if (Node.SelectSingleNode("description") != null) Description = Node.SelectSingleNode("description").InnerXml.Replace("'", "''");
                // The numeric elements are parsed with the current thread culture, and a value
                // that does not parse throws and ends the whole import.
                if (Node.SelectSingleNode("XOffset") != null) XOffset = double.Parse(Node.SelectSingleNode("XOffset").InnerXml);
                if (Node.SelectSingleNode("YOffset") != null) YOffset = double.Parse(Node.SelectSingleNode("YOffset").InnerXml);
                if (Node.SelectSingleNode("RowLimit") != null) RowLimit = int.Parse(Node.SelectSingleNode("RowLimit").InnerXml);
                if (Node.SelectSingleNode("filter") != null) Filter = Node.SelectSingleNode("filter").InnerXml;
                if (Node.SelectSingleNode("OrderBy") != null) OrderBy = int.Parse(Node.SelectSingleNode("OrderBy").InnerXml);
                if (Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM {0}.Database_Structure WHERE Source_Name='{1}'", Schema, TableName))) == 0)
                {
                    // Source is turned into a flag by a case-insensitive comparison with "true":
                    // "True" gives true and any other text gives false.
                    if (InsertBaseRecord(TableName, Description, DataSource.ToLower() == "true",
                        RowLimit, Filter, OrderBy, XOffset, YOffset))
                    {
                        Updated++;
                    }
                }
            }
            return Updated;
        }

        /// <summary>
        /// Reads every vehicleclass node and adds a Vehicle_Classes row for each name not yet
        /// present; the key is the current maximum plus one and the insert itself is done by
        /// ExecuteCommandWithOptions, which receives null for absent optional values.
        /// </summary>
        private int ImportAppliances(XmlDocument xmlDocument)
        {
            int Updated = 0;
            foreach (XmlNode Node in xmlDocument.SelectNodes("tables/table/vehicleclasss/vehicleclass"))
            {
                string Name = Node.Attributes["VehicleClass"].Value.Replace("'", "''");
                string Description = null;
                double? Value = null;
                double? Speed = null;
                bool IsHelicopter = false;
                if (Node.SelectSingleNode("Value") != null) Value = double.Parse(Node.SelectSingleNode("Value").InnerXml);
                // IsHelicopter is true only for the text "true" in any case; an absent element or
                // any other text gives false.
                if (Node.SelectSingleNode("IsHelicopter") != null) IsHelicopter = Node.SelectSingleNode("IsHelicopter").InnerXml.ToLower() == "true";
                if (Node.SelectSingleNode("Speed") != null) Speed = double.Parse(Node.SelectSingleNode("Speed").InnerXml);
                if (Node.SelectSingleNode("Description") != null) Description = Node.SelectSingleNode("Description").InnerXml.Replace("'", "''");
                // Does the Vehicle Class exist?
                if (Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM {0}.Vehicle_Classes WHERE Name='{1}'", Schema, Name))) == 0)
                {
                    int PK = 1;
                    object Obj = ExecuteScalarQuery(string.Format("SELECT MAX(VehicleClasss_PK) FROM {0}.Vehicle_Classes", Schema));
                    if (Obj != null) PK = ((int)Obj) + 1;
                    if (ExecuteCommandWithOptions(PK, Name, IsHelicopter, Value, Speed, Description))
                    {
                        Updated++;
                    }
                }
            }
            return Updated;
        }

        /// <summary>
        /// Reads every appliance node and inserts it into Appliances. Because &amp;&amp;
        /// short-circuits, the insert runs only when the call sign is new and its vehicle class is
        /// found by exact name, so vehicle classes must be imported first; the class key is looked
        /// up twice and a row counts only when exactly one row was affected.
        /// </summary>
        private int ImportResourcedBy(XmlDocument xmlDocument)
        {
            int Updated = 0;
            foreach (XmlNode Node in xmlDocument.SelectNodes("tables/table/appliances/appliance"))
            {
                string CallSign = Node.Attributes["CallSign"].Value.Replace("'", "''");
                string VehicleClass = Node.Attributes["VehicleClass"].Value.Replace("'", "''");
                if (Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM {0}.Appliances WHERE CallSign ='{1}'", Schema, CallSign))) == 0
                    && GetVehicleClassPkExact(VehicleClass) > 0
                    && ExecuteNonQuery(string.Format("INSERT INTO {0}.Appliances (CallSign, VehicleClasss_PK) VALUES ('{1}', {2})", Schema, CallSign, GetVehicleClassPkExact(VehicleClass)), false, out int RowsAffected) && RowsAffected == 1)
                {
                    Updated++;
                }
            }
            return Updated;
        }

        /// <summary>
        /// Links call signs to base place names in Appliance_Base_Association. Each link needs no
        /// existing link, an existing appliance and a Database_Structure row named after the base,
        /// so appliances and bases must be imported first; the insert takes the highest
        /// Appliances_PK for the call sign.
        /// </summary>
        private int ImportBaseVehicleLinks(XmlDocument xmlDocument)
        {
            int Updated = 0;
            foreach (XmlNode Node in xmlDocument.SelectNodes("tables/table/applianceassociations/applianceassociation"))
            {
                string CallSign = Node.Attributes["CallSign"].Value.Replace("'", "''");
                string Base_PlaceName = Node.Attributes["Base_PlaceName"].Value.Replace("'", "''");
                // Check
                if (Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM {0}.Appliance_Base_Association WHERE Base_PlaceName ='{2}' AND Appliances_PK = (SELECT Appliances_PK FROM {0}.Appliances WHERE CallSign='{1}')", Schema, CallSign, Base_PlaceName))) == 0
                    && Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM {0}.Appliances WHERE CallSign ='{1}'", Schema, CallSign))) > 0
                    && Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM {0}.Database_Structure WHERE Source_Name='{1}'", Schema, Base_PlaceName))) > 0
                    && ExecuteNonQuery(string.Format("INSERT INTO {0}.Appliance_Base_Association (Base_PlaceName, Appliances_PK) VALUES ('{2}', (SELECT MAX(Appliances_PK) FROM {0}.Appliances WHERE CallSign='{1}'))", Schema, CallSign, Base_PlaceName), false, out int RowsAffected) && RowsAffected == 1)
                {
                    Updated++;
                }

            }
            return Updated;
        }

        /// <summary>
        /// Reads every basecapacity node and adds a capacity through
        /// UpdateData(Update.BaseCapacity, ...) when the vehicle class exists and no capacity row
        /// exists yet for that base and class. Existing capacities are not changed, and a Capacity
        /// value that is not an integer makes int.Parse throw.
        /// </summary>
        private int UpdateBaseCapacities(XmlDocument xmlDocument)
        {
            int Updated = 0;
            foreach (XmlNode Node in xmlDocument.SelectNodes("tables/table/scenario/basecapacity"))
            {
                string BaseName = Node.Attributes["Base_PlaceName"].Value.Replace("'", "''");
                string VehicleName = Node.Attributes["VehicleClass"].Value.Replace("'", "''");
                string Capacity = Node.Attributes["Capacity"].Value;
                int VehicleClassPk = GetVehicleClassPkExact(VehicleName);
                if (VehicleClassPk > 0 && Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM {0}.Base_Vehicle_Capacity WHERE Base_PlaceName ='{1}' AND VehicleClasss_PK={2}", Schema, BaseName, VehicleClassPk))) == 0)
                {
                    if (UpdateData(Update.BaseCapacity, BaseName, VehicleClassPk, int.Parse(Capacity)) == 1)
                    {
                        Updated++;
                    }
                }
            }

            return Updated;
        }

        /// <summary>
        /// Reads every lifeRiskSubType node, finds or creates its optional main type, then inserts
        /// the sub type if its name is new. When MainType is absent, the default of 1 is never
        /// used, because that insert leaves out Life_Risk_Main.
        /// </summary>
        private int ImportIncidentTypes(XmlDocument xmlDocument)
        {
            int Updated = 0;
            foreach (XmlNode Node in xmlDocument.SelectNodes("tables/table/lifeRiskSubTypes/lifeRiskSubType"))
            {
                string SubName = Node.Attributes["Name"].Value.Replace("'", "''");
                string MainName = string.Empty;
                if (Node.Attributes["MainType"] != null) MainName = Node.Attributes["MainType"].Value.Replace("'", "''");
                int MainPk = 1;
                if (MainName != string.Empty)
                {
                    // Find the main type, adding it when missing.
                    object Obj = ExecuteScalarQuery(string.Format("SELECT Life_Risk_Main_PK FROM {0}.Life_Risk_Main_Types WHERE Name='{1}'", Schema, MainName));
                    if (Obj != null)
                    {
                        MainPk = (int)Obj;
                    }
                    else
                    {
                        // A missing main type gets the current maximum key plus one; the insert's
                        // result is ignored, and the main type is created even when the sub type
                        // turns out to exist already.
                        Obj = ExecuteScalarQuery(string.Format("SELECT MAX(Life_Risk_Main_PK) FROM {0}.Life_Risk_Main_Types", Schema));
                        if (Obj != null) MainPk = ((int)Obj) + 1;
                        ExecuteNonQuery(string.Format("INSERT INTO {0}.Life_Risk_Main_Types (Life_Risk_Main_PK, Name) VALUES ({1}, '{2}')", Schema, MainPk, MainName), false, out int MainRowsAffected);
                    }
                }
                // Check exists
                if (Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM {0}.Life_Risk_Sub_Types WHERE Name='{1}'", Schema, SubName))) == 0)
                {
                    string sql = null;
                    if (MainName == string.Empty)
                    {
                        sql = string.Format("INSERT INTO {0}.Life_Risk_Sub_Types (Name) VALUES ('{1}')", Schema, SubName);
                    }
                    else
                    {
                        sql = string.Format("INSERT INTO {0}.Life_Risk_Sub_Types (Name, Life_Risk_Main) VALUES ('{1}', {2})", Schema, SubName, MainPk);
                    }
                    if (ExecuteNonQuery(sql, false, out int RowsAffected))
                    {
                        Updated++;
                    }
                }
            }
            return Updated;
        }

        /// <summary>
        /// Reads every lifeRiskMainType node and inserts each name not yet present in
        /// Life_Risk_Main_Types. Unlike the insert in ImportIncidentTypes, no key value is
        /// supplied.
        /// </summary>
        private int ImportNamedAssociations(XmlDocument xmlDocument)
        {
            int Updated = 0;
            foreach (XmlNode Node in xmlDocument.SelectNodes("tables/table/lifeRiskMainTypes/lifeRiskMainType"))
            {
                string Name = Node.Attributes["Name"].Value.Replace("'", "''");
                // Check exists, add when not
                if (Convert.ToInt32(ExecuteScalarQuery(string.Format("SELECT COUNT(*) FROM {0}.Life_Risk_Main_Types WHERE Name='{1}'", Schema, Name))) == 0
                    && ExecuteNonQuery(string.Format("INSERT INTO {0}.Life_Risk_Main_Types (Name) VALUES ('{1}')", Schema, Name), false, out int RowsAffected))
                {
                    Updated++;
                }
            }
            return Updated;
        }

        /// <summary>
        /// Copies a fixed list of tables from the database behind ConnectionString into this
        /// schema, one InsertTableRows call per table. The last argument decides whether existing
        /// rows are deleted first (true) or the rows are appended (false). If the source cannot be
        /// reached, only its exception message is reported and nothing is copied.
        /// </summary>
        private void ImportFromDatabase(string ConnectionString)
        {
            DbAccess db = new DbAccess(ConnectionString);
            if (db.CanConnectToDatabase())
            {
                InsertTableRows(db.GetData(Select.Bases), "Database_Structure", false);
                // Database_Structure and Incidents are refreshed spatially, each one straight
                // after its rows are inserted.
                RefreshSpatialTable("Database_Structure", Data_Source);
                InsertTableRows(db.GetData(Select.VehicleClasses_full), "Vehicle_Classes", false);
                InsertTableRows(db.GetData(Select.VehicleClassResourcedBy), "Vehicle_Class_ResourcedBy", false);
                InsertTableRows(db.GetData(Select.Appliances), "Appliances", false);
                InsertTableRows(db.GetData(Select.ApplianceBaseAssociation), "Appliance_Base_Association", false);
                InsertTableRows(db.GetData(Select.BaseVehicleCapacity), "Base_Vehicle_Capacity", false);
                InsertTableRows(db.GetData(Select.DeploymentRules), "DeploymentRules", true);
                InsertTableRows(db.GetData(Select.DeploymentRuleElements), "DeploymentRuleElements", true);
                InsertTableRows(db.GetData(Select.IncidentCategories), "Incident_Categories", false);
                InsertTableRows(db.GetData(Select.IncidentTypeOriginal_Star), "IncidentTypeOriginal", false);
                InsertTableRows(db.GetData(Select.IncidentTypeActual), "IncidentTypeActual", false);
                InsertTableRows(db.GetData(Select.Incidents), "Incidents", false);
                RefreshSpatialTable("Incidents", Data_Source);
                InsertTableRows(db.GetData(Select.OriginalIncidentNumbers), "OriginalIncidentNumbers", false);
                InsertTableRows(db.GetData(Select.IncidentApplianceAssociation), "IncidentApplianceAssociation", false);
                InsertTableRows(db.GetData(Select.IncidentResponseTimes), "IncidentResponseTimes", false);
                InsertTableRows(db.GetData(Select.LifeRiskMainTypes), "LifeRiskMainTypes", false);
                InsertTableRows(db.GetData(Select.LifeRiskSubTypes), "LifeRiskSubTypes", false);
                InsertTableRows(db.GetData(Select.LifeRisks), "LifeRisks", false);
                InsertTableRows(db.GetData(Select.LifeRiskCategory), "Life_RiskCategory", false);
                InsertTableRows(db.GetData(Select.LifeRiskResponseTimes), "Life_RiskResponseTimes", false);
                InsertTableRows(db.GetData(Select.LifeRiskSpatialDefinition), "LifeRiskSpatialDefinition", false);
                InsertTableRows(db.GetData(Select.NamedPeriods), "NamedPeriods", true);
                InsertTableRows(db.GetData(Select.NamedPeriodElements), "NamedPeriodElements", true);
                InsertTableRows(db.GetData(Select.PrioritisationRules), "PrioritisationRules", true);
                InsertTableRows(db.GetData(Select.PrioritisationRuleElements), "PrioritisationRuleElements", true);
                InsertTableRows(db.GetData(Select.ShiftRecords), "ShiftRecords", true);
                InsertTableRows(db.GetData(Select.ShiftElements), "ShiftElements", true);
                InsertTableRows(db.GetData(Select.StaffingSystems), "Staffing_Systems", false);
                InsertTableRows(db.GetData(Select.VehicleIncidentAssociationTable), "Vehicle_Incident_Association_Table", false);
                InsertTableRows(db.GetData(Select.WmParameters), "WmParameters", false);
                // The ART, RST and SST table sets are copied last, once all the fixed tables are
                // done.
                ImportTableSets(db);
                return;
            }
            OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, db.ExceptionMessage));
        }

        /// <summary>
        /// For each of the ART, RST and SST set types, copies the register of sets into the
        /// prefixed table, then creates every listed set table locally and fills it. A table whose
        /// CreateTable call returns false is skipped. ART set tables are overwritten and spatially
        /// refreshed, while RST and SST set tables are appended to.
        /// </summary>
        private void ImportTableSets(DbAccess db)
        {
            InsertTableRows(db.GetData(Select.ApplianceRequestSets), PrefixedTableName(TableType.ART), false);
            foreach (string TableName in db.TableList(TableType.ART, false))
            {
                if (CreateTable(null, TableType.ART, TableName, string.Empty))
                {
                    InsertTableRows(db.GetData(Select.ApplianceRequestSets, TableName), TableName, true);
                    SpatialRefresh(TableName);
                }
            }
            InsertTableRows(db.GetData(Select.ResourceSets), PrefixedTableName(TableType.RST), false);
            foreach (string TableName in db.TableList(TableType.RST, false))
            {
                // Create the candidate table
                if (CreateTable(null, TableType.RST, TableName, string.Empty))
                {
                    InsertTableRows(db.GetData(Select.ResourceSets, TableName), TableName, false);
                }
            }
            InsertTableRows(db.GetData(Select.StationSets), PrefixedTableName(TableType.SST), false);
            foreach (string TableName in db.TableList(TableType.SST, false))
            {
                // Create the candidate table
                if (CreateTable(null, TableType.SST, TableName, string.Empty))
                {
                    InsertTableRows(db.GetData(Select.StationSets, TableName), TableName, false);
                }
            }
        }

        /// <summary>
        /// Copies a DataTable into Schema.TableName by building one literal INSERT per row inside a
        /// single transaction; a null or empty table does nothing. Columns holding DBNull are left
        /// out of that row's insert, so a row with Name='A' and Code null becomes INSERT ... (Name)
        /// VALUES ('A').
        /// </summary>
        private void InsertTableRows(DataTable table, string TableName, bool OverWrite)
        {
            if (table != null && table.Rows.Count > 0)
            {
                int NumberOfFieldsBefore;
                string sql = string.Format("SELECT COUNT(*) FROM {0}.{1}", Schema, TableName);
                ExecuteNonQuery(sql, false, out NumberOfFieldsBefore);
                if (NumberOfFieldsBefore == 1) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("Destroying existing data in the {0} table", TableName))); }
                else if (NumberOfFieldsBefore > 1) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("Destroying {1} existing records in the {0} table", TableName, table.Rows.Count))); }
                //
                // Show how many records are going to be imported.
                //
                if (table.Rows.Count == 1) { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("1 record is being imported into {0}", TableName))); }
                else { OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, string.Format("{1} records are being imported into {0}", TableName, table.Rows.Count))); }

                System.Diagnostics.Stopwatch stopwatch = new System.Diagnostics.Stopwatch();
                stopwatch.Start();
                int Records = 0;
                // The shared connection is opened when needed and always closed in finally, so it
                // never stays open after this call.
                if (connection.State == System.Data.ConnectionState.Closed) connection.Open();
                // All inserts for one table are committed together or rolled back together.
                System.Data.SqlClient.SqlTransaction SqlTransaction = connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                System.Data.SqlClient.SqlCommand SqlCommand = new System.Data.SqlClient.SqlCommand();
                SqlCommand.Transaction = SqlTransaction;
                SqlCommand.Connection = connection;
                // A timeout of 0 lets each command run without a time limit.
                SqlCommand.CommandTimeout = 0;
                bool Commit = true; // can't dispose of the transaction after it's been rolled back, so record that a rollback has not occured
                // The delete runs inside the same transaction, so a later rollback restores the
                // deleted rows as well.
                if (OverWrite)
                {
                    // Destroy data
                    SqlCommand.CommandText = string.Format("DELETE FROM {0}.{1}", Schema, TableName);
                    SqlCommand.ExecuteNonQuery();
                }
                try
                {
                    // Copy to SQL Server
                    foreach (DataRow Row in table.Rows)
                    {
                        StringBuilder FieldList = new StringBuilder();
                        StringBuilder ValueList = new StringBuilder();
                        for (int i = 0; i < table.Columns.Count; i++)
                        {
                            // Columns are matched by index between the row and table.Columns.
                            if (Row[i] != System.DBNull.Value)
                            {
                                if (ValueList.Length > 0) ValueList.Append(",");
                                // Values are written by column type: strings are quoted with
                                // doubled single quotes, DateTime values use the invariant
                                // yyyy-MM-dd HH:mm:ss format, which drops fractions of a second,
                                // and other types use invariant text, so 1.5 stays 1.5 under any
                                // culture.
                                if (table.Columns[i].DataType.Name == "String")
                                {
                                    ValueList.AppendFormat("'{0}'", Row.ItemArray[i].ToString().Replace("'", "''"));
                                }
                                else if (table.Columns[i].DataType.Name == "DateTime")
                                {
                                    ValueList.AppendFormat("'{0}'", ((DateTime)Row.ItemArray[i]).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
                                }
                                else
                                {
                                    ValueList.Append(Convert.ToString(Row.ItemArray[i], CultureInfo.InvariantCulture));
                                }
                                // FieldList and ValueList grow together, so each column name lines
                                // up with its value.
                                if (FieldList.Length > 0)
                                {
                                    FieldList.Append(",");
                                }
                                FieldList.Append(table.Columns[i].ColumnName);
                            }
                        }
                        SqlCommand.CommandText = string.Format("INSERT INTO {0}.{1} ({2}) VALUES ({3})", Schema, TableName, FieldList.ToString(), ValueList.ToString());
                        // A row is counted only when exactly one row was affected.
                        if (SqlCommand.ExecuteNonQuery() == 1)
                        {
                            Records++;
                        }
                        else
                        {
                            OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                        }
                    }
                }
                catch (Exception Ex)
                {
                    // Failed to import
                    lastError = GenerateExceptionMessage(SqlCommand.CommandText, Ex);
                    // The first failing row ends the loop; the message built from the failed SQL
                    // is reported and the transaction is rolled back, undoing every row from this
                    // table.
                    OnRaiseWmDbEvent(new ProgressChangedEventArgs(-1, lastError));
                    SqlTransaction.Rollback();
                    Commit = false;
                }
                finally
                {
                    // The Commit flag stops a commit from being attempted after a rollback.
                    if (Commit)
                    {
                        SqlTransaction.Commit();
                    }
                    SqlTransaction.Dispose();
                    // For overwritten tables, FID is set from OBJECTID for every row once the
                    // transaction has ended, whether it committed or rolled back.
                    if (OverWrite)
                    {
                        SqlCommand.CommandText = string.Format("UPDATE {0}.{1} SET FID={0}.{1}.OBJECTID", Schema, TableName);
                        SqlCommand.ExecuteNonQuery();
                    }
                    SqlCommand.Dispose();
                    connection.Close();
                    stopwatch.Stop();
                }
            }
        }
        #endregion
        #region Misc._Methods_____________________________________________________________________________________________________________________________________
        /// <summary>
        /// True when IncidentTypeActual holds at least one row.
        /// </summary>
        public override bool HasIncidentTypeActualCodes
        {
            get
            {
                return ((int)ExecuteQuery(string.Format("SELECT COUNT(*) FROM {0}.IncidentTypeActual", Schema)).Rows[0][0] > 0);
            }
        }
        /// <summary>
        /// True when at least one incident has a non-null OwningStation.
        /// </summary>
        public override bool IncidentsHaveOwningStations
        {
            get
            {
                return ((int)ExecuteQuery(string.Format("SELECT COUNT(*) FROM {0}.Incidents WHERE OwningStation IS NOT NULL", Schema)).Rows[0][0] > 0);
            }
        }
        /// <summary>
        /// Looks up the Shift_PK of the shift named by DualStaffingText; returns -1 when there is
        /// none, and the first row's key when there are several.
        /// </summary>
        public override int DualStaffedShiftNo
        {
            get
            {
                DataTable dataTable = ExecuteQuery(string.Format("SELECT Shift_PK FROM {0}.Shifts WHERE Name='{1}'", Schema, DualStaffingText));
                if (dataTable.Rows.Count == 0) return -1;
                return (int)dataTable.Rows[0][0];
            }
        }
        /// <summary>
        /// Reports the row counts of the excluded and active incident area tables through the two
        /// out values.
        /// </summary>
        public override void CountSpatialMask(out int Included, out int Excluded)
        {
            Included = 0;
            Excluded = 0;
            DataTable dataTable = ExecuteQuery(string.Format("SELECT COUNT(*) FROM {0}.Excluded_Incidents_Area", Schema));
            Excluded = (int)dataTable.Rows[0][0];
            dataTable = ExecuteQuery(string.Format("SELECT COUNT(*) FROM {0}.Active_Incidents_Area", Schema));
            Included = (int)dataTable.Rows[0][0];
        }
        /// <summary>
        /// Opens a separate connection and a reusable command with no timeout; it must be paired
        /// with CloseCommandConnection, which throws a NullReferenceException if called before this
        /// method.
        /// </summary>
        public override void OpenCommandConnection()
        {
            lastError = null;
            commandConnection = new SqlConnection(ConnectionString());
            commandConnection.Open();
            command = new SqlCommand();
            command.Connection = commandConnection;
            command.CommandTimeout = 0;
        }
        public override void CloseCommandConnection()
        {
            command.Dispose();
            command = null;
            commandConnection.Close();
            commandConnection.Dispose();
            commandConnection = null;
        }
        /// <summary>
        /// Only closes the shared connection, leaving it ready to reopen; ReleaseDatabase below
        /// also disposes it and sets it to null, and ignores any exception while doing so.
        /// </summary>
        public override void CloseConnection()
        {
            if (connection != null && connection.State == ConnectionState.Open)
            {
                connection.Close();
            }
        }
        public override void ReleaseDatabase()
        {
            try
            {
                if (connection != null)
                {
                    if (connection.State == ConnectionState.Open)
                    {
                        connection.Close();
                    }
                    connection.Dispose();
                    connection = null;
                }
            }
            catch
            {
            }
        }
        #endregion
        #region Update_data_methods._______________________________________________________________________________________________________________________________
        /// <summary>
        /// Each UpdateData overload builds its SQL with the Build method for its number of
        /// parameters, runs it with ExecuteNonQuery and returns the affected-row count that call
        /// reports.
        /// </summary>
        public override int UpdateData(Update Update)
        {
            int Records;
            ExecuteNonQuery(BuildSimpleUpdate(Update), true, out Records);
            return Records;
        }
        public override int UpdateData(Update Update, object Parameter1)
        {
            int Records;
            ExecuteNonQuery(BuildUpdateWithValue(Update, Parameter1), true, out Records);
            return Records;
        }
        public override int UpdateData(Update Update, object Parameter1, object Parameter2)
        {
            int Records;
            ExecuteNonQuery(BuildUpdateWithTwoValues(Update, Parameter1, Parameter2), true, out Records);
            return Records;
        }
        public override int UpdateData(Update Update, object Parameter1, object Parameter2, object Parameter3)
        {
            int Records;
            ExecuteNonQuery(BuildUpdateWithThreeValues(Update, Parameter1, Parameter2, Parameter3), true, out Records);
            return Records;
        }
        #endregion

        /// <summary>
        /// Lists names from Database_Structure in sorted order: TableName "Databases" reads
        /// Database_Name, "Tables" reads Table_Name, and any other value reads Source_Name. The
        /// prefix cases keep names that start with the type's prefix, ignoring case.
        /// </summary>
        private List<string> ListTableNames(string TableName, TableType TableType)
        {
            List<string> StringList = new List<string>();
            string SourceField = "Source_Name";
            if (TableName == "Databases") { SourceField = "Database_Name"; } else if (TableName == "Tables") { SourceField = "Table_Name"; }
            string sql = string.Format("SELECT {1} FROM {0}.Database_Structure ORDER BY {1}", Schema, SourceField);
            foreach (DataRow Row in ExecuteQuery(sql).Rows)
            {
                string ItemName = Row[0].ToString();
                switch (TableType)
                {
                    case TableType.All:
                        StringList.Add(ItemName);
                        break;

                    case TableType.ART:
                        if (ItemName.StartsWith(PrefixedTableName(TableType.ART), StringComparison.OrdinalIgnoreCase)) { StringList.Add(ItemName); }
                        break;

                    case TableType.ARTMatches:
                        if (ItemName.StartsWith(PrefixedTableName(TableType.ARTMatches), StringComparison.OrdinalIgnoreCase)) { StringList.Add(ItemName); }
                        break;

                    case TableType.MA:
                        if (ItemName.StartsWith(PrefixedTableName(TableType.MA), StringComparison.OrdinalIgnoreCase)) { StringList.Add(ItemName); }
                        break;

                    case TableType.MO:
                        if (ItemName.StartsWith(PrefixedTableName(TableType.MO), StringComparison.OrdinalIgnoreCase)) { StringList.Add(ItemName); }
                        break;

                    case TableType.MR:
                        if (ItemName.StartsWith(PrefixedTableName(TableType.MR), StringComparison.OrdinalIgnoreCase)) { StringList.Add(ItemName); }
                        break;

                    case TableType.RST:
                        if (ItemName.StartsWith(PrefixedTableName(TableType.RST), StringComparison.OrdinalIgnoreCase)) { StringList.Add(ItemName); }
                        break;

                    case TableType.SST:
                        if (ItemName.StartsWith(PrefixedTableName(TableType.SST), StringComparison.OrdinalIgnoreCase)) { StringList.Add(ItemName); }
                        break;

                    case TableType.Temporary:
                        // For Temporary, TableName is tested as a substring of the ART and RST
                        // prefixes, and the prefixed source names are used as whole-name regex
                        // patterns; a name matching both checks is added only once.
                        bool ARTCheck = PrefixedTableName(TableType.ART).IndexOf(TableName, StringComparison.OrdinalIgnoreCase) >= 0;
                        bool RSTCheck = PrefixedTableName(TableType.RST).IndexOf(TableName, StringComparison.OrdinalIgnoreCase) >= 0;
                        if (ARTCheck && Regex.IsMatch(ItemName, "^" + PrefixedTableName(TableType.ARTSourceName) + "$", RegexOptions.IgnoreCase)) { StringList.Add(ItemName); }
                        if (RSTCheck && Regex.IsMatch(ItemName, "^" + PrefixedTableName(TableType.CallSignsSourceName) + "$", RegexOptions.IgnoreCase) && !StringList.Contains(ItemName, StringComparer.OrdinalIgnoreCase)) { StringList.Add(ItemName); }
                        break;

                    default:
                        // Any TableType without a case here throws.
                        throw new Exception(string.Format("WM DB21: {0} not programmed for", TableType.ToString()));
                }
            }
            return StringList;
        }
        /// <summary>
        /// Returns 0 for an acceptable name, -1 for a bad format and -2 for a reserved name. The
        /// pattern allows 1 to 128 characters, with the first a letter, digit, underscore or plus
        /// and the rest also allowing @, $ and #, so Stations_A gives 0 and a name with a space
        /// gives -1.
        /// </summary>
        public override int TableNameOk(string TableName)
        {
            int FormatOk = 0;
            // Valid SQL Server name whilst taking into account the Wiki on "Restrictions_on_characters_that_can_be_used_for_names_in_schema_and_namespace".
            if (!Regex.IsMatch(TableName, @"^[+a-zA-Z0-9_][+a-zA-Z0-9@$#_]{0,127}$")) FormatOk = -1;
            if (FormatOk == 0 && reservedTableNames.Contains(TableName, StringComparer.OrdinalIgnoreCase)) FormatOk = -2;
            return FormatOk;
        }
        /// <summary>
        /// Checks INFORMATION_SCHEMA for a table of this name in Schema; a null name is searched
        /// for as an empty string.
        /// </summary>
        public override bool TableExists(string TableName)
        {
            string sql = string.Format("SELECT COUNT(*) FROM INFORMATION_SCHEMA.tables WHERE table_schema = '{0}' AND table_name = '{1}'", Schema, (TableName ?? string.Empty).Replace("'", "''"));
            return (int)ExecuteQuery(sql).Rows[0][0] > 0;
        }
        /// <summary>
        /// Creates an overlay without an abbreviation; the result is the overlay number, or -1.
        /// </summary>
        public override int AddOverlay(Desktop Sis, string TableName, string OverlayName, string PointSymbol, double PointScale, bool Cached = false)
        {
            return CreateOverlay(Sis, TableName, string.Empty, OverlayName, PointSymbol, PointScale, Cached);
        }

        /// <summary>
        /// Builds a data-source overlay for a table listed in Database_Structure, matched by
        /// Source_Name ignoring case. The overlay number comes from the system object's
        /// PREF_STYLE_TABLE value. Returns that number, or -1 when the table is not listed or any
        /// Sis call throws.
        /// </summary>
        private int CreateOverlay(Desktop Sis, string TableName, string Abbreviation, string OverlayName, string PointSymbol, double PointScale, bool Cached)
        {
            const int SystemObjectType = 4;
            const int OverlayObjectType = 5;
            int NewOverlayNo = -1;
            if (ListTableNames("Sources", TableType.All).FindIndex(x => x.Equals(TableName, StringComparison.OrdinalIgnoreCase)) != -1)
            {
                string IconSet = Data_Source;
                // First build an overlay parameter.
                StringBuilder sbParameters = new StringBuilder();
                // The parameter string is a brace-enclosed, comma-separated list: connection
                // string, the SELECT query, the icon set, the vector mode, fixed switches and an
                // optional abbreviation.
                sbParameters.Append("{");
                sbParameters.Append(SisConnectionString());
                sbParameters.Append(",");
                sbParameters.Append("Q:SELECT * FROM ");
                sbParameters.AppendFormat("{0}.{1}", Schema, TableName);
                sbParameters.Append("\"");
                sbParameters.Append(",");
                sbParameters.Append("I:");
                sbParameters.Append(IconSet);
                sbParameters.Append("\"");
                sbParameters.Append(",");
                sbParameters.Append("Data_Source:");
                if (Cached)
                {
                    // Cached switches the data source from Vectors to CachedVectors.
                    sbParameters.Append("CachedVectors");
                }
                else
                {
                    sbParameters.Append("Vectors");
                }
                sbParameters.Append(",");
                sbParameters.Append("CONNECT_TO_DATABASE:true,DEBUG_SQL_PARSER:false,DISABLE_SPATIAL_EXTENSIONS:false,DEBUG_GEOMETRIES:false");
                if (!string.IsNullOrWhiteSpace(Abbreviation))
                {
                    sbParameters.AppendFormat(",ABBREVIATION:{0}", Abbreviation);
                }
                sbParameters.Append("}");
                int OverlayNo = Sis.GetInt(SystemObjectType, 0, "PREF_STYLE_TABLE");
                // Build the overlay.
                try
                {
                    Sis.CreateDataSourceOverlay(OverlayNo, "Electric Shadow Data Source plug-in", sbParameters.ToString());
                    Sis.SetStr(OverlayObjectType, OverlayNo, "OVERLAY_NAME", OverlayName);
                    Sis.SetInt(OverlayObjectType, OverlayNo, "OVERLAY_GROUP_NO", 39);
                    // A point symbol is set only when one is given, and its scale only when it
                    // differs from zero by more than 0.001, so 0 or 0.0005 keeps the default
                    // scale.
                    if (!string.IsNullOrWhiteSpace(PointSymbol))
                    {
                        Sis.SetStr(OverlayObjectType, OverlayNo, "OVERLAY_POINT_SYMBOL", PointSymbol);
                        if (Math.Abs(PointScale) > 0.001)
                        {
                            Sis.SetFlt(OverlayObjectType, OverlayNo, "OVERLAY_POINT_SCALE", PointScale);
                        }
                    }
                    NewOverlayNo = OverlayNo;
                }
                catch (Exception)
                {
                }
            }
            return NewOverlayNo;
        }

        /// <summary>
        /// Builds one COUNT query for the requested Count and returns its first cell. Parameter1 is
        /// a table name for NamedTable and RST_VehicleClasses_FilteredView and a map id for
        /// SST_CoveredStations; any other Count value throws.
        /// </summary>
        public override int Count(Count Count, string Parameter1 = "", string Parameter2 = "")
        {
            StringBuilder sb = new StringBuilder();
            switch (Count)
            {
                case Count.Bases_ForModelling:
                    sb.AppendFormat("SELECT COUNT(*) FROM {0}.Bases_For_Modelling", Schema);
                    break;

                case Count.Incidents:
                    sb.AppendFormat("SELECT COUNT(*) FROM {0}.Incidents", Schema);
                    break;

                case Count.Incidents_LifeRiskCategory_NotNull:
                    // 'X' in Life_RiskCategory marks an incident without a category.
                    sb.AppendFormat("SELECT COUNT(*) FROM {0}.Incidents WHERE Life_RiskCategory<>'X'", Schema);
                    break;

                case Count.Incidents_LifeRiskCategory_Null:
                    sb.AppendFormat("SELECT COUNT(*) FROM {0}.Incidents WHERE Life_RiskCategory='X'", Schema);
                    break;

                case Count.NamedTable:
                    sb.AppendFormat("SELECT COUNT(*) FROM {0}.{1}", Schema, QuoteIdentifier(Parameter1));
                    break;

                case Count.RST_VehicleClasses_FilteredView:
                    // Counts rows of the Parameter1 table whose PK occurs in the join of that
                    // table with the RST table prefixed by Parameter2, matched on call sign
                    // prefix.
                    sb.AppendFormat("SELECT COUNT(*) FROM {0}.{1} WHERE PK IN (SELECT PK FROM ({0}.{2} MR INNER JOIN {0}.{1} RST ON MR.Call_Sign_Prefix=RST.CallSignPrefix))", Schema, QuoteIdentifier(Parameter1), PrefixedTableName(TableType.RST, Parameter2));
                    break;

                case Count.SST_CoveredStations:
                    // An empty Parameter1 counts distinct AreaId values of MO rows whose MapId
                    // appears in MA; otherwise it counts distinct areas for that one map. A null
                    // Parameter1 takes the second branch and is searched for as an empty string.
                    if (Parameter1 == string.Empty)
                    {
                        sb.AppendFormat("SELECT COUNT(*) FROM (SELECT MO.AreaId FROM {0}.{1} MA, {0}.{2} MO WHERE MA.MapId = MO.MapId GROUP BY MO.AreaId) AS CoveredAreas", Schema, PrefixedTableName(TableType.MA), PrefixedTableName(TableType.MO));
                    }
                    else
                    {
                        sb.AppendFormat("SELECT COUNT(DISTINCT AreaId) FROM {0}.{1} WHERE MapId = '{2}'", Schema, PrefixedTableName(TableType.MO), (Parameter1 ?? string.Empty).Replace("'", "''"));
                    }
                    break;

                default:
                    throw new Exception(string.Format("WM DB22: {0} not programmed for", Count.ToString()));
            }
            return (int)ExecuteQuery(sb.ToString()).Rows[0][0];
        }

        /// <summary>
        /// Wraps a name in square brackets and doubles any closing bracket, so a]b becomes [a]]b]
        /// and null becomes [].
        /// </summary>
        private static string QuoteIdentifier(string Name)
        {
            return "[" + (Name ?? string.Empty).Replace("]", "]]") + "]";
        }
        /// <summary>
        /// Hands the request on to BuildFilteredView with a final argument of true.
        /// </summary>
        public override string CreateFilteredView(Desktop Sis, string Tablename, bool ViewOfCallSigns, string NameOfView)
        {
            return BuildFilteredView(Sis, Tablename, ViewOfCallSigns, NameOfView, true);
        }
    }
}
