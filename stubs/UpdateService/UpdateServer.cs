// Replacement for the outside update web service "CIKOnlineUpdaterService" (a stand-in), written from the Logic's client
// contracts (CIKOnlineUpdaterService.cs, Reference.cs). On 127.0.0.1 it answers the SOAP 1.2 / WS-Addressing 1.0 requests of
// CIKOnlineUpdaterServiceClient (POST) and serves its folder's files over HTTP GET/HEAD for DownloadManager, both behind
// HTTP Basic auth (wrong or missing → 401). The answers come from the folder:
//   torzs/CIK_<SAPVevoKod>_*        shallUpdateTorzs, UpdateTorzs (TaskId = file name); its key in torzs/<file>.ckk is
//                                   what genericUpdaterFunction type 1 returns for that TaskId
//   global/<Name>.xml               shallUpdateGlobal, UpdateGlobal: the file whose name starts with the TorzsTipus
//                                   (cimadatok → Cimadatok.xml, idoablak → Idoablakok.xml, …)
//   software/cimiratkitolto*.exe    shallUpdateSoftware, UpdateSoftware: the version in its name, else its ProductVersion
// A file newer than the caller's UtolsoFrissitesDatuma (software: a higher version than AktualisVerzio) gives YesPlease
// with the URL of the file here; otherwise the answer is DoNothing. genericUpdaterFunction type 2 is an acknowledgement
// (kept in Acknowledgements); type 3 takes an EFJ XML in fragments of the size this server asks for and stores the
// reassembled XML in the upload folder. getTeljesTorzs is the activation (licence) gate: it always refuses (DoNothing).
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml;
using System.Xml.Linq;

namespace UpdateService
{
    public sealed class UpdateServer : IDisposable
    {
        private static readonly XNamespace Soap = "http://www.w3.org/2003/05/soap-envelope";
        private static readonly XNamespace Wsa = "http://www.w3.org/2005/08/addressing";
        private static readonly XNamespace Common = "http://xmlns.posta.hu/Common";
        private static readonly XNamespace Msg = "http://posta.hu/BRITEVIACikOnlineUpdater";
        private static readonly XNamespace Data = "http://schemas.datacontract.org/2004/07/CIKOnlineUpdater";
        private const string ActionPrefix = "http://tempuri.org/CIKOnlineUpdaterService/";
        private const int FragmentSize = 8192;

        private readonly HttpListener _listener = new HttpListener();
        private readonly string _folder;
        private readonly string _uploadFolder;
        private readonly string _credentials;
        private readonly Dictionary<string, StringBuilder> _uploads = new Dictionary<string, StringBuilder>();

        public UpdateServer(int port, string folder, string uploadFolder, string user, string password)
        {
            if (port == 0)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            Port = port;
            _folder = folder;
            _uploadFolder = uploadFolder;
            _credentials = user + ":" + password;
            _listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        }

        public int Port { get; private set; }

        /// <summary>The SAPVevoKod of each acknowledgement (genericUpdaterFunction type 2), in order.</summary>
        public ConcurrentQueue<string> Acknowledgements { get; } = new ConcurrentQueue<string>();

        public void Start()
        {
            Directory.CreateDirectory(_uploadFolder);
            _listener.Start();
            new Thread(AcceptLoop) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            _listener.Close();
        }

