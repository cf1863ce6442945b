using System;
using System.IO;
using System.Reflection;
using System.Xml;

namespace GisLinkAddIn
{
    /// <summary>
    /// An XML settings file beside the add-in's assembly. When there is none, every look-up
    /// returns null.
    /// </summary>
    public class ConfigFile
    {
        private XmlDocument _doc;

        public ConfigFile(string shortFileName)
        {
            string configFile = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), shortFileName);
            if (File.Exists(configFile))
            {
                _doc = new XmlDocument();
                try
                {
                    _doc.Load(configFile);
                }
                catch (Exception e)
                {
                    throw new Exception(string.Format("Failed to load {0} : {1}", shortFileName, e.Message));
                }
            }
        }

        /// <summary>The text of the node, or null when it is missing or blank.</summary>
        public string getNodeValue(string xpath)
        {
            XmlNode node = _doc?.SelectSingleNode(xpath);
            return node != null && !string.IsNullOrWhiteSpace(node.InnerText) ? node.InnerText : null;
        }

        public XmlNodeList getNodeList(string xpath)
        {
            return _doc?.SelectNodes(xpath);
        }
    }
}
