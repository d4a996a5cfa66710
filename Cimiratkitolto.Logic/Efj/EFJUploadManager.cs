/*
 * Uploads an XML document to a remote updater service in fragments whose position and size the
 * server dictates. UploadEfjFile loads the file and reserializes it to a string. UploadEfjString
 * then opens a session by announcing the total length, sends each substring the server asks for,
 * and finally sends an empty request and checks the registered flag. Counters travel both ways as
 * a "name=value;" string that EFJFileRequestResponseParam.ToString builds and its Parse methods
 * read back. An empty return means success; any other string is a message for the user.
 */
using System;
using System.IO;
using System.Xml;
using Cimiratkitolto.Model;
using Cimiratkitolto.DataRepository.Common;


namespace Cimiratkitolto.Logic.Efj
{
    /// <summary>
    /// Holds the transfer counters exchanged with the server; every field starts at 0, which is
    /// also what a missing or unreadable key parses to.
    /// </summary>
    internal class EFJFileRequestResponseParam
    {
        public int iTotalLength = 0;
        public int iCurrentLength = 0;
        public int iFragmentSize = 0;
        public int iNextFragmentSize = 0;
        public int iNextPosition = 0;
        public int iRegistered = 0;

        /// <summary>
        /// Finds the first occurrence of the key and parses the text up to the next ';'. For
        /// example, "iTotalLength=120;iCurrentLength=0;" with key "iTotalLength=" gives start 13,
        /// end at the ';', and parses "120". A missing key, a missing trailing ';', non-numeric
        /// text or a null string all yield 0, because any exception is swallowed.
        /// </summary>
        private static int GetValue(string sParam, string sValueName)
        {
            int retval = 0;

            try
            {
                int startIndex = sParam.IndexOf(sValueName);
                if (startIndex > -1)
                {
                    startIndex = startIndex + sValueName.Length;
                    int endIndex = sParam.IndexOf(";", startIndex);
                    if (endIndex > -1)
                    {
                        retval = int.Parse(sParam.Substring(startIndex, endIndex - startIndex));
                    }
                }
            }
            catch (Exception)
            {
            }

            return retval;
        }

        /// <summary>
        /// Reads all six counters from a request's parameter string; the overload below does the
        /// same for a response.
        /// </summary>
        public static EFJFileRequestResponseParam Parse(UpdaterGenericRequest oRequest)
        {
            EFJFileRequestResponseParam retval = new EFJFileRequestResponseParam()
            {
                iCurrentLength = GetValue(oRequest.GenericRequestParam, "iCurrentLength="),
                iFragmentSize = GetValue(oRequest.GenericRequestParam, "iFragmentSize="),
                iNextFragmentSize = GetValue(oRequest.GenericRequestParam, "iNextFragmentSize="),
                iNextPosition = GetValue(oRequest.GenericRequestParam, "iNextPosition="),
                iTotalLength = GetValue(oRequest.GenericRequestParam, "iTotalLength="),
                iRegistered = GetValue(oRequest.GenericRequestParam, "iRegistered=")
            };
            return retval;
        }

        public static EFJFileRequestResponseParam Parse(UpdaterGenericResponse oResponse)
        {
            EFJFileRequestResponseParam retval = new EFJFileRequestResponseParam()
            {
                iCurrentLength = GetValue(oResponse.GenericResponseParam, "iCurrentLength="),
                iFragmentSize = GetValue(oResponse.GenericResponseParam, "iFragmentSize="),
                iNextFragmentSize = GetValue(oResponse.GenericResponseParam, "iNextFragmentSize="),
                iNextPosition = GetValue(oResponse.GenericResponseParam, "iNextPosition="),
                iTotalLength = GetValue(oResponse.GenericResponseParam, "iTotalLength="),
                iRegistered = GetValue(oResponse.GenericResponseParam, "iRegistered=")
            };
            return retval;
        }

        /// <summary>
        /// Writes every pair with a trailing ';', which GetValue needs to find the end of a value.
        /// With iTotalLength 120 and the rest 0, it yields
        /// "iTotalLength=120;iCurrentLength=0;iFragmentSize=0;iNextFragmentSize=0;iNextPosition=0;iRegistered=0;".
        /// </summary>
        public override string ToString()
        {
            string retval =
                "iTotalLength=" + iTotalLength.ToString() +
                ";iCurrentLength=" + iCurrentLength.ToString() +
                ";iFragmentSize=" + iFragmentSize.ToString() +
                ";iNextFragmentSize=" + iNextFragmentSize.ToString() +
                ";iNextPosition=" + iNextPosition.ToString() +
                ";iRegistered=" + iRegistered.ToString() +
                ";";

            return retval;
        }
    }

