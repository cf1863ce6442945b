using Talbenor.SIS.GisLink.Library;
using Newtonsoft.Json;
using System;
using System.IO;

namespace Talbenor.Routing {
    public class RoutingExpression {
        // full expression name is startswith ExpressionNol and In the form of ExpressionNol\Node1\Node2\ExpName
        public RoutingExpression() {
        }
        // where the node starts in FullName, after the "Shrtname\" prefix
        private static readonly int NodeStart = ImplicitObjectConstants.ROUTING.Length;

        public string FullName { get; set; }
        public string Description { get; set; }
        public string Title { get; set; }
        public string Expression { get; set; }
        public string Nol { get; set; }
        public string Units { get; set; }
        public string NodeName {
            get {
                var i = FullName.LastIndexOf(@"\");
                if (i == -1) {
                    return FullName;
                } else {
                    if (i == NodeStart - 1) {
                        // no nodes
                        return null;
                    } else {
                        return FullName.Substring(NodeStart, i - NodeStart);
                    }                    
                }
            }
            set {
                int i=-1;
                if (FullName != null) { 
                    i = FullName.LastIndexOf(@"\");
                }
                if(i < NodeStart) {
                    FullName = @"Shrtname\" + value;
                } else {
                    FullName = @"Shrtname\" + value + FullName.Substring(NodeStart, i - NodeStart);
                }
            }
        }
        public string ExpressionName {
            get {
                var i = FullName.LastIndexOf(@"\");
                return FullName.Substring(i + 1);
            }
            set { 
                // just alter the last piece of the Fullname
                var i = FullName.LastIndexOf(@"\");
                if (i == NodeStart - 1 && FullName.Length > NodeStart) {
                    FullName = FullName + @"\" + value;
                } else {
                    FullName = FullName.Substring(0, i + 1) + value;
                }
            }
        }
        public override string ToString() {
            return ExpressionName;
        }
        
        public void Save(Desktop Sis, string LocalRoutingNolName) {
            // assumes that the expression is new - so need to check otherwise we insert a duplicate
            // LocalRoutingNolName is the directories Local version
            if (!FullName.StartsWith("Shrtname\\")) {
                throw (new Exception("Expression Names must start with ShrtName"));
            }
            // save the nol id for later
            string ncidTemp = Sis.GetStr(2, 0, "$ncid");
            // now add the nol if needed - if it is not present
            int nolId = GetNolId(Sis, LocalRoutingNolName);
            if (nolId < 0) {
                throw (new Exception("The routing Nol cannot be found, so the expression was not saved"));
            }

            // now add the data
            ExpressionData data = new ExpressionData(NodeName +@"\" + ExpressionName + @"\", Description, Expression, Units);
            var container = new DataContainer();
            container.DataObject = data;
            var json = JsonConvert.SerializeObject(container);
            Sis.SetStr(2, 0, "$ncid", LocalRoutingNolName);
            Sis.DefineNolObject("Routing_Expression", FullName, json);
            Sis.NolSave(nolId);
            // re-set the nolid as before
            Sis.SetStr(2, 0, "$ncid", ncidTemp);
            // reset properties
            Nol= LocalRoutingNolName;
        }

         
        public static void Add3rdPartyFileName(Desktop Sis, string LocalRoutingNolName, string Name3rdParty, string Filename) {
            // For the 3rd party file names e.g. network dwg or breezometer - those expections may include a filename for that 3rd party package
            // note these are expections not the final network dwg file name
            // inputs example Network Builder, ExpInput, CAD\Network.dwg

            if (Name3rdParty == "Breezometer" || Name3rdParty == "Network Builder") {
                // save the nol id for later
                string ncidTemp = Sis.GetStr(2, 0, "$ncid");
                // now add the nol if needed - if it is not present
                int nolId = GetNolId(Sis, LocalRoutingNolName);
                if (nolId < 0) {
                    throw new Exception("The routing Nol cannot be found, so the 3rd party expression was not saved");
                }

                // load it here so if we are only adding the 3rd party expression (not calling .save) it works
                ExpressionData data = new ExpressionData();
                data.Description = Name3rdParty;
                data.Value = new ExpressionValue();
                string FileNameOnly;
                if (Name3rdParty == "Network Builder") {
                    data.Value.Expression = string.Format(@"FileExists(""{0}"")", Filename.Replace(":", "::"));
                    FileNameOnly = Common.GetFileNameFirstPartFromFullPath(Filename);
                } else {
                    data.Value.Expression = string.Format(@"PathExists(""{0}"")", Filename.Replace(":", "::"));
                    FileNameOnly = Common.GetLastFolderFromPath(Filename);
                }

                // now add the data
                var container = new DataContainer();
                container.DataObject = data;
                var json = JsonConvert.SerializeObject(container);
                Sis.SetStr(2, 0, "$ncid", LocalRoutingNolName);
                Sis.DefineNolObject("Routing_Expression", string.Format("Shrtname\\{0}_{1}", Name3rdParty, FileNameOnly), json);
                Sis.NolSave(nolId);
                // re-set the nolid as before
                Sis.SetStr(2, 0, "$ncid", ncidTemp);
            } else {
                throw new Exception("Parameter Name3rdParty needs to match 'Network Builder' or 'Breezometer'");
            }            
        }

        public static void Delete3rdParty(Desktop Sis, string LocalRoutingNolName, string Name3rdParty, string ExpressionName) {
            // For the 3rd party file names e.g. network dwg or breezometer - those expections may include a network name and filename for that 3rd party package
            // note these are expections not the final network dwg file name
            // Example Network Builder, ExpInput, Test_Network
            if (Name3rdParty == "Breezometer" || Name3rdParty == "Network Builder") {
                int nolId = GetNolId(Sis, LocalRoutingNolName);
                if (nolId >= 0) {
                    string ExpressionTitle = string.Format("Shrtname\\{0}_{1}", Name3rdParty, ExpressionName);
                    Sis.DeleteNolObject(nolId, "Routing_Expression", ExpressionTitle);
                    Sis.NolSave(nolId);
                } else {
                    Sis.ShowUI("Nol cannot be found", "The Nol cannot be found, so nothing was deleted. Check the routing version you are working with and if that contains a Nol with 3rd party Expressions defined.");
                }
            } else {
                throw new Exception("Parameter Name3rdParty needs to match 'Network Builder' or 'Breezometer'");
            }
        }
        private static int GetNolId(Desktop Sis,  string RoutingNolName) {
            // inputs are either full filename or just a nol name
            if (string.IsNullOrWhiteSpace(RoutingNolName) || RoutingNolName.StartsWith("$")) {
                throw new ArgumentException("No routing Nol was defined or the routing nol name defined startswith $");
            }
            // try to find the nol in the open nols anyway first
            int RoutingNolId = -1;
            for (int i = 0; i < Sis.GetNumNol(); i++) {
                if (Sis.GetStr(8, i, "$lfile") == RoutingNolName) {
                    RoutingNolId = i;
                }
            }
            if(RoutingNolId == -1 && File.Exists(RoutingNolName)) {
                // Now it is in nol 0 so find that and add that
                Sis.NolInsert(RoutingNolName, 0, 0);
                Sis.SetSystemVariable("RoutingNol", "Local" + RoutingNolName);
                RoutingNolId = 0;
            }
            return RoutingNolId;
        }
    }
}
