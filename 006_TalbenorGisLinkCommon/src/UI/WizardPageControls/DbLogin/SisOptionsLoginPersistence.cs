using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.SIS.GisLink.Library;
using System;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    /// <summary>
    /// Provides a means for the GisLink LoginWizardPage implementation to persist login details within SIS
    /// </summary>
    public class SisOptionsLoginPersistence : DbLoginPersistence
    {
        IModeller _sis;
        string ProfileLocation;

        /// <summary>
        /// Initialises a new instance of the SisOptionsLoginPersistence class
        /// </summary>
        /// <param name="Sis">The SIS instance to persist login details to</param>
        /// <param name="profileLocation">The "location" of the profile persistence in SIS</param>
        public SisOptionsLoginPersistence(IModeller Sis, string profileLocation)
        {
            ProfileLocation = profileLocation;
            _sis = Sis;
        }

        public override bool PersistingConnectionDetails
        {
            get
            {

                // Profile keys are the profile location plus a fixed suffix, so two instances with
                // the same location share one setting; the "False" default means a fresh profile
                // reads as not persisting.
                string persisting = _sis.GetProfileStr(ProfileLocation + "SaveConnDetails$", "False");
                // Convert.ToBoolean throws FormatException if the stored text is anything other
                // than "True" or "False" in any casing.
                return Convert.ToBoolean(persisting);
            }
            set
            {
                _sis.SetProfileStr(ProfileLocation + "SaveConnDetails$", value.ToString());
            }
        }

        public override Dictionary<string, string> ConnectionDetails
        {
            get
            {
                // Only the username and server are read back; a key missing from the profile comes
                // back as an empty string, not absent.
                Dictionary<string, string> tmpDict = new Dictionary<string, string>();
                tmpDict.Add("Username", _sis.GetProfileStr(ProfileLocation + "Username$", ""));
                tmpDict.Add("Server", _sis.GetProfileStr(ProfileLocation + "Server$", ""));
                return tmpDict;
            }
            set
            {
                // The dictionary given must hold both "Username" and "Server" keys, or the indexer
                // throws KeyNotFoundException before anything is written.
                _sis.SetProfileStr(ProfileLocation + "Username$", value["Username"]);
                _sis.SetProfileStr(ProfileLocation + "Server$", value["Server"]);
            }
        }
    }
}
