/*
 * Derives a 16-character key from the current user's identifier and password plus eight random
 * bytes, saves and reloads keys as UTF-8 text files, and decrypts files with AES-128 in CBC mode.
 * Decrypted bytes that begin with an XML declaration become windows-1250 text directly; all other
 * decrypted bytes are gunzipped first. The file-to-file Decrypt overload calls the string overload
 * and writes its result. All access goes through the single shared Instance.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using System;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;
using System.Text;

namespace Cimiratkitolto.Logic
{
    public class Sickratizer
    {
        /// <summary>
        /// Private so that the static Instance is the only object; the class keeps no state of its
        /// own.
        /// </summary>
        private Sickratizer()
        {
        }

        /// <summary>
        /// Returns the one object that the readonly static field below creates when the type is
        /// initialised.
        /// </summary>
        public static Sickratizer Instance
        {
            get { return _instance; }
        }

        private static readonly Sickratizer _instance = new Sickratizer();

        public string CreateKey()
        {
            // Eight fresh random bytes go in front of the user data before hashing, so every call
            // returns a different key; a key needed later for decryption has to be saved, for
            // example with WriteKeyToFile.
            byte[] pepper = new byte[8];
            RandomNumberGenerator.Create().GetBytes(pepper);

            // Reads the current user's Azonosito and Jelszo, so a current user must be set before
            // calling; a null AktualisFelhasznalo throws NullReferenceException.
            string seed = FelhasznaloEntity.AktualisFelhasznalo.Azonosito + FelhasznaloEntity.AktualisFelhasznalo.Jelszo + "KEY_SALT_PLACEHOLDER";

            byte[] seedByte = Encoding.UTF8.GetBytes(seed);

            byte[] bytesToHash = new byte[pepper.Length + seedByte.Length];

            Array.Copy(pepper, 0, bytesToHash, 0, pepper.Length);
            Array.Copy(seedByte, 0, bytesToHash, pepper.Length, seedByte.Length);

            seedByte = SHA256.Create().ComputeHash(bytesToHash);

            // SHA-256 gives 32 bytes, whose Base64 form is 44 characters, so the first branch
            // below keeps only the first 16 characters.
            string key = Convert.ToBase64String(seedByte);

            if (key.Length > 16)
                key = key.Substring(0, 16);
            else if (key.Length < 16)
                key = key.PadRight(16, 'A');

            return key;
        }

        public bool WriteKeyToFile(string kulcs, string fileName)
        {
            // Null arguments throw before the try and are not logged; any I/O failure inside it is
            // logged and returned as false instead of being thrown.
            if (kulcs == null)
                throw new ArgumentNullException("kulcs");
            if (fileName == null)
                throw new ArgumentNullException("fileName");

            try
            {
                var dire = Path.GetDirectoryName(fileName);
                if (!Directory.Exists(dire))
                    Directory.CreateDirectory(dire);
                File.WriteAllText(fileName, kulcs, Encoding.UTF8);
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("A titkosítókulcs fájlba írása sikertelen!", ex);
                return false;
            }

            return true;
        }

        public string LoadFromFile(string fileName)
        {
            if (fileName == null)
                throw new ArgumentNullException("fileName");
            // A missing file throws here, outside the try, so only read failures are logged before
            // they are rethrown.
            if (!File.Exists(fileName))
                throw new FileNotFoundException();

            try
            {
                return File.ReadAllText(fileName, Encoding.UTF8);
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Nem sikerült a titkosítókulcs kiolvasása!", ex);
                throw;
            }
        }

        public string Decrypt(string sourcePath, String key)
        {
            if (sourcePath == null)
                throw new ArgumentNullException("sourcePath");
            if (key == null)
                throw new ArgumentNullException("key");

            // Decryption needs the same mode, padding, key and IV that were used to encrypt the
            // file.
            RijndaelManaged myRijndael = new RijndaelManaged();
            myRijndael.Mode = CipherMode.CBC;
            myRijndael.Padding = PaddingMode.PKCS7;
            myRijndael.KeySize = 128;
            myRijndael.BlockSize = 128;
            // Open the file containing the data to decrypt.
            byte[] fifi = File.ReadAllBytes(sourcePath);

            // The key's UTF-8 bytes fill a 16-byte array: longer keys are cut to their first 16
            // bytes and shorter ones leave the rest zero. A 16-character CreateKey result is ASCII
            // Base64, so it maps to exactly 16 bytes.
            byte[] keyBytes = Encoding.UTF8.GetBytes(key);
            byte[] keyKey = new byte[128 / 8];
            int howMuchShouldWeCopy = keyBytes.Length;
            if (howMuchShouldWeCopy > keyKey.Length)
                howMuchShouldWeCopy = keyKey.Length;
            Array.Copy(keyBytes, keyKey, howMuchShouldWeCopy);

            myRijndael.Key = keyKey;
            myRijndael.IV = new byte[16];

            // TransformFinalBlock strips the PKCS7 padding and throws CryptographicException when
            // the padding does not check out, which usually happens with a wrong key.
            byte[] vysledek = myRijndael.CreateDecryptor().TransformFinalBlock(fifi, 0, fifi.Length); //Az integrításnál nem zippelt adatokat IS itt dekódoljuk!!!

            // Data without the XML declaration is assumed to be GZip; anything that is not GZip
            // makes the read below throw.
            if (isXMLFile(vysledek))
            {
                return (Encoding.GetEncoding("windows-1250")).GetString(vysledek);
            }
            else
            {
                using (MemoryStream msInput = new MemoryStream(vysledek))
                using (GZipStream decompressionStream = new GZipStream(msInput, CompressionMode.Decompress))
                using (StreamReader r = new StreamReader(decompressionStream, Encoding.GetEncoding("Windows-1250")))
                {
                    return r.ReadToEnd();
                }
            }
        }

        /// <summary>
        /// Compares the first five bytes with "&lt;?xml", case-sensitively; input shorter than five
        /// bytes, or input with a byte-order mark or whitespace before the declaration, returns
        /// false and goes down the GZip path.
        /// </summary>
        bool isXMLFile(byte[] bytes)
        {
            if (bytes.Length < 5)
                return false;
            byte[] bt = new byte[5]; 
            Array.Copy(bytes, bt, 5);
            
            if ((Encoding.GetEncoding("windows-1250")).GetString(bt) == "<?xml") return true;
            return false;
        }

        public void Decrypt(string sourcePath, string destinationPath, String key)
        {
            if (destinationPath == null)
                throw new ArgumentNullException("destinationPath");

            string text = Decrypt(sourcePath, key);

            // StreamWriter writes UTF-8 without a byte-order mark and overwrites any existing
            // file, so the output is not in the windows-1250 encoding used to decode the text.
            using (StreamWriter sw = new StreamWriter(destinationPath))
            {
                sw.Write(text);
                sw.Flush();
                sw.Close();
            }
        }
    }
}
