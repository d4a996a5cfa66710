/*
 * Asks the online updater service where to get an UgyfelFajl and loads a downloaded one.
 * GetUgyfelFajlUrl builds a request from the desktop id, the current user's Azonosito and the
 * given key. It returns the server's URL, or null on an exception, a deferral or an empty answer.
 * LoadUgyfelFajl reads its limits from the app config and passes the file to UgyfelFajlManager. It
 * deletes the file when the result is TOROLHETO.
 */
using System;
using System.Configuration;
using System.IO;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.UgyfelFajl;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
    public class ActivationCodeManager
    {
        public bool VanAktivaciosKod
        {
            get
            {
                // True whenever the current user's AktivaciosKod is not null.
                return FelhasznaloEntity.AktualisFelhasznalo.AktivaciosKod != null;
            }
        }

        public string GetUgyfelFajlUrl(string titkositoKulcs)
        {
            string url = null;
            var client = CikUpdaterServiceBroker.GetClient();
            var request = new UpdateRequestTorzs
            {
                DesktopId = DesktopIdManager.GetDesktopId(),
                SAPVevoKod = Application.Current.AktualisFelhasznalo.Azonosito,
                TitkositoKulcs = titkositoKulcs
            };
            UpdateRequestResponse updateResponseResponse;
            try
            {
                var teljesTorzs = new getTeljesTorzs();
                teljesTorzs.xoRequest = request;
                client.getTeljesTorzs(CikUpdaterServiceBroker.GetRequestHeader(), teljesTorzs, out getTeljesTorzsResponse resp);
                // The out response may itself be null; the null-conditional then leaves
                // updateResponseResponse null instead of throwing.
                updateResponseResponse = resp?.getTeljesTorzsResult;
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Nem sikerült a törzsadatok letöltése.", ex);
                // Every exception from building or sending the request is logged and becomes null,
                // so callers see the same result as for a deferral.
                return null;
            }

            // A null response from the call above matches no case here, so url stays null and
            // null is returned.
            switch (updateResponseResponse?.ResponseType)
            {
                // DoNothing and TryLater both mean try again later, so the caller receives null
                // just as for a failure.
                case ResponseTypeEnum.DoNothing:
                case ResponseTypeEnum.TryLater:
                    Logolas.Instance.Info("A törzsadat letöltését a szerver kérésére későbbi időpontban próbáljuk.");
                    return null;
                case ResponseTypeEnum.YesPlease:
                    url = updateResponseResponse.URL;
                    // A YesPlease answer with a null or empty URL is handled like a deferral.
                    if (string.IsNullOrEmpty(url))
                    {
                        Logolas.Instance.Info("A szerver által visszaadott url érvénytelen, a letöltést későbbi időpontban újból megpróbáljuk.");
                        return null;
                    }
                    break;
            }

            // A ResponseType not listed in the switch also arrives here with url still null.
            return url;
        }

        public void LoadUgyfelFajl(string path, string titkositoKulcs)
        {
            // Convert.ToBoolean and Convert.ToInt32 give false and 0 when a key is missing, but
            // throw FormatException for text they cannot parse.
            var onlineMode = Convert.ToBoolean(ConfigurationManager.AppSettings["OnLineMode"]);
            var ragszamBetoltMaxElteresNap = Convert.ToInt32(ConfigurationManager.AppSettings["RagszamBetoltMaxElteresNap"]);
            var ragszamBetoltOfflineMaxElteresNap = Convert.ToInt32(ConfigurationManager.AppSettings["RagszamBetoltOfflineMaxElteresNap"]);
            var manager = new UgyfelFajlManager();
            var importResult = manager.UgyfelFajlBetoltes(path, titkositoKulcs, onlineMode, ragszamBetoltMaxElteresNap, ragszamBetoltOfflineMaxElteresNap);
            if (importResult == UgyfelFajlManager.Teendo.TOROLHETO)
            {
                try
                {
                    // Any failure to delete is swallowed, so the file can stay on disk.
                    File.Delete(path);
                }
                catch
                {
                }
            }
        }
    }
}
