/*
 * Checks that gazetteer definitions come back intact by each route the add-in reads them: an XML
 * file, a JSON string, the SIS profile, and a definition file whose path the profile holds. Each
 * test builds definitions from the Xml template or from ThreeDefinitions, reads them back, and
 * compares names, the default index, database types and fields. The tests share the static
 * Loader.SIS slot, which Dispose clears, and the Loader collection keeps them from running at the
 * same time as other classes that use those statics. LoadAsTheButtonDoes reaches the private
 * loader method by reflection, so it sets Loader.SIS itself before the call.
 */
using System;
using System.IO;
using System.Reflection;
using Gazetteer;
using SisHost;
using Xunit;

/// <summary>
/// Definitions read from an XML or JSON file, saved to the SIS profile and loaded
/// back as the add-in loads them when its button is clicked.
/// </summary>
[Collection("Loader")]
public class DefinitionsTests : IDisposable
{
    /// <summary>
    /// A new folder name for each test instance, so tests that write gazetteers.xml do not collide;
    /// Dispose deletes it with everything in it.
    /// </summary>
    private readonly string folder = Path.Combine(Path.GetTempPath(), "gaz-" + Guid.NewGuid().ToString("N"));

    public DefinitionsTests()
    {
        Directory.CreateDirectory(folder);
    }

    public void Dispose()
    {
        // Clears the static desktop a test may have set, so the next test in the Loader collection
        // starts without one.
        Loader.SIS = null;
        Directory.Delete(folder, true);
    }

    /// <summary>
    /// The only format item, {0} in pwd, is filled by string.Format before the file is written.
    /// Streets is listed first with default No, and Addresses second with default Yes.
    /// </summary>
    private const string Xml = @"<?xml version=""1.0""?>
<gazetteerDefinitions xmlns=""http://www.talbenor.com/Gazetteer"">
  <gazetteer>
    <name>Streets</name><default>No</default>
    <database type=""SQL Server""><source>sql1</source><name>gis</name><windowsauthentication>Yes</windowsauthentication><owner>dbo</owner><table>streets</table></database>
    <fields>
      <field><name>STREET</name><datatype>String</datatype><easting>no</easting><northing>no</northing><postcode>no</postcode><searchfield>yes</searchfield><resultfield>yes</resultfield></field>
    </fields>
  </gazetteer>
  <gazetteer>
    <name>Addresses</name><default>Yes</default>
    <database type=""PostGres""><source>pg1</source><name>gis</name><port>5433</port><user>reader</user><pwd>{0}</pwd><table>addresses</table></database>
    <fields>
      <field><name>X</name><datatype>float8</datatype><easting>yes</easting><northing>no</northing><postcode>no</postcode><searchfield>no</searchfield><resultfield>no</resultfield></field>
      <field><name>Y</name><datatype>float8</datatype><easting>no</easting><northing>yes</northing><postcode>no</postcode><searchfield>no</searchfield><resultfield>no</resultfield></field>
      <field><name>POSTCODE</name><datatype>varchar</datatype><easting>no</easting><northing>no</northing><postcode>yes</postcode><searchfield>yes</searchfield><resultfield>no</resultfield></field>
      <field><name>ADDRESS</name><datatype>varchar</datatype><easting>no</easting><northing>no</northing><postcode>no</postcode><searchfield>no</searchfield><resultfield>yes</resultfield></field>
    </fields>
  </gazetteer>
</gazetteerDefinitions>";