    public class EFJUploadManager
    {
        /// <summary>
        /// Runs the whole session with the same client: an opening request, a loop of data
        /// fragments, and a closing request. Server errors come back as messages, while exceptions
        /// are logged and rethrown.
        /// </summary>
        private static string UploadEfjString(string sXML)
        {
            var retval = "";
            try
            {
                var oClient = CikUpdaterServiceBroker.GetClient();
                var oEFJspecificResponseRequestProp = new EFJFileRequestResponseParam();
                // Lengths and positions are counted in characters of this string, matching the
                // Substring calls below.
                oEFJspecificResponseRequestProp.iTotalLength = sXML.Length;
                // The opening request has an empty sync tag and no data, and carries only the
                // total length. Every request in the exchange uses type 3.
                var oRequest = new UpdaterGenericRequest()
                {
                    GenericRequestSyncTag = "",
                    GenericRequestType = 3,
                    GenericRequestTypeSpecified = true,
                    GenericRequestParam = oEFJspecificResponseRequestProp.ToString(),
                    DesktopId = DesktopIdManager.GetDesktopId(),
                    SAPVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito
                };

                genericUpdaterFunctionResponse oResponse;
                oClient.genericUpdaterFunction(CikUpdaterServiceBroker.GetRequestHeader(), new genericUpdaterFunction { xoRequest = oRequest }, out oResponse);
                UpdaterGenericResponse oFirstResponse = oResponse?.genericUpdaterFunctionResult;

                if (oFirstResponse != null)
                {
                    // Type 0 with no data means the server accepted the request; any data is
                    // treated as the server's error text.
                    if (oFirstResponse.GenericResponseType == 0 && string.IsNullOrEmpty(oFirstResponse.GenericResponseData))
                    {
                        oEFJspecificResponseRequestProp = EFJFileRequestResponseParam.Parse(oFirstResponse);
                        // The server issues this tag, and it is echoed on every later request so
                        // they belong to the same session.
                        string sSyncRef = oFirstResponse.GenericResponseSyncTag;


                        // The client never advances the counters itself. Each parsed response
                        // supplies the next ones, so the loop ends only when the server reports
                        // iNextFragmentSize of 0 or less, or when a check fails.
                        while (oEFJspecificResponseRequestProp.iNextFragmentSize > 0)
                        {
                            // The server must ask to continue exactly where it says the upload
                            // stands.
                            if (oEFJspecificResponseRequestProp.iNextPosition != oEFJspecificResponseRequestProp.iCurrentLength)
                            {
                                retval = "Hiba! A szerver Nem az aktuális pozícióból kért adatot!"; break;
                            }
                            if (oEFJspecificResponseRequestProp.iTotalLength != sXML.Length)
                            {
                                retval = "Hiba! A szerver által használt állomány méret eltér a felküldeni kívánt állomány mérettől!"; break;
                            }
                            // Keeps Substring inside the string: with total 100, current 80 and
                            // next 30, the sum 110 exceeds 100, so the loop stops with an error.
                            if (oEFJspecificResponseRequestProp.iCurrentLength + oEFJspecificResponseRequestProp.iNextFragmentSize > oEFJspecificResponseRequestProp.iTotalLength)
                            {
                                retval = "Hiba! A szerver az állomány hosszán túli kérést fogalmazott meg!!"; break;
                            }

                            // Tells the server how many characters this request's data holds.
                            oEFJspecificResponseRequestProp.iFragmentSize = oEFJspecificResponseRequestProp.iNextFragmentSize;

                            oRequest = new UpdaterGenericRequest()
                            {
                                GenericRequestType = 3,
                                GenericRequestTypeSpecified = true,
                                GenericRequestSyncTag = sSyncRef,
                                GenericRequestParam = oEFJspecificResponseRequestProp.ToString(),
                                DesktopId = DesktopIdManager.GetDesktopId(),
                                SAPVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito,
                                GenericRequestData = sXML.Substring(oEFJspecificResponseRequestProp.iNextPosition, oEFJspecificResponseRequestProp.iNextFragmentSize)
                            };
                            oClient.genericUpdaterFunction(CikUpdaterServiceBroker.GetRequestHeader(), new genericUpdaterFunction { xoRequest = oRequest }, out oResponse);
                            oFirstResponse = oResponse?.genericUpdaterFunctionResult;

                            if (oFirstResponse.GenericResponseType == 0 && string.IsNullOrEmpty(oFirstResponse.GenericResponseData))
                            {
                                oEFJspecificResponseRequestProp = EFJFileRequestResponseParam.Parse(oFirstResponse);
                            }
                            else
                            {
                                retval = oFirstResponse.GenericResponseData; break;
                            }
                        }

                        // Reached only if the loop ended without an error. iFragmentSize here is 0
                        // or less, and no data is attached, so this request closes the upload.
                        if (String.IsNullOrEmpty(retval))
                        {
                            oEFJspecificResponseRequestProp.iFragmentSize = oEFJspecificResponseRequestProp.iNextFragmentSize;

                            oRequest = new UpdaterGenericRequest()
                            {
                                GenericRequestType = 3,
                                GenericRequestTypeSpecified = true,
                                GenericRequestSyncTag = sSyncRef,
                                GenericRequestParam = oEFJspecificResponseRequestProp.ToString(),
                                DesktopId = DesktopIdManager.GetDesktopId(),
                                SAPVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito
                            };
                            oClient.genericUpdaterFunction(CikUpdaterServiceBroker.GetRequestHeader(), new genericUpdaterFunction { xoRequest = oRequest }, out oResponse);
                            oFirstResponse = oResponse?.genericUpdaterFunctionResult;

                            // Unlike the earlier replies, only empty data is checked here, not the
                            // response type.
                            if (string.IsNullOrEmpty(oFirstResponse.GenericResponseData))
                            {
                                oEFJspecificResponseRequestProp = EFJFileRequestResponseParam.Parse(oFirstResponse);
                                // Only iRegistered equal to 1 counts as success and leaves the
                                // result empty.
                                if (oEFJspecificResponseRequestProp.iRegistered == 1)
                                {
                                    retval = "";
                                    Logolas.Instance.Info("Sikeres beküldés");
                                }
                                else
                                {
                                    retval = "Az állomány regisztrációja a feltöltés után nem sikerült!";
                                }
                            }
                            else
                            {
                                retval = oFirstResponse.GenericResponseData;
                            }
                        }
                    }
                    else
                    {
                        // On rejection, the server's own text is preferred over the generic
                        // message.
                        retval = string.IsNullOrEmpty(oFirstResponse.GenericResponseData) ? "Hiba! A szerver elutasította a kérést!" : oFirstResponse.GenericResponseData;
                    }
                }
                else
                {
                    retval = "Hiba! A szerver nem küldött választ!";
                }
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error(ex);
                throw;
            }

            // Every non-empty result, including server error text, is written to the log at Info
            // level; success is logged separately above.
            if (!String.IsNullOrWhiteSpace(retval)) { Logolas.Instance.Info(retval); }

            return retval;
        }

