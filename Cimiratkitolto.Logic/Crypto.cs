/*
 * Encrypts and decrypts strings with TripleDES: text is UTF-16 encoded, cipher output is Base64,
 * and both directions build the cipher through CreateDES from the key string, so decryption only
 * round-trips with the exact key text used to encrypt.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Különböző titkosítási / visszafejtési algoritmusok implementációi
    /// </summary>
    public class Crypto
    {
        /// <summary>
        /// TripleDESCryptoService Encryption
        /// </summary>
        public static string Encription(string plainText, string key)
        {
            ICryptoTransform encrypt = CreateDES(key).CreateEncryptor();
            byte[] encryptedBytes = Encoding.Unicode.GetBytes(plainText);
            // For example "abc" is 6 UTF-16 bytes, padded to one 8-byte block, which Base64
            // renders as 12 characters.
            return Convert.ToBase64String(encrypt.TransformFinalBlock(encryptedBytes, 0, encryptedBytes.Length));
        }

        /// <summary>
        /// TripleDESCryptoService Decryption
        /// </summary>
        public static string Decryption(string cypherText, string key)
        {
            byte[] plainBytes = Convert.FromBase64String(cypherText);
            byte[] cypherBytes = CreateDES(key).CreateDecryptor().TransformFinalBlock(plainBytes, 0, plainBytes.Length);
            return Encoding.Unicode.GetString(cypherBytes);
        }

        /// <summary>
        /// Hashing the key text with MD5 yields 16 bytes, a two-part TripleDES key; the IV is a
        /// zero-filled array one block (8 bytes) long.
        /// </summary>
        private static TripleDES CreateDES(string key)
        {
            MD5 md5 = new MD5CryptoServiceProvider();
            TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider()
            {
                Key = md5.ComputeHash(Encoding.Unicode.GetBytes(key)),
            };
            des.IV = new byte[des.BlockSize / 8];
            return des;
        }
    }
}