    [Fact]
    public void XmlDefinitionsAreReadWithTheDefaultFirst()
    {
        string file = Path.Combine(folder, "gazetteers.xml");
        // The password is written encrypted to Base64 with the same key the assertions decrypt
        // with, so Password is expected to hold the encrypted text rather than the plain one.
        File.WriteAllText(file, string.Format(Xml, new encryption().EncryptToBase64String("secret", "QWERTYUIOPASDFGHJKLZXCVBNM")));
        var definitions = new GazetteerDefinitions();

        definitions.LoadFromXmlFile(file);

        // Addresses comes first although it is second in the file: the default gazetteer is moved
        // to index 0, which DefaultGazetteerIndex then reports.
        Assert.Equal(new[] { "Addresses", "Streets" }, definitions.GazetteerNames());
        Assert.Equal(0, definitions.DefaultGazetteerIndex());
        Gazetteer.Gazetteer addresses = definitions.Gazetteers[0];
        // The type attribute of the database element chooses the class: PostGres gives dbPostGis
        // and SQL Server gives dbSQLServer.
        var postGis = Assert.IsType<dbPostGis>(addresses.Database);
        Assert.Equal(new[] { "pg1", "5433", "gis", "reader", "addresses" }, new[] { postGis.Source, postGis.Port, postGis.DbName, postGis.User, postGis.Table });
        Assert.Equal("secret", new encryption().DecryptFromBase64String(postGis.Password, "QWERTYUIOPASDFGHJKLZXCVBNM"));
        // Each yes among the easting, northing and postcode flags picks one field, and the
        // searchfield and resultfield flags build the two lists, so only POSTCODE is searched and
        // only ADDRESS is shown.
        Assert.Equal(new[] { "X", "Y", "POSTCODE" }, new[] { addresses.EastingField.Name, addresses.NorthingField.Name, addresses.PostcodeField.Name });
        Assert.Equal("POSTCODE", Assert.Single(addresses.SearchFields).Name);
        Assert.Equal("ADDRESS", Assert.Single(addresses.ResultFields).Name);
        var sqlServer = Assert.IsType<dbSQLServer>(definitions.Gazetteers[1].Database);
        Assert.True(sqlServer.WindowsAuthentication);
        Assert.Equal(new[] { "sql1", "gis", "dbo", "streets" }, new[] { sqlServer.Source, sqlServer.DbName, sqlServer.Owner, sqlServer.Table });
        // A "string" field is kept as a text type that searches treat as a string.
        Assert.True(definitions.Gazetteers[1].SearchFields[0].IsString());
    }

    private static GazetteerDefinitions ThreeDefinitions()
    {
        var definitions = new GazetteerDefinitions();
        var postGis = new dbPostGis { Source = "pg1", Port = "5433", DbName = "gis", User = "reader", Owner = "public", Table = "addresses" };
        postGis.SetUnencryptedPassword("secret");
        var access = new dbAccess(@"C:\data\gaz.mdb") { Table = "My Roads" };
        // The true argument is what both round trips must return as WindowsAuthentication.
        var sqlServer = new dbSQLServer("sql1", true, null, null, "gis") { Owner = "dbo", Table = "streets" };
        foreach (var (name, db) in new (string, Database)[] { ("Addresses", postGis), ("Roads", access), ("Streets", sqlServer) })
        {
            var gaz = new Gazetteer.Gazetteer(name) { Database = db, EastingField = new GazetteerField("x", "float8"), NorthingField = new GazetteerField("y", "float8") };
            gaz.SearchFields.Add(new GazetteerField("street", "varchar"));
            gaz.ResultFields.Add(new GazetteerField("address", "varchar") { DisplayName = "Address" });
            definitions.Gazetteers.Add(gaz);
        }
        // Streets is the third of three, so the profile test expects DefaultGazetteerIndex 2,
        // while the JSON test reads the name back.
        definitions.DefaultGazetteer = "Streets";
        return definitions;
    }

