/*
 * Base class for a GisLink add-in loaded into SIS. The constructor records the folder of the
 * executing assembly, stores the application and names, runs the licence check into Licensed, and
 * then calls the abstract Initialise. Because Initialise runs from the base constructor, a
 * subclass override runs before that subclass's own constructor body, though Licensed, AddinPath
 * and SisApp are already set.
 */
using Talbenor.SIS.GisLink.Library;
using System;
using System.IO;
using System.Reflection;
using Talbenor.GisLink.Common.Utility.Licensing;

namespace Talbenor.GisLink.Common
{
    public abstract class GisLinkLoader
    {
        private string LicenceName;
        private string LicenceVersion;

        public SisApplication SisApp;
        public string GisLinkName;
        public bool Licensed;
        protected string AddinPath;

        public abstract void Initialise(SisApplication SisApp);

        public string SisProfileNamespace
        {
            // Removes spaces from the name and appends a double colon, so "My Link" gives
            // "MyLink::".
            get { return this.GisLinkName.Replace(" ", string.Empty) + "::"; }
        }

        public GisLinkLoader(SisApplication SisApplication, string gisLinkName, string licenceName = null, string licenceVersion = null)
        {
            AddinPath= new FileInfo(Assembly.GetExecutingAssembly().Location).Directory.ToString();
            this.SisApp = SisApplication;
            this.GisLinkName = gisLinkName;
            this.LicenceName = licenceName;
            this.LicenceVersion = licenceVersion;
            // Licensed is assigned before Initialise runs, so the override can read it.
            this.Licensed=LicenceCheck();
            this.Initialise(this.SisApp);
        }

        public bool LicenceCheck()
        {
            bool ok = true;
            // If both values are null, no licence is needed and the check passes without a
            // message. If only one is null, the check fails and the message names both values. If
            // both are set, the licensing library decides, and a failure or thrown exception also
            // returns false and shows a message box.
            if (LicenceName != null && LicenceVersion != null)
            {
                try
                {
                    string reason;
                    GisLinkLicensing.LicenceCheck(LicenceName, LicenceVersion, true, out ok, out reason);

                    if (!ok)
                    {
                        GisLinkLicensing.LicenceFailureMessageBox(reason, GisLinkName);
                    }
                }
                catch (Exception ex)
                {
                    ok = false;
                    GisLinkLicensing.LicenceFailureMessageBox(ex.Message, GisLinkName);
                }
            }
            else
            {
                if (LicenceName == null && LicenceVersion == null)
                {
                    ok = true;
                }
                else
                {
                    ok = false;
                    string ex = string.Format("GisLink licence check exception. Product Code: {0}. Version: {1}.",
                        LicenceName, LicenceVersion);
                    GisLinkLicensing.LicenceFailureMessageBox(ex, GisLinkName);
                }
            }

            return ok;
        }
    }
}
