using System;
using System.Security.Cryptography;
using System.Text;

namespace Talbenor.GisLink.Common.Utility.Misc
{
    public class StringProtection
    {
        /// <summary>
        /// Encrypts a string and Base-64 encodes the result
        /// </summary>
        /// <param name="toEncrypt">string to encrypt</param>
        /// <param name="protectionScope">the <see cref="DataProtectionScope"/> to use</param>
        /// <returns>Encrypted, Base-64 encoded string</returns>
        /// <remarks>Assumes UTF-8 encoding of the string</remarks>
        public string StringToBase64(string toEncrypt, DataProtectionScope protectionScope)
        {
            var encoding = Encoding.UTF8;
            byte[] toEncryptAsBytes = encoding.GetBytes(toEncrypt);
            // Null entropy means only the scope binds the data: CurrentUser output decrypts only
            // for this user, and LocalMachine output decrypts for any user on this machine.
            byte[] encrypted = ProtectedData.Protect(toEncryptAsBytes, null, protectionScope);
            var encryptedBase64 = Convert.ToBase64String(encrypted);
            return encryptedBase64;
        }

        /// <summary>
        /// Base-64 decodes a string and then decrypts that
        /// </summary>
        /// <param name="toDecrypt">Encrypted, Base-64 encoded string</param>
        /// <param name="protectionScope">the <see cref="DataProtectionScope"/> to use</param>
        /// <returns>Decrypted string</returns>
        /// <remarks>Assumes UTF-8 encoding of string</remarks>
        public string Base64ToString(string toDecrypt, DataProtectionScope protectionScope)
        {
            // Text that is not valid Base-64 throws a FormatException before any decryption is
            // tried.
            byte[] encryptedAsBytes = Convert.FromBase64String(toDecrypt);
            // The scope and the null entropy must match the encryption; data from another user or
            // machine throws a CryptographicException.
            byte[] decrypted = ProtectedData.Unprotect(encryptedAsBytes, null, protectionScope);
            var decoding = Encoding.UTF8;
            string decryptedString = decoding.GetString(decrypted);
            return decryptedString;
        }
    }
}