    [Fact]
    public void JsonDefinitionsComeBackWithTheirDatabaseTypes()
    {
        // Serialize must not write the plain password given through SetUnencryptedPassword.
        string json = ThreeDefinitions().Serialize();
        Assert.DoesNotContain("secret", json);

        GazetteerDefinitions definitions = GazetteerDefinitions.Deserialize(json);
        // Called after Deserialize and before Database is read; the IsType checks below expect
        // each concrete database class back.
        definitions.ReconstituteDatabaseObjects();

        Assert.Equal("Streets", definitions.DefaultGazetteer);
        var postGis = Assert.IsType<dbPostGis>(definitions.Gazetteers[0].Database);
        Assert.Equal(new[] { "pg1", "5433", "gis", "reader", "public", "addresses" }, new[] { postGis.Source, postGis.Port, postGis.DbName, postGis.User, postGis.Owner, postGis.Table });
        Assert.Equal("secret", new encryption().DecryptFromBase64String(postGis.Password, "QWERTYUIOPASDFGHJKLZXCVBNM"));
        // An Access table name holding a space is wrapped in parentheses.
        Assert.Equal("(My Roads)", Assert.IsType<dbAccess>(definitions.Gazetteers[1].Database).Table);
        var sqlServer = Assert.IsType<dbSQLServer>(definitions.Gazetteers[2].Database);
        Assert.True(sqlServer.WindowsAuthentication);
        Assert.Equal("Address", definitions.Gazetteers[2].ResultFields[0].DisplayName);
        Assert.Equal("float8", definitions.Gazetteers[2].EastingField.DataType);
        // As the definitions window looks up a name in its own copy, after deleting two there.
        definitions.Gazetteers.RemoveRange(0, 2);
        // The lookup ignores case: "streets" finds Streets, which is at index 0 once the two
        // before it are removed.
        Assert.Equal(0, definitions.GazetteerIndex("streets"));
    }

    private static GazetteerDefinitions LoadAsTheButtonDoes(Host host)
    {
        // Saving leaves Loader.SIS null, so a fresh desktop is set first. Then the private static
        // LoadGazetteerDefinitions is called by reflection, and what it put in
        // Loader.GazetteerDefinitions is returned.
        Loader.SIS = host.NewDesktop();
        typeof(Loader).GetMethod("LoadGazetteerDefinitions", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
        return Loader.GazetteerDefinitions;
    }

    [Fact]
    public void SavedDefinitionsAreLoadedBackFromTheProfile()
    {
        var host = new Host();
        Loader.SIS = host.NewDesktop();

        ThreeDefinitions().SaveDefinitions();

        // Saving released the desktop and cleared Loader.SIS. With no definition file set, it
        // wrote an empty path under LastDefinitionFile.
        Assert.Null(Loader.SIS);
        Assert.Equal("", host.Document.Profile[Loader.LastDefinitionFile]);
        // With no file named in the profile, the definitions are read from what SaveDefinitions
        // stored there.
        GazetteerDefinitions loaded = LoadAsTheButtonDoes(host);
        Assert.Equal(new[] { "Addresses", "Roads", "Streets" }, loaded.GazetteerNames());
        Assert.IsType<dbPostGis>(loaded.Gazetteers[0].Database);
        Assert.Equal(2, loaded.DefaultGazetteerIndex());
    }

    [Fact]
    public void TheDefinitionFileSavedInTheProfileIsReadByItsExtension()
    {
        var host = new Host();
        string jsonFile = Path.Combine(folder, "gazetteers" + Loader.GAZ_SETTINGS_DEFINITION_EXT);
        File.WriteAllText(jsonFile, ThreeDefinitions().Serialize());
        GazetteerDefinitions fromJson = ThreeDefinitions();
        // SaveDefinitions records this path in the profile, and the loader reads the file as JSON
        // because of its extension.
        fromJson.SetDefinitionFile(jsonFile);
        Loader.SIS = host.NewDesktop();
        fromJson.SaveDefinitions();

        GazetteerDefinitions loaded = LoadAsTheButtonDoes(host);
        Assert.Equal(jsonFile, loaded.GetDefinitionFile());
        Assert.IsType<dbAccess>(loaded.Gazetteers[1].Database);

        string xmlFile = Path.Combine(folder, "gazetteers.xml");
        File.WriteAllText(xmlFile, string.Format(Xml, ""));
        // Writing the profile entry directly points the loader at an XML file, which it reads by
        // its .xml extension, giving the template's two gazetteers.
        host.Document.Profile[Loader.LastDefinitionFile] = xmlFile;
        loaded = LoadAsTheButtonDoes(host);
        Assert.Equal(new[] { "Addresses", "Streets" }, loaded.GazetteerNames());
        Assert.Equal(xmlFile, loaded.GetDefinitionFile());
    }
}
