/*
 * Keeps the data owner's login in the DataOwnerUser settings, with the connection string stored
 * only in protected Base64 form. Reading rebuilds a DbConnectionInformation from the stored
 * provider and the unprotected string. Writing checks the provider, protects the string using
 * Scope and saves. Each setter and ClearConnectionString calls Save, so changes persist at once.
 */
using System;
using System.Security.Cryptography;

using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.GisLink.Common.Utility.Misc;

using Talbenor.SqlServerArchiveManager.Properties;

namespace Talbenor.SqlServerArchiveManager
{
    public class DataOwnerLoginPersistence : IDbLoginPersistence
    {
        public DataProtectionScope Scope { get; set; }

        public bool PersistingConnectionString 
        { 
            get
            {
                return DataOwnerUser.Default.SaveSettings;
            }
            set
            {
                //Save the setting state
                DataOwnerUser.Default.SaveSettings = value;
                DataOwnerUser.Default.Save();
            }
        }

        public DbConnectionInformation ConnectionString
        {
            get
            {
                //When getting, instantiate a new wrapped connection string and decrypt
                StringProtection protectedTransformer = new StringProtection();

                string provider = DataOwnerUser.Default.Provider;
                string encrytpedConnectionString = DataOwnerUser.Default.ConnectionString;

                // A null or empty stored value is not unprotected and passes through as is, so
                // after ClearConnectionString the result carries a null connection string with the
                // stored provider.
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
                    // The provider is never written here, so a login whose provider differs from
                    // the stored one raises InvalidOperationException and leaves the settings
                    // untouched.
                    if (value.Provider != DataOwnerUser.Default.Provider)
                    {
                        throw new InvalidOperationException(ExceptionMessages.PersistenceUnequalProviderException);
                    } 

                
                // Instantiate a new wrapped connection string and encrypt
                StringProtection protectedTransformer = new StringProtection();

                // Only the protected connection string is stored; Scope must match the one used
                // when reading it back.
                DataOwnerUser.Default.ConnectionString = protectedTransformer.StringToBase64(value.ConnectionString, this.Scope);

                DataOwnerUser.Default.Save();
            }
        }

        public void ClearConnectionString()
        {
            DataOwnerUser.Default.ConnectionString = null;
            DataOwnerUser.Default.Save();
        }
    }
}
