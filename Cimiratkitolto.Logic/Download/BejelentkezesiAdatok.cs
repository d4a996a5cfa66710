/*
 * Holds the web service login and builds it from global configuration, where the password is
 * stored encrypted and is decrypted with CustomSecurityHelper. DownloadManager passes the result
 * to each new DownloadTask, which turns it into the NetworkCredential of its web client.
 */
using System;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Logic.Download
{
	public class BejelentkezesiAdatok
	{
		public BejelentkezesiAdatok(string felhasznaloNev, string jelszo)
		{
			FelhasznaloNev = felhasznaloNev;
			Jelszo = jelszo;
		}

		public string FelhasznaloNev { get; private set; }
		internal string Jelszo { get; private set; }

		/// <summary>
		/// WebClient bejelentkezési adatainak legenerálása a konfigurációs paraméterek alapján
		/// </summary>
		/// <returns>WebClient bejelentkezési adatai</returns>
		internal static BejelentkezesiAdatok createBejelentkezesiAdatok()
		{
			// Stays null when either configured value is null or empty, so the caller gets no
			// credentials and the client sends none.
			BejelentkezesiAdatok retVal = null;

			if (!string.IsNullOrEmpty(GlobalConfigParameters.WebserviceAuthUsername)
			    && !string.IsNullOrEmpty(GlobalConfigParameters.WebserviceAuthPassword))
			{
				var encryptedPassword = GlobalConfigParameters.WebserviceAuthPassword;
				var password = "";
				try
				{
					var csh = new CustomSecurityHelper("<DECRYPTION_KEY>");

					password = csh.DecryptData(encryptedPassword);
				}
				catch (Exception ex)
				{
					Logolas.Instance.Error("Hiba a bejelentkezési adatok dekriptálása közben", ex);
					// A failed decryption, such as text that is not valid Base64, is logged, and
					// the configured user name is still returned with an empty password.
					password = "";
				}

				retVal = new BejelentkezesiAdatok(GlobalConfigParameters.WebserviceAuthUsername, password);
			}

			return retVal;
		}
	}
}
