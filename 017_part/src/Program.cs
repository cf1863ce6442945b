/*
 * Checks a project XML file named by the first command-line argument. It first validates the file
 * against Schema.xsd, which is looked up in the program's base directory. Only if that passes does
 * it load the file again as an XmlDocument and print one console line per process, event, start
 * condition, flow item, resource, operation and cross-reference row. Validation state lives in the
 * static isValid flag: ValidateXML sets it to true, and ValidationCallback clears it on any schema
 * or document event, warnings included. Each Check method returns a count, but XValidate discards
 * them all.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Schema;
using System.Xml.XPath;

internal sealed class XmlValidator {        
    /// <summary>
    /// Shared by ValidateXML and ValidationCallback, because the callback has no other way to
    /// report failure. It must be set to true before each validation run, which ValidateXML does on
    /// entry.
    /// </summary>
    static bool isValid = false;

    static void Main(string[] args) {            
                   
        // Only args[0] is ever used, so any extra arguments are silently ignored.
        if (args.Length < 1) {
            Console.WriteLine("You must specify a Project XML File as the only parameter.");
        }
        else {
            string path = null;
            path = args[0];
                    
            // File.Exists returns false for directories and for paths the process cannot access,
            // so those cases also get the "no file" message.
            if (File.Exists(args[0])) {
                if (ValidateXML(path)) {
                    Console.WriteLine("Project XML is VALID");
                    // This runs only after validation passed. The Check methods read required
                    // attributes through .Value with no null check, so they depend on the document
                    // actually having those attributes.
                    XValidate(path);                        
                }
                else {
                    Console.WriteLine("Project XML is INVALID");
                }
            } else {
                Console.WriteLine(string.Format("There is no file at this path: {0}", path));
            }
        }
       
        Console.WriteLine("");
        Console.WriteLine("Press any key to continue...");
        // Console.ReadLine returns only once a line is entered, which keeps the console window
        // open until then.
        Console.ReadLine();
    }

    private static bool ValidateXML(string xmlPath) {
        isValid = true; //true unless a validation error happens

        //Load and Compile the Schema
        XmlSchema schema;
        // The schema is resolved next to the executable rather than the current directory;
        // BaseDirectory normally ends with a separator, so plain concatenation works.
        string schemaPath = AppDomain.CurrentDomain.BaseDirectory + @"Schema.xsd";

        // When the schema file is missing, isValid is cleared and the method returns false, so the
        // document is not reported VALID without validation.
        if (File.Exists(schemaPath)) {
            using (XmlReader reader = XmlReader.Create(schemaPath)) {
                // Problems in the schema itself are reported through the same callback and clear
                // isValid, yet the schema read here is still added to the set below.
                schema = XmlSchema.Read(reader, ValidationCallback);
            }

            XmlSchemaSet schemaSet = new XmlSchemaSet();
            schemaSet.Add(schema);

            //Configure validation
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.ValidationType = ValidationType.Schema;
            settings.Schemas = schemaSet;
            // ProcessIdentityConstraints enables xs:key, xs:keyref and xs:unique checks, so
            // duplicate or dangling keys declared in the schema are reported.
            // ReportValidationWarnings sends warnings to the callback, where they count as
            // failures too.
            settings.ValidationFlags = XmlSchemaValidationFlags.ReportValidationWarnings | XmlSchemaValidationFlags.ProcessIdentityConstraints;
            settings.ValidationEventHandler += new ValidationEventHandler(ValidationCallback);

            //Validate the file
            using (XmlReader reader = XmlReader.Create(xmlPath, settings)) {
                // Reading every node to the end is what drives validation; validation problems
                // arrive through the handler. Malformed XML instead throws XmlException, which is
                // caught here and also marks the file invalid.
                try {
                    while (reader.Read()) ;
                }
                catch (Exception e) {
                    Console.WriteLine("Exception reading file: " + e.Message);
                    isValid = false;
                }
            }
        }
        else {
            Console.WriteLine(string.Format("Could not find the XSD for validation at this path: {0}", schemaPath));
            isValid = false;
        }
        
        // For example, a document that raises one warning and no errors returns false, and Main
        // prints INVALID.
        return isValid;
    }

    private static void ValidationCallback(object sender, ValidationEventArgs args) {
        // Severity is either Error or Warning, and both clear the flag.
        Console.WriteLine(String.Format("Validation error: {0} - {1}", args.Severity, args.Message));
        isValid = false;
    }    

    private static void XValidate(string xmlFilePath) {
        
        XmlDocument doc = new XmlDocument();
        doc.Load(xmlFilePath);
        
        // The Check methods are independent and each scans the whole document with its own XPath,
        // so this order only sets the order of the output sections.
        CheckProcesses(doc);
        CheckEvents(doc);
        CheckStartConditions(doc);
        CheckFlowItems(doc);
        CheckResources(doc);
        CheckOperations(doc);
        CheckProcesses2Resources(doc);
        CheckFlowItems2Resources(doc);

    }

    private static int CheckProcesses(XmlDocument xmlDoc) {
        int count = 0;                        
        // The leading // matches processes elements at any depth. The names are unprefixed, so
        // they only match elements in no namespace.
        foreach (XmlNode node in xmlDoc.SelectNodes(@"//processes/process")) {                
            string rowID = node.Attributes["id"].Value;
            string processName = node.Attributes["name"].Value;
            string description = string.Empty;
            if (node.SelectSingleNode("description") != null) {
                // InnerXml keeps child markup and entity escapes, so text containing "&" prints as
                // "&amp;".
                description = node.SelectSingleNode("description").InnerXml;
            }

            Console.WriteLine(String.Format("PROCESS Row ID:{0} NAME:{1} DESCRIPTION:{2}", rowID, processName, description));
            count++;                
        }            
        return count;          
    }

    private static int CheckEvents(XmlDocument xmlDoc) {
        int count = 0;
        // Each optional child is looked up twice with SelectSingleNode. Only the first matching
        // child is used, and an absent child prints as an empty value.
        foreach (XmlNode node in xmlDoc.SelectNodes(@"//events/event")) {

            //ID and Event
            string rowID = node.Attributes["id"].Value;
            string eventName = node.Attributes["name"].Value;
            string description = string.Empty;
            string grouping = string.Empty;
            string category = string.Empty;
            string evType = string.Empty;
            string enabled = string.Empty;
            string priority = string.Empty;
            
            //Optional Properties
            if (node.SelectSingleNode("description") != null) {
                description = node.SelectSingleNode("description").InnerXml;
            }
            if (node.SelectSingleNode("grouping") != null) {
                grouping = node.SelectSingleNode("grouping").InnerXml;
            }
            if (node.SelectSingleNode("category") != null) {
                category = node.SelectSingleNode("category").InnerXml;
            }
            if (node.SelectSingleNode("eventtype") != null) {
                evType = node.SelectSingleNode("eventtype").InnerXml;
            }
            if (node.SelectSingleNode("enabled") != null) {
                enabled = node.SelectSingleNode("enabled").InnerXml;
            }
            if (node.SelectSingleNode("priority") != null) {
                priority = node.SelectSingleNode("priority").InnerXml;
            }

            Console.WriteLine(String.Format("EVENT Row ID:{0} NAME:{1} DESCRIPTION:{2} GROUPING:{3} CATEGORY:{4} TYPE:{5} ENABLED:{6} PRIORITY:{7}"
                ,rowID, eventName, description, grouping, category, evType, enabled, priority));
            count++;                
        }
        return count;
    }

    private static int CheckStartConditions(XmlDocument xmlDoc) {
        int count = 0;            
        // Only the id attribute is required here; unlike the other row types, the name comes from
        // a child element rather than an attribute.
        foreach (XmlNode node in xmlDoc.SelectNodes(@"//startconditions/startcondition")) {

            string rowID = node.Attributes["id"].Value;
            string startConditionName = string.Empty;
            string description = string.Empty;
            string referencingEvent = string.Empty;
            string expressionScript = string.Empty;

            //Optional Properties
            if (node.SelectSingleNode("name") != null) {
                startConditionName = node.SelectSingleNode("name").InnerXml;
            }
            if (node.SelectSingleNode("description") != null) {
                description = node.SelectSingleNode("description").InnerXml;
            }
            if (node.SelectSingleNode("event") != null) {
                referencingEvent = node.SelectSingleNode("event").InnerXml;
            }
            if (node.SelectSingleNode("expression") != null) {
                expressionScript = node.SelectSingleNode("expression").InnerXml;
            }

            Console.WriteLine(String.Format("STARTCONDITION Row ID:{0} NAME:{1} DESCRIPTION:{2} EVENT:{3} EXPRESSION:{4}", rowID, startConditionName, description, referencingEvent, expressionScript));
            count++;                
        }
        return count;
    }

    private static int CheckFlowItems(XmlDocument xmlDoc) {
        int count = 0;
        // Both id and name must be present as attributes; no child elements are read.
        foreach (XmlNode node in xmlDoc.SelectNodes(@"//flowitems/flowitem")) {

            string rowID = node.Attributes["id"].Value;
            string name = node.Attributes["name"].Value;

            Console.WriteLine(String.Format("FLOWITEM Row ID:{0} NAME:{1}", rowID, name));

            count++;                
        }
        return count;
    }

    private static int CheckResources(XmlDocument xmlDoc) {
        int count = 0;
        // Same shape as flow items: both id and name are read as required attributes.
        foreach (XmlNode node in xmlDoc.SelectNodes(@"//resources/resource")) {
                           
            string rowID = node.Attributes["id"].Value;
            string name =  node.Attributes["name"].Value;

            Console.WriteLine(String.Format("RESOURCE Row ID:{0} NAME:{1}", rowID, name));

            count++;                
        }
        return count;
    }

    private static int CheckOperations(XmlDocument xmlDoc) {
        int count = 0;            
        foreach (XmlNode node in xmlDoc.SelectNodes(@"//operations/operation")) {

            string rowID = node.Attributes["id"].Value;
            string name = node.Attributes["name"].Value;
            // process_id is printed as it stands and is not matched against the process rows
            // printed earlier.
            string processID = node.Attributes["process_id"].Value;

            Console.WriteLine(String.Format("OPERATION Row ID:{0} NAME:{1} PROCESS ID:{2}", rowID, name, processID));

            count++;                
        }
        return count;
    }

    private static int CheckProcesses2Resources(XmlDocument xmlDoc) {
        int count = 0;            
        foreach (XmlNode node in xmlDoc.SelectNodes(@"//process2resources/process2resource")) {

            // rowID holds the process_id attribute. resource_id is optional and prints empty when
            // it is missing.
            string rowID = node.Attributes["process_id"].Value;
            string resourceID = string.Empty;
            if (node.Attributes["resource_id"] != null) {
                resourceID = node.Attributes["resource_id"].Value;
            }

            Console.WriteLine(String.Format("PROCESS2RESOURCE Row ID:{0} RESOURCE ID:{1}", rowID, resourceID));

            count++;                
        }
        return count;
    }
    
    private static int CheckFlowItems2Resources(XmlDocument xmlDoc) {
        int count = 0;            
        foreach (XmlNode node in xmlDoc.SelectNodes(@"//flowitem2resources/flowitem2resource")) {

            // Only flowitem_id is read and printed; nothing else on the element is read.
            string flowItemId = node.Attributes["flowitem_id"].Value;

            Console.WriteLine(String.Format("X-REF FLOWITEM:{0}", flowItemId));

            count++;                
        }
        return count;
    }
}
