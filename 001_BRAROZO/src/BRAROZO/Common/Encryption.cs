/*
 * Converts strings to and from Base64 text using Triple DES in ECB mode with PKCS7 padding, keyed
 * by the UTF-8 bytes of a key string. DecryptString reverses EncryptString only with the same key.
 * It turns every failure into an empty string, while EncryptString lets its errors propagate.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace BRAROZO.Common
{
    class Encryption
    {
        public static string EncryptString(string input, string key)
        {
            byte[] inputArray = UTF8Encoding.UTF8.GetBytes(input);
            TripleDESCryptoServiceProvider tripleDESCryptoServiceProvider = new TripleDESCryptoServiceProvider();
            // The UTF-8 key must come to 16 or 24 bytes, the sizes Triple DES accepts; any other
            // length makes this setter throw.
            tripleDESCryptoServiceProvider.Key = UTF8Encoding.UTF8.GetBytes(key);
            tripleDESCryptoServiceProvider.Mode = CipherMode.ECB;
            tripleDESCryptoServiceProvider.Padding = PaddingMode.PKCS7;
            byte[] resultArray = tripleDESCryptoServiceProvider.CreateEncryptor().TransformFinalBlock(inputArray, 0, inputArray.Length);
            tripleDESCryptoServiceProvider.Clear();
            // Padding rounds up to the 8-byte block, so "abc" (3 bytes) becomes 8 bytes and 12
            // Base64 characters. An 8-byte input gains a full pad block and becomes 16 bytes.
            return Convert.ToBase64String(resultArray, 0, resultArray.Length);
        }

        public static string DecryptString(string input, string key)
        {
            if ("" == input)
                return "";

            byte[] inputArray;
            TripleDESCryptoServiceProvider tripleDESCryptoServiceProvider;
            try {
                inputArray = Convert.FromBase64String(input);
                tripleDESCryptoServiceProvider = new TripleDESCryptoServiceProvider();
                tripleDESCryptoServiceProvider.Key = UTF8Encoding.UTF8.GetBytes(key);
                tripleDESCryptoServiceProvider.Mode = CipherMode.ECB;
                tripleDESCryptoServiceProvider.Padding = PaddingMode.PKCS7;
                byte[] resultArray = tripleDESCryptoServiceProvider.CreateDecryptor().TransformFinalBlock(inputArray, 0, inputArray.Length);
                tripleDESCryptoServiceProvider.Clear();
                return UTF8Encoding.UTF8.GetString(resultArray);
            }
            catch
            {
                return "";
            }
        }
    }
}