        private void AcceptLoop()
        {
            while (true)
            {
                HttpListenerContext context;
                try
                {
                    context = _listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                ThreadPool.QueueUserWorkItem(_ => Serve(context));
            }
        }

        private void Serve(HttpListenerContext context)
        {
            var response = context.Response;
            try
            {
                if (!Authorized(context.Request.Headers["Authorization"]))
                {
                    response.StatusCode = 401;
                    response.AddHeader("WWW-Authenticate", "Basic realm=\"CIKOnlineUpdater\"");
                }
                else if (context.Request.HttpMethod == "POST")
                {
                    AnswerSoap(context.Request, response);
                }
                else
                {
                    ServeFile(context.Request, response);
                }
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(ex);
                response.StatusCode = 500;
            }
            response.Close();
        }

        private bool Authorized(string header)
        {
            try
            {
                // The client encodes "user:password" with the system default code page.
                return header != null && header.StartsWith("Basic ")
                    && Encoding.Default.GetString(Convert.FromBase64String(header.Substring(6))) == _credentials;
            }
            catch (FormatException)
            {
                return false;
            }
        }

        private void ServeFile(HttpListenerRequest request, HttpListenerResponse response)
        {
            var path = Path.Combine(_folder, Uri.UnescapeDataString(request.Url.AbsolutePath).TrimStart('/'));
            if (!File.Exists(path))
            {
                response.StatusCode = 404;
                return;
            }
            response.ContentType = "application/octet-stream";
            response.ContentLength64 = new FileInfo(path).Length;
            if (request.HttpMethod == "GET")
            {
                using (var file = File.OpenRead(path))
                {
                    file.CopyTo(response.OutputStream);
                }
            }
        }

        private void AnswerSoap(HttpListenerRequest request, HttpListenerResponse response)
        {
            var envelope = XDocument.Load(request.InputStream).Root;
            var header = envelope.Element(Soap + "Header");
            var action = (string)header?.Element(Wsa + "Action") ?? "";
            var operation = action.Substring(action.LastIndexOf('/') + 1);
            var wrapper = envelope.Element(Soap + "Body").Elements().First();
            var xoRequest = wrapper.Elements().FirstOrDefault(e => e.Name.LocalName == "xoRequest");
            Func<string, string> field = name => (string)xoRequest?.Elements().FirstOrDefault(e => e.Name.LocalName == name);
            var baseUrl = request.Url.GetLeftPart(UriPartial.Authority) + "/";

            object result;
            switch (operation)
            {
                case "shallUpdateTorzs":
                case "UpdateTorzs":
                    result = Offer(baseUrl, "torzs", Newest("torzs", "CIK_" + field("SAPVevoKod") + "_", field("UtolsoFrissitesDatuma")));
                    break;
                case "shallUpdateGlobal":
                case "UpdateGlobal":
                    result = Offer(baseUrl, "global", Newest("global", field("TorzsTipus") ?? "", field("UtolsoFrissitesDatuma")));
                    break;
                case "shallUpdateSoftware":
                case "UpdateSoftware":
                    result = Offer(baseUrl, "software", NewerSoftware(field("AktualisVerzio")));
                    break;
                case "getTeljesTorzs":
                    result = Answer("DoNothing", null, null);
                    break;
                case "genericUpdaterFunction":
                    result = Generic(field);
                    break;
                default:
                    response.StatusCode = 400;
                    return;
            }

            // The body wrapper goes in the namespace the request's wrapper came in: .NET's WCF client puts it in the
            // MessageBodyMember namespace, Mono's (6.8) in none, and each reads the reply the way it wrote the request.
            var messageId = (string)header.Element(Wsa + "MessageID");
            var requestHeader = header.Element(Common + "RequestHeader");
            var reply = new XElement(Soap + "Envelope",
                new XAttribute(XNamespace.Xmlns + "s", Soap), new XAttribute(XNamespace.Xmlns + "a", Wsa),
                new XElement(Soap + "Header",
                    new XElement(Wsa + "Action", new XAttribute(Soap + "mustUnderstand", "1"), ActionPrefix + operation + "Response"),
                    messageId == null ? null : new XElement(Wsa + "RelatesTo", messageId),
                    requestHeader == null ? null : new XElement(Common + "ResponseHeader", requestHeader.Elements())),
                new XElement(Soap + "Body",
                    new XElement(wrapper.Name.Namespace + operation + "Response", new XElement(Msg + operation + "Result", result))));

            var buffer = new MemoryStream();
            using (var writer = XmlWriter.Create(buffer, new XmlWriterSettings { Encoding = new UTF8Encoding(false) }))
            {
                reply.Save(writer);
            }
            response.ContentType = "application/soap+xml; charset=utf-8";
            response.ContentLength64 = buffer.Length;
            buffer.WriteTo(response.OutputStream);
        }

        /// <summary>The newest file in the subfolder whose name starts with the prefix and that is newer than the date.</summary>
        private FileInfo Newest(string subfolder, string prefix, string since)
        {
            var date = since == null ? DateTime.MinValue : XmlConvert.ToDateTime(since, XmlDateTimeSerializationMode.Local);
            return Files(subfolder)
                .Where(f => f.Name.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) && f.Extension != ".ckk" && f.LastWriteTime > date)
                .OrderByDescending(f => f.LastWriteTime)
                .FirstOrDefault();
        }

        private FileInfo NewerSoftware(string callerVersion)
        {
            Version caller, version;
            Version.TryParse(callerVersion ?? "", out caller);
            return Files("software")
                .Where(f => f.Name.StartsWith("cimiratkitolto", StringComparison.OrdinalIgnoreCase) && f.Extension.ToLower() == ".exe")
                .Select(f => new { File = f, Version = Version.TryParse(SoftwareVersion(f), out version) ? version : null })
                .Where(v => v.Version != null && (caller == null || v.Version > caller))
                .OrderByDescending(v => v.Version)
                .Select(v => v.File)
                .FirstOrDefault();
        }

        private static string SoftwareVersion(FileInfo file)
        {
            var match = Regex.Match(file.Name, @"\d+(\.\d+)+");
            return match.Success ? match.Value : FileVersionInfo.GetVersionInfo(file.FullName).ProductVersion;
        }

        private IEnumerable<FileInfo> Files(string subfolder)
        {
            var dir = new DirectoryInfo(Path.Combine(_folder, subfolder));
            return dir.Exists ? dir.GetFiles() : new FileInfo[0];
        }

