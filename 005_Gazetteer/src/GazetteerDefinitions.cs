/*
 * Keeps the list of gazetteer definitions plus the name of the default one, and fills it from two
 * sources. An XML file is read node by node through ParseGazetteerNode. JSON goes through
 * Deserialize, followed by ReconstituteDatabaseObjects to rebuild the type-specific database
 * objects. SaveDefinitions writes the definition file path and this object's JSON back to the host
 * profile through Loader.SIS and then releases that desktop. Name lookups differ: GetGazetteer and
 * DefaultGazetteerIndex compare case-sensitively, while GazetteerExists and GazetteerIndex ignore
 * case.
 */
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using System.Windows;
using System.Xml;

namespace Gazetteer
{

    public class GazetteerDefinitions
    {
        private List<Gazetteer> _gazetteers;
        private string _defaultGazetteer;
        /// <summary>
        /// Private and reached only through Get/SetDefinitionFile, so JavaScriptSerializer leaves
        /// it out of the JSON; SaveDefinitions stores it as a separate profile entry.
        /// </summary>
        private string _definitionfile;

        public GazetteerDefinitions()
        {
            _gazetteers = new List<Gazetteer>();
        }

        public List<Gazetteer> Gazetteers
        {
            get { return _gazetteers; }
            set { _gazetteers = value; }
        }

        public string DefaultGazetteer
        {
            // Reading this property can change it. With exactly one gazetteer, the stored name is
            // overwritten by that gazetteer's name. For example, a list [A] with a stored "B"
            // returns "A" and keeps "A".
            get 
            {
                if ((_gazetteers != null) && (_gazetteers.Count == 1))
                {
                    _defaultGazetteer = _gazetteers[0].Name;
                }

                return _defaultGazetteer; 
            }
            set { _defaultGazetteer = value; }
        }

        /// <summary>
        /// Goes through the DefaultGazetteer property, so a single-entry list always yields 0. The
        /// comparison is case-sensitive, and -1 means no match.
        /// </summary>
        public int DefaultGazetteerIndex()
        {
            int result = -1;

            int index = 0;
            foreach (Gazetteer gazetteer in _gazetteers)
            {
                if (gazetteer.Name == DefaultGazetteer)
                {
                    result = index;
                    break;
                }
                index++;
            }
            return result;
        }

