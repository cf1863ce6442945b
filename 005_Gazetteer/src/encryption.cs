using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Gazetteer
{
    /// <summary>
    /// Encrypts the passwords kept in the gazetteer definitions: DES with the first eight
    /// characters of the key, written as Base64. On failure each method returns the error text.
    /// </summary>
    public class encryption
    {
        private byte[] key = { };
        private byte[] IV = { 0x12, 0x34, 0x56, 0x78, 0x90, 0xAB, 0xCD, 0xEF };

        public string DecryptFromBase64String(string stringToDecrypt, string sEncryptionKey)
        {
            if (string.IsNullOrEmpty(stringToDecrypt))
            {
                return string.Empty;
            }
            try
            {
                key = Encoding.UTF8.GetBytes(sEncryptionKey.Substring(0, 8));
                DESCryptoServiceProvider des = new DESCryptoServiceProvider();
                byte[] inputByteArray = Convert.FromBase64String(stringToDecrypt);
                MemoryStream ms = new MemoryStream();
                CryptoStream cs = new CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write);
                cs.Write(inputByteArray, 0, inputByteArray.Length);
                cs.FlushFinalBlock();
                return Encoding.UTF8.GetString(ms.ToArray());
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }

        public string EncryptToBase64String(string stringToEncrypt, string sEncryptionKey)
        {
            if (string.IsNullOrEmpty(stringToEncrypt))
            {
                return string.Empty;
            }
            try
            {
                key = Encoding.UTF8.GetBytes(sEncryptionKey.Substring(0, 8));
                DESCryptoServiceProvider des = new DESCryptoServiceProvider();
                byte[] inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt);
                MemoryStream ms = new MemoryStream();
                CryptoStream cs = new CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write);
                cs.Write(inputByteArray, 0, inputByteArray.Length);
                cs.FlushFinalBlock();
                return Convert.ToBase64String(ms.ToArray());
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }
    }
}
