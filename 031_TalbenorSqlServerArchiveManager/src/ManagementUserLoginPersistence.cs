/*
 * Keeps the management user's login in the ManagementUser settings, with the connection string
 * stored only in protected Base64 form. Reading rebuilds a DbConnectionInformation from the stored
 * provider and the unprotected string. Writing protects the string using Scope and saves. Each
 * setter and ClearConnectionString calls Save, so changes persist immediately.
 */
using System;
using System.Security.Cryptography;

using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.GisLink.Common.Utility.Misc;

using Talbenor.SqlServerArchiveManager.Properties;

namespace Talbenor.SqlServerArchiveManager
{
    public class ManagementUserLoginPersistence : IDbLoginPersistence
    {
        public DataProtectionScope Scope { get; set; }

        public bool PersistingConnectionString 
        { 
            get
            {
                return ManagementUser.Default.SaveSettings;
            }
            set
            {
                //Save the setting state
                ManagementUser.Default.SaveSettings = value;
                ManagementUser.Default.Save();
            }
        }

        public DbConnectionInformation ConnectionString
        {
            get
            {
                //When getting, instantiate a new wrapped connection string and decrypt
                StringProtection protectedTransformer = new StringProtection();

                string provider = ManagementUser.Default.Provider;
                string encrytpedConnectionString = ManagementUser.Default.ConnectionString;

                // A null or empty stored value skips unprotecting, so after ClearConnectionString
                // the getter returns the stored provider with a null connection string.
                if (!string.IsNullOrEmpty(encrytpedConnectionString))
                {
                    //if the connection string itself has been set, decrypt
                    encrytpedConnectionString = protectedTransformer.Base64ToString(encrytpedConnectionString, this.Scope);
                }

                // Return the wrapped setting
                return new DbConnectionInformation(encrytpedConnectionString, provider);
            }

            set
            {
                if (value.Provider != DataOwnerUser.Default.Provider)
                    {
                        throw new InvalidOperationException(ExceptionMessages.PersistenceUnequalProviderException);
                    } 
                
                // Instantiate a new wrapped connection string and encrypt
                StringProtection protectedTransformer = new StringProtection();

                // Only the connection string is written; the provider in the ManagementUser
                // settings is not changed by this setter.
                ManagementUser.Default.ConnectionString = protectedTransformer.StringToBase64(value.ConnectionString, this.Scope);

                ManagementUser.Default.Save();
            }
        }

        /// <summary>
        /// Nulling the stored string leaves SaveSettings and the provider as they were.
        /// </summary>
        public void ClearConnectionString()
        {
            ManagementUser.Default.ConnectionString = null;
            ManagementUser.Default.Save();
        }
    }
}
