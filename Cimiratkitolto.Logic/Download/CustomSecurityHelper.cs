using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Cimiratkitolto.Logic.Download
{
	/// <summary>
	/// Helper function that performs cryptographic functions using
	/// the Triple DES encryption algorithm
	/// </summary>
	public sealed class CustomSecurityHelper
	{
		private readonly TripleDESCryptoServiceProvider TripleDes =
			new TripleDESCryptoServiceProvider();

		/** 
		 * Constructor
		 */
		public CustomSecurityHelper(string key)
		{
			TripleDes.Key = TruncateHash(key, TripleDes.KeySize / 8);
			TripleDes.IV = TruncateHash("", TripleDes.BlockSize / 8);
		}

		/// <summary>
		/// Truncates the hash to the correct size
		/// </summary>
		/// <param name="key"></param>
		/// <param name="length"></param>
		/// <returns></returns>
		private byte[] TruncateHash(
			string key, int length)
		{
			var sha1 = new SHA1CryptoServiceProvider();

			// Hash the key.
			var keyBytes =
				Encoding.Unicode.GetBytes(key);
			var hash = sha1.ComputeHash(keyBytes);

			// Truncate or pad the hash.
			Array.Resize(ref hash, length);
			return hash;
		}

		/// <summary>
		/// Accepts a string of characters and returns an
		/// encrypted byte array
		/// </summary>
		/// <param name="plaintext"></param>
		/// <returns></returns>
		public string EncryptData(string plaintext)
		{
			// Convert the plaintext string to a byte array.
			var plaintextBytes =
				Encoding.Unicode.GetBytes(plaintext);

			// Create the stream.
			var ms =
				new MemoryStream();
			// Create the encoder to write to the stream.
			var encStream =
				new CryptoStream(ms,
								 TripleDes.CreateEncryptor(), CryptoStreamMode.Write);

			// Use the crypto stream to write the byte array to the stream.
			encStream.Write(plaintextBytes, 0, plaintextBytes.Length);
			encStream.FlushFinalBlock();

			// Convert the encrypted stream to a printable string.
			return Convert.ToBase64String(ms.ToArray());
		}

		/// <summary>
		/// Accepts an already encrypted string
		/// of characters and decrypts it
		/// </summary>
		/// <param name="encryptedtext"></param>
		/// <returns></returns>
		public string DecryptData(string encryptedtext)
		{
			// Convert the encrypted text string to a byte array.
			var encryptedBytes = Convert.FromBase64String(encryptedtext);

			// Create the stream.
			var ms = new MemoryStream();
			// Create the decoder to write to the stream.
			var decStream = new CryptoStream(ms,
											 TripleDes.CreateDecryptor(),
											 CryptoStreamMode.Write);

			// Use the crypto stream to write the byte array to the stream.
			decStream.Write(encryptedBytes, 0, encryptedBytes.Length);
			decStream.FlushFinalBlock();

			// Convert the plaintext stream to a string.
			return Encoding.Unicode.GetString(ms.ToArray());
		}
	}
}
