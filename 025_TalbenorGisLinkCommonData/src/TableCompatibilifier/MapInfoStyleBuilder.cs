/*
 * Reads an XML file and turns its MapInfoPenStyle entries into a map from each MapInfo style name
 * to the feature codes that use it.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Resources;

namespace Talbenor.GisLink.Common.Data.TableCompatibilifier
{
    public static class MapInfoStyleBuilder
    { 
        public static Dictionary<string, List<string>> BuildStyleDict(string fileLocation)
        {
            var retDict = new Dictionary<string, List<string>>();
            var txtReader = new XmlTextReader(fileLocation);
            // With null resolvers on both the reader and the document, external resources such as
            // DTDs are not fetched while parsing.
            txtReader.XmlResolver = null;
            txtReader.Read();
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(txtReader);

            var nodes = doc.GetElementsByTagName("MapInfoPenStyle");

            foreach(XmlNode n in nodes)
            {
                string featureCode = n["FeatureCode"].InnerText;
                string mifStyleName = n["MapInfoStyle"].InnerText;

                // Entries with empty style text are skipped. A style seen again keeps gathering
                // codes in file order, so codes 1 and 2 under style A give A mapped to [1, 2], and
                // a repeated code is added again.
                if (String.IsNullOrEmpty(mifStyleName))
                    continue;

                if (retDict.ContainsKey(mifStyleName))
                {
                    retDict[mifStyleName].Add(featureCode);
                }
                else
                {
                    retDict.Add(mifStyleName, new List<string>() { featureCode });
                }


            }

            return retDict;
        }
    }
}