        /// <summary>
        /// Returns a message for an empty or null name. Load errors and exceptions rethrown by the
        /// upload become "Hiba! " plus the exception message, and an empty string means success.
        /// </summary>
        public static string UploadEfjFile(string sFileName)
        {
            var retval = "";
            try
            {
                if (!String.IsNullOrEmpty(sFileName))
                {
                    // The file is parsed and rewritten rather than read as raw text, so the
                    // characters sent and the announced length come from the reserialized
                    // document.
                    var doc = new XmlDocument();
                    doc.Load(sFileName);
                    retval = UploadEfjString(ConvertXmlToString(doc));

                }
                else
                {
                    retval = "Az állomány nevet és elérési utat kötelező megadni!";
                }
            }
            catch (Exception ex)
            {
                retval = "Hiba! " + ex.Message;
            }

            return retval;
        }

        /// <summary>
        /// Returns an empty string for a null document. Formatting is left at the XmlTextWriter
        /// default, so no indentation is added.
        /// </summary>
        private static string ConvertXmlToString(XmlDocument xmlDocument)
        {
            string retval = "";
            try
            {
                if (xmlDocument != null)
                {
                    using (StringWriter sWriter = new StringWriter())
                    using (XmlTextWriter xmlTextWriter = new XmlTextWriter(sWriter))
                    {
                        xmlDocument.WriteTo(xmlTextWriter);
                        // Flushes so all buffered output reaches the StringWriter before its text
                        // is read.
                        xmlTextWriter.Flush();
                        retval = sWriter.GetStringBuilder().ToString();
                    }
                }
            }
            catch
            {
                throw;
            }

            return retval;
        }

    }
}