        /// <summary>
        /// Returns the first exact, case-sensitive name match, or null when none matches.
        /// </summary>
        public Gazetteer GetGazetteer(string gazetteerName)
        {
            Gazetteer result = null;

            foreach (Gazetteer gazetteer in _gazetteers)
            {
                if (gazetteer.Name == gazetteerName)
                {
                    result = gazetteer;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// On failure the exception message is returned in place of JSON, and SaveDefinitions
        /// stores whatever string comes back.
        /// </summary>
        public string Serialize()
        {
            string result = null;
            var serializer = new JavaScriptSerializer();
            try
            {
                result = serializer.Serialize(this);
            }
            catch (Exception err)
            {
                result = err.Message;
            }
            return result;
        }

        /// <summary>
        /// Deserialize builds each Database as the declared base type. Loader therefore follows
        /// this call with ReconstituteDatabaseObjects before the definitions are used.
        /// </summary>
        public static GazetteerDefinitions Deserialize(string json)
        {
            var ser = new JavaScriptSerializer();
            return ser.Deserialize<GazetteerDefinitions>(json);
        }

        /// <summary>
        /// Replaces each gazetteer's Database with a new object of the class that matches its
        /// DatabaseType string, copying only the settings listed for that type. An unknown type
        /// shows an error and leaves the existing object in place.
        /// </summary>
        public void ReconstituteDatabaseObjects()
        {
            foreach (Gazetteer gazetteer in _gazetteers)
            {
                string dbType = gazetteer.Database.DatabaseType;
                switch (dbType)
                {
                    case Database.PostGis:
                        dbPostGis postGis = new dbPostGis();
                        postGis.Source = gazetteer.Database.Source;
                        postGis.DbName = gazetteer.Database.DbName;
                        postGis.Port = gazetteer.Database.Port;
                        postGis.User = gazetteer.Database.User;
                        postGis.Password = gazetteer.Database.Password;
                        // The Owner is left unset when it equals Database.NoOwner.
                        if (gazetteer.Database.Owner != Database.NoOwner)
                        {
                            postGis.Owner = gazetteer.Database.Owner;
                        }
                        postGis.Table = gazetteer.Database.Table;
                        gazetteer.Database = postGis;
                        break;
                    case Database.SqlServer:
                        dbSQLServer sqlServer = new dbSQLServer();
                        sqlServer.Source = gazetteer.Database.Source;
                        sqlServer.DbName = gazetteer.Database.DbName;
                        sqlServer.WindowsAuthentication = gazetteer.Database.WindowsAuthentication;
                        sqlServer.User = gazetteer.Database.User;
                        sqlServer.Password = gazetteer.Database.Password;
                        sqlServer.Owner = gazetteer.Database.Owner;
                        sqlServer.Table = gazetteer.Database.Table;
                        gazetteer.Database = sqlServer;
                        break;
                    case Database.Oracle:
                        dbOracle oracle = new dbOracle();
                        oracle.Source = gazetteer.Database.Source;
                        oracle.User = gazetteer.Database.User;
                        oracle.Password = gazetteer.Database.Password;
                        oracle.Owner = gazetteer.Database.Owner;
                        oracle.Table = gazetteer.Database.Table;
                        gazetteer.Database = oracle;
                        break;
                    case Database.MsAccess:
                        dbAccess access = new dbAccess();
                        access.Source = gazetteer.Database.Source;

                        // A table name that already starts with "(" is kept as is. Otherwise a
                        // name with a space is wrapped, so Street Names becomes (Street Names),
                        // and a name without a space is copied unchanged.
                        if (gazetteer.Database.Table.StartsWith(("(")))
                        {
                            access.Table = gazetteer.Database.Table;
                        }
                        else if (gazetteer.Database.Table.Contains(" "))
                        {
                            access.Table = string.Format("({0})", gazetteer.Database.Table);
                        }
                        else
                        {
                            access.Table = gazetteer.Database.Table;
                        }
                        gazetteer.Database = access;
                        break;
                    default:
                        Utils.Show(() => MessageBox.Show(string.Format("Unknown database definition '{0}'", gazetteer.Database.DatabaseType), "DesktopGazetteer.ReconstituteDatabaseObjects", MessageBoxButton.OK, MessageBoxImage.Error));
                        break;
                }
            }
        }

        /// <summary>
        /// Adds to the existing list and does not clear it, which is why Loader passes a fresh
        /// instance. A missing file, or any exception, is swallowed, and whatever gazetteers were
        /// already added stay in the list.
        /// </summary>
        public bool LoadFromXmlFile(string fileName)
        {
            bool result = false;
            try
            {
                if (System.IO.File.Exists(fileName))
                {
                    XmlDocument doc = new XmlDocument();
                    doc.Load(fileName);

                    XmlNamespaceManager ns = new XmlNamespaceManager(doc.NameTable);
                    ns.AddNamespace("g", "http://www.talbenor.com/Gazetteer");

                    // Cleared first so that the name check below sees no stale default when the
                    // file has none.
                    DefaultGazetteer = null;
                    // The gazetteer whose default element is exactly 'Yes' is parsed first, so it
                    // ends up at index 0.
                    XmlNode defaultGaz = doc.SelectSingleNode(@"/g:gazetteerDefinitions/g:gazetteer[g:default='Yes']", ns);
                    if (defaultGaz != null)
                    {
                        string gazName = defaultGaz.SelectSingleNode("g:name", ns).InnerText;
                        Gazetteer defaultGazetteer = ParseGazetteerNode(defaultGaz, ns);
                        if (defaultGazetteer != null)
                        {
                            _gazetteers.Add(defaultGazetteer);

                            // Set only when parsing succeeded, so a default that fails to parse
                            // leaves no default name.
                            DefaultGazetteer = gazName;
                        }
                    }

                    // Selects the remaining gazetteers in document order.
                    XmlNodeList gazetteers = doc.SelectNodes(@"/g:gazetteerDefinitions/g:gazetteer[not(g:default='Yes')]", ns);
                    foreach (XmlNode gazNode in gazetteers)
                    {
                        Gazetteer gazetteer = ParseGazetteerNode(gazNode, ns);
                        if (gazetteer != null)
                        {
                            // Skips any gazetteer whose name equals the default. With no default
                            // node, the DefaultGazetteer getter adopts the name of the first
                            // gazetteer added once the list holds that one entry. Any later node
                            // with that same name is then skipped too.
                            if (gazetteer.Name != DefaultGazetteer)
                            {
                                _gazetteers.Add(gazetteer);
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            return result;
        }

        /// <summary>
        /// Returns null when any required element is absent. SelectSingleNode then yields null, the
        /// next InnerText access throws, and the catch discards the whole gazetteer. For example, a
        /// field with no easting element drops its gazetteer.
        /// </summary>
        Gazetteer ParseGazetteerNode(XmlNode gazNode, XmlNamespaceManager ns)
        {
            Gazetteer result = null;
            try
            {
                Gazetteer gazetteer = new Gazetteer(gazNode.SelectSingleNode("g:name", ns).InnerText);

                string dbType = gazNode.SelectSingleNode("g:database/@type", ns).Value;
                switch (dbType)
                {
                    case Database.SqlServer:
                        dbSQLServer sqlServer = new dbSQLServer();
                        sqlServer.Source = gazNode.SelectSingleNode("g:database/g:source", ns).InnerText;
                        sqlServer.DbName = gazNode.SelectSingleNode("g:database/g:name", ns).InnerText;
                        // Compared after lower-casing, so Yes and YES both count. User and
                        // password are read only when this is not "yes".
                        sqlServer.WindowsAuthentication = gazNode.SelectSingleNode("g:database/g:windowsauthentication", ns).InnerText.ToLower() == "yes";
                        if (!sqlServer.WindowsAuthentication)
                        {
                            sqlServer.User = gazNode.SelectSingleNode("g:database/g:user", ns).InnerText;
                            sqlServer.Password = gazNode.SelectSingleNode("g:database/g:pwd", ns).InnerText;
                        }
                        sqlServer.Owner = gazNode.SelectSingleNode("g:database/g:owner", ns).InnerText;
                        sqlServer.Table = gazNode.SelectSingleNode("g:database/g:table", ns).InnerText;
                        gazetteer.Database = sqlServer;
                        break;
                    // Unlike the other database types, no owner element is read here.
                    case Database.PostGis:
                        dbPostGis postGis = new dbPostGis();
                        postGis.Source = gazNode.SelectSingleNode("g:database/g:source", ns).InnerText;
                        postGis.DbName = gazNode.SelectSingleNode("g:database/g:name", ns).InnerText;
                        postGis.Port = gazNode.SelectSingleNode("g:database/g:port", ns).InnerText;
                        postGis.User = gazNode.SelectSingleNode("g:database/g:user", ns).InnerText;
                        postGis.Password = gazNode.SelectSingleNode("g:database/g:pwd", ns).InnerText;
                        postGis.Table = gazNode.SelectSingleNode("g:database/g:table", ns).InnerText;
                        gazetteer.Database = postGis;
                        break;
                    case Database.Oracle:
                        dbOracle oracle = new dbOracle();
                        oracle.Source = gazNode.SelectSingleNode("g:database/g:source", ns).InnerText;
                        oracle.User = gazNode.SelectSingleNode("g:database/g:user", ns).InnerText;
                        oracle.Password = gazNode.SelectSingleNode("g:database/g:pwd", ns).InnerText;
                        oracle.Owner = gazNode.SelectSingleNode("g:database/g:owner", ns).InnerText;
                        oracle.Table = gazNode.SelectSingleNode("g:database/g:table", ns).InnerText;
                        gazetteer.Database = oracle;
                        break;
                    case Database.MsAccess:
                        dbAccess access = new dbAccess();
                        access.Source = gazNode.SelectSingleNode("g:database/g:source", ns).InnerText;
                        access.Table = gazNode.SelectSingleNode("g:database/g:table", ns).InnerText;
                        access.Password = gazNode.SelectSingleNode("g:database/g:pwd", ns).InnerText;
                        gazetteer.Database = access;
                        break;
                    default:
                        // An unknown type still returns a gazetteer, with its Database left null,
                        // and its fields are parsed as usual.
                        Utils.Show(() => MessageBox.Show(string.Format("Unknown database definition '{0}'", gazNode.SelectSingleNode("g:database/@type", ns).Value), "DesktopGazetteer.ParseGazetteerNode", MessageBoxButton.OK, MessageBoxImage.Error));
                        break;
                }

                XmlNodeList fields = gazNode.SelectNodes("g:fields/g:field", ns);
                foreach (XmlNode fieldNode in fields)
                {
                    // The datatype is lower-cased before it is compared, and the string type is
                    // then folded into the text type.
                    GazetteerField gf = new GazetteerField(fieldNode.SelectSingleNode("g:name", ns).InnerText, fieldNode.SelectSingleNode("g:datatype", ns).InnerText.ToLower());
                    if (gf.DataType == GazetteerField.FieldTypeString)
                    {
                        gf.DataType = GazetteerField.FieldTypeText;
                    }

                    // These flags compare case-sensitively with "yes", unlike
                    // windowsauthentication. One field may set several of them, and if several
                    // fields are flagged easting, the last one wins.
                    if (fieldNode.SelectSingleNode("g:easting", ns).InnerText == "yes")
                    {
                        gazetteer.EastingField = gf;
                    }

                    if (fieldNode.SelectSingleNode("g:northing", ns).InnerText == "yes")
                    {
                        gazetteer.NorthingField = gf;
                    }

                    if (fieldNode.SelectSingleNode("g:postcode", ns).InnerText == "yes")
                    {
                        gazetteer.PostcodeField = gf;
                    }

                    if (fieldNode.SelectSingleNode("g:searchfield", ns).InnerText == "yes")
                    {
                        gazetteer.SearchFields.Add(gf);
                    }

                    if (fieldNode.SelectSingleNode("g:resultfield", ns).InnerText == "yes")
                    {
                        gazetteer.ResultFields.Add(gf);
                    }
                }
                result = gazetteer;
            }
            catch (Exception)
            {
            }
            return result;
        }

        public string GetDefinitionFile()
        {
            return _definitionfile;
        }

        public void SetDefinitionFile(string filename)
        {
            _definitionfile = filename;
        }

        public List<string> GazetteerNames()
        {
            List<string> result = new List<string>();
            foreach (Gazetteer gazetteer in _gazetteers)
            {
                result.Add(gazetteer.Name);
            }
            return result;
        }

        /// <summary>
        /// Does nothing when Loader.SIS cannot supply a desktop.
        /// </summary>
        public void SaveDefinitions()
        {
            Talbenor.SIS.GisLink.Library.Desktop sis = Loader.SIS;
            if (sis != null)
            {
                // A blank path is stored as an empty string, which LoadGazetteerDefinitions treats
                // as "no file", so the profile JSON is used next time.
                sis.SetProfileStr(Loader.LastDefinitionFile, string.IsNullOrWhiteSpace(_definitionfile) ? string.Empty : _definitionfile);

                sis.SetProfileStr(Loader.GazetteerDefinitionsJson, Serialize());

                // Disposing and clearing Loader.SIS makes its next access take over a new desktop.
                Loader.SIS.Dispose();
                Loader.SIS = null;
            }
        }

        /// <summary>
        /// Searches Loader.GazetteerDefinitions, not this instance's own list, and compares in
        /// upper case, so "main" matches "MAIN".
        /// </summary>
        public bool GazetteerExists(string GazetteerName)
        {
            bool result = false;
            foreach (Gazetteer gaz in Loader.GazetteerDefinitions.Gazetteers)
            {
                if (gaz.Name.ToUpper() == GazetteerName.ToUpper())
                {
                    return true;
                }
            }
            return result;
        }

        /// <summary>
        /// Case-insensitive lookup over this instance's list, returning the position or -1.
        /// </summary>
        public int GazetteerIndex(string GazetteerName)
        {
            int result = -1;
            int index = 0;
            foreach (Gazetteer gaz in _gazetteers)
            {
                if (gaz.Name.ToUpper() == GazetteerName.ToUpper())
                {
                    result = index;
                    break;
                }
                index++;
            }
            return result;
        }

    }
}
