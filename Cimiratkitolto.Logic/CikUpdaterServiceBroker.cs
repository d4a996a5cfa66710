/*
 * Builds WCF clients for the updater service that send HTTP Basic credentials with every call.
 * CreateClientWithBasicAuth assembles a custom binding: SOAP 1.2 with WS-Addressing 1.0 text
 * encoding, over an HTTP or HTTPS transport chosen by the URL prefix. It then attaches
 * BasicAuthEndpointBehavior, which adds a BasicAuthHeaderMessageInspector when the client runtime
 * is built, and that inspector puts an Authorization header on each outgoing request. GetClient
 * combines stored login data with the configured service URL and yields null when no login data
 * exists. GetRequestHeader builds a new header object with new identifiers on every call.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Download;
using System;
using System.Net;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;
using System.Text;
using System.Xml;

namespace Cimiratkitolto.Logic
{
    public class CikUpdaterServiceBroker
    {
        /// <summary>
        /// Client-side inspector that writes the Basic Authorization header into each outgoing
        /// message and leaves replies untouched.
        /// </summary>
        public class BasicAuthHeaderMessageInspector : IClientMessageInspector
        {
            readonly string _username;
            readonly string _password;
            /// <summary>
            /// Null credentials throw here, when the inspector is created, not later when the first
            /// request is sent.
            /// </summary>
            public BasicAuthHeaderMessageInspector(string username, string password)
            {
                _username = username ?? throw new ArgumentNullException("username");
                _password = password ?? throw new ArgumentNullException("password");
            }
            public void AfterReceiveReply(ref Message reply, object correlationState)
            {

            }

            public object BeforeSendRequest(ref Message request, IClientChannel channel)
            {
                // The token is Base64 of "username:password" encoded with the platform default
                // encoding; for example username "a" and password "b" give "YTpi", so the header
                // becomes "Basic YTpi".
                var authToken = Convert.ToBase64String(Encoding.Default.GetBytes(_username + ":" + _password));
                HttpRequestMessageProperty httpRequestMessage;
                // An HTTP request property already on the message is reused, so headers it already
                // carries are kept. A new one is created only when none is present or the stored
                // object has another type.
                if (request.Properties.ContainsKey(HttpRequestMessageProperty.Name))
                {
                    httpRequestMessage = request.Properties[HttpRequestMessageProperty.Name] as HttpRequestMessageProperty;
                    if (httpRequestMessage == null)
                    {
                        httpRequestMessage = new HttpRequestMessageProperty();
                        request.Properties[HttpRequestMessageProperty.Name] = httpRequestMessage;
                    }
                }
                else
                {
                    httpRequestMessage = new HttpRequestMessageProperty();
                    request.Properties[HttpRequestMessageProperty.Name] = httpRequestMessage;
                }
                // The indexer overwrites any Authorization header already present instead of
                // adding a second one.
                httpRequestMessage.Headers[HttpRequestHeader.Authorization] = "Basic " + authToken;
                // No correlation state is returned because AfterReceiveReply does nothing with it.
                return null;
            }
        }
        /// <summary>
        /// Endpoint behavior whose only effect is registering the inspector on the client runtime;
        /// the dispatch, validation and binding-parameter hooks are empty.
        /// </summary>
        public class BasicAuthEndpointBehavior : IEndpointBehavior
        {
            readonly string _username;
            readonly string _password;
            public BasicAuthEndpointBehavior(string username, string password)
            {
                _username = username ?? throw new ArgumentNullException("username");
                _password = password ?? throw new ArgumentNullException("password");
            }

            public void ApplyClientBehavior(ServiceEndpoint endpoint, ClientRuntime clientRuntime)
            {
                // This runs when the channel is built, so the behavior must already be in the
                // endpoint's behaviors before the client opens or makes its first call.
                clientRuntime.MessageInspectors.Add(new BasicAuthHeaderMessageInspector(_username, _password));
            }

            public void ApplyDispatchBehavior(ServiceEndpoint endpoint, EndpointDispatcher endpointDispatcher)
            {
            }

            public void Validate(ServiceEndpoint endpoint)
            {
            }

            public void AddBindingParameters(ServiceEndpoint endpoint, BindingParameterCollection bindingParameters)
            {
            }
        }
        /// <summary>
        /// The encoding element is added before the transport because a custom binding expects the
        /// transport as its last element.
        /// </summary>
        public static CIKOnlineUpdaterServiceClient CreateClientWithBasicAuth(string username, string password, string url)
        {
            CustomBinding binding = new CustomBinding();
            TextMessageEncodingBindingElement encodingElement = new TextMessageEncodingBindingElement();
            encodingElement.MessageVersion = MessageVersion.Soap12WSAddressing10;
            encodingElement.WriteEncoding = Encoding.UTF8;
            // These quotas limit incoming XML to 32 nesting levels, 8192 characters per string and
            // 16384 array items; a reply that exceeds them fails while it is being read.
            XmlDictionaryReaderQuotas QuotasRead = new XmlDictionaryReaderQuotas()
            {
                MaxDepth = 32,
                MaxStringContentLength = 8192,
                MaxArrayLength = 16384,
                MaxBytesPerRead = 4096,
                MaxNameTableCharCount = 16384
            };
            encodingElement.ReaderQuotas = QuotasRead;
            binding.Elements.Add(encodingElement);
            if (url.ToLower().StartsWith("https"))
            {
                // In buffered mode the whole reply is held in memory, so replies larger than 65536
                // bytes are rejected.
                HttpsTransportBindingElement transport = new HttpsTransportBindingElement()
                {
                    AllowCookies = false,
                    BypassProxyOnLocal = false,
                    HostNameComparisonMode = HostNameComparisonMode.StrongWildcard,
                    MaxBufferSize = 65536,
                    MaxBufferPoolSize = 524288,
                    MaxReceivedMessageSize = 65536,
                    TransferMode = TransferMode.Buffered,
                    UseDefaultWebProxy = true
                };
                binding.Elements.Add(transport);
            }
            else
            {
                HttpTransportBindingElement transport = new HttpTransportBindingElement()
                {
                    AllowCookies = false,
                    BypassProxyOnLocal = false,
                    HostNameComparisonMode = HostNameComparisonMode.StrongWildcard,
                    MaxBufferSize = 65536,
                    MaxBufferPoolSize = 524288,
                    MaxReceivedMessageSize = 65536,
                    TransferMode = TransferMode.Buffered,
                    UseDefaultWebProxy = true
                };
                binding.Elements.Add(transport);
            }
            EndpointAddress address = new EndpointAddress(url);
            // The collection initializer puts the behavior on the endpoint before the client
            // object is handed out, so it applies from the first call on.
            return new CIKOnlineUpdaterServiceClient(binding, address)
            {
                Endpoint = { EndpointBehaviors = { new BasicAuthEndpointBehavior(username, password) } }
            };
        }
        /// <summary>
        /// Returns null when createBejelentkezesiAdatok yields no login data, and callers must
        /// check for that.
        /// </summary>
        public static CIKOnlineUpdaterServiceClient GetClient()
        {
            CIKOnlineUpdaterServiceClient client = null;
            BejelentkezesiAdatok bejelentkezesiAdatok = BejelentkezesiAdatok.createBejelentkezesiAdatok();
            if (bejelentkezesiAdatok != null)
                client = CreateClientWithBasicAuth(bejelentkezesiAdatok.FelhasznaloNev,
                bejelentkezesiAdatok.Jelszo, GlobalConfigParameters.WebserviceUrl);
            return client;    
        }
        /// <summary>
        /// CallerNode joins the desktop id and the machine name with "@". Every call creates three
        /// new GUIDs, so no two headers built here share identifiers.
        /// </summary>
        public static RequestHeaderType GetRequestHeader()
        {
            return new RequestHeaderType()
            {
                CallerNode = DesktopIdManager.GetDesktopId() + "@" + Environment.MachineName,
                CallerSystem = "DCIK",
                MessageFlowId = Guid.NewGuid().ToString(),
                MessageId = Guid.NewGuid().ToString(),
                OSBCorrelationId = Guid.NewGuid().ToString(),
                Timeout = 900000//15 perc
            };
        }

        public CikUpdaterServiceBroker()
        {
        }
    }
}