        private static XElement[] Offer(string baseUrl, string subfolder, FileInfo file)
        {
            return file == null
                ? Answer("DoNothing", null, null)
                : Answer("YesPlease", file.Name, baseUrl + subfolder + "/" + Uri.EscapeDataString(file.Name));
        }

        // UpdateRequestResponse: ResponseType, TaskId, URL in the order the XmlSerializer reads them.
        private static XElement[] Answer(string responseType, string taskId, string url)
        {
            return new[]
            {
                new XElement(Data + "ResponseType", responseType),
                taskId == null ? null : new XElement(Data + "TaskId", taskId),
                url == null ? null : new XElement(Data + "URL", url)
            };
        }

        // UpdaterGenericResponse: GenericResponseData (an error text, or the key), Param, SyncTag, Type, in that order.
        private static XElement[] GenericAnswer(int type, string data, string param, string syncTag)
        {
            return new[]
            {
                data == null ? null : new XElement(Data + "GenericResponseData", data),
                param == null ? null : new XElement(Data + "GenericResponseParam", param),
                syncTag == null ? null : new XElement(Data + "GenericResponseSyncTag", syncTag),
                new XElement(Data + "GenericResponseType", type)
            };
        }

        private XElement[] Generic(Func<string, string> field)
        {
            int type;
            int.TryParse(field("GenericRequestType"), out type);
            switch (type)
            {
                case 1:
                    var keyFile = Path.Combine(_folder, "torzs", Path.GetFileName(field("GenericRequestData") ?? "") + ".ckk");
                    return File.Exists(keyFile) ? GenericAnswer(1, File.ReadAllText(keyFile).Trim(), null, null) : GenericAnswer(0, null, null, null);
                case 2:
                    Acknowledgements.Enqueue(field("SAPVevoKod"));
                    Console.WriteLine("Acknowledged: {0} ({1})", field("SAPVevoKod"), field("DesktopId"));
                    return GenericAnswer(2, null, null, null);
                case 3:
                    return EfjUpload(field);
                default:
                    return GenericAnswer(0, "Ismeretlen kérés típus: " + type, null, null);
            }
        }

        /// <summary>
        /// EFJ upload (EFJUploadManager): the first call (no sync tag) gives the total length and gets a sync tag; each
        /// further call with data brings the fragment asked for; the last call without data asks whether the whole XML was
        /// registered (stored). Parameters travel as "name=value;" pairs.
        /// </summary>
        private XElement[] EfjUpload(Func<string, string> field)
        {
            var param = (field("GenericRequestParam") ?? "").Split(';').Select(p => p.Split('='))
                .Where(p => p.Length == 2).ToDictionary(p => p[0].Trim(), p => { int v; int.TryParse(p[1], out v); return v; });
            Func<string, int> value = name => param.ContainsKey(name) ? param[name] : 0;
            var syncTag = field("GenericRequestSyncTag");
            var data = field("GenericRequestData");
            var total = value("iTotalLength");
            var first = string.IsNullOrEmpty(syncTag);
            StringBuilder text;
            lock (_uploads)
            {
                if (first)
                {
                    syncTag = Guid.NewGuid().ToString("N");
                    _uploads[syncTag] = text = new StringBuilder();
                }
                else if (!_uploads.TryGetValue(syncTag, out text))
                {
                    return GenericAnswer(0, "Ismeretlen feltöltés: " + syncTag, null, syncTag);
                }
            }

            var registered = 0;
            var next = 0;
            if (first || !string.IsNullOrEmpty(data))
            {
                if (!first)
                {
                    if (value("iNextPosition") != text.Length || data.Length != value("iFragmentSize"))
                    {
                        return GenericAnswer(0, "A töredék nem a kért helyről vagy nem a kért méretben érkezett!", null, syncTag);
                    }
                    text.Append(data);
                }
                next = Math.Min(FragmentSize, total - text.Length);
            }
            else
            {
                lock (_uploads)
                {
                    _uploads.Remove(syncTag);
                }
                if (text.Length == total)
                {
                    try
                    {
                        var doc = new XmlDocument();
                        doc.LoadXml(text.ToString());
                        doc.Save(Path.Combine(_uploadFolder, "EFJ_" + field("SAPVevoKod") + "_" + syncTag + ".xml"));
                        registered = 1;
                    }
                    catch (XmlException ex)
                    {
                        return GenericAnswer(0, "Hibás XML: " + ex.Message, null, syncTag);
                    }
                }
            }

            return GenericAnswer(0, null,
                "iTotalLength=" + total + ";iCurrentLength=" + text.Length + ";iFragmentSize=" + value("iFragmentSize") +
                ";iNextFragmentSize=" + next + ";iNextPosition=" + text.Length + ";iRegistered=" + registered + ";",
                syncTag);
        }
    }
}
