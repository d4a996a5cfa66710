// Tests of the update web service's replacement (stubs/UpdateService), started here on a free loopback port and called
// with a WCF client over the Logic's binding (SOAP 1.2 + WS-Addressing 1.0, Basic auth header from a message inspector).
// TEMPORARY: the contract below is a minimal copy of the Logic's (CIKOnlineUpdater0.cs, Reference.cs) because 002 does not
// compile yet; when it does, these tests go through UpdateManager, ActivationCodeManager and EFJUploadManager instead.
using System;
using System.IO;
using System.Net;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;
using System.Text;
using System.Xml.Serialization;
using Xunit;

namespace Cimiratkitolto.Tests.UpdateService
{
    public class UpdateServiceTests
    {
        private const string A = "http://tempuri.org/CIKOnlineUpdaterService/";
        private const string P = "http://posta.hu/BRITEVIACikOnlineUpdater";
        private const string D = "http://schemas.datacontract.org/2004/07/CIKOnlineUpdater";

        [ServiceContract(Namespace = "http://updater.example/BRITEVIACikOnlineUpdater")]
        public interface IUpdater
        {
            [OperationContract(Action = A + "UpdateTorzs", ReplyAction = A + "UpdateTorzsResponse"), XmlSerializerFormat]
            TorzsReply UpdateTorzs(TorzsCall call);
            [OperationContract(Action = A + "getTeljesTorzs", ReplyAction = A + "getTeljesTorzsResponse"), XmlSerializerFormat]
            TeljesReply getTeljesTorzs(TeljesCall call);
            [OperationContract(Action = A + "genericUpdaterFunction", ReplyAction = A + "genericUpdaterFunctionResponse"), XmlSerializerFormat]
            GenericReply genericUpdaterFunction(GenericCall call);
        }

        [XmlType(Namespace = D)]
        public class Req { public string SAPVevoKod; public DateTime UtolsoFrissitesDatuma; public string GenericRequestData, GenericRequestParam, GenericRequestSyncTag; public int GenericRequestType; }
        [XmlType(Namespace = D)]
        public class Res { public string ResponseType, TaskId, URL, GenericResponseData, GenericResponseParam, GenericResponseSyncTag; public int GenericResponseType; }
        [XmlType(AnonymousType = true, Namespace = P)] public class In { public Req xoRequest; }
        [XmlType(AnonymousType = true, Namespace = P)] public class TorzsOut { public Res UpdateTorzsResult; }
        [XmlType(AnonymousType = true, Namespace = P)] public class TeljesOut { public Res getTeljesTorzsResult; }
        [XmlType(AnonymousType = true, Namespace = P)] public class GenericOut { public Res genericUpdaterFunctionResult; }
        [MessageContract(IsWrapped = false)] public class TorzsCall { [MessageBodyMember(Namespace = P)] public In UpdateTorzs; }
        [MessageContract(IsWrapped = false)] public class TorzsReply { [MessageBodyMember(Namespace = P)] public TorzsOut UpdateTorzsResponse; }
        [MessageContract(IsWrapped = false)] public class TeljesCall { [MessageBodyMember(Namespace = P)] public In getTeljesTorzs; }
        [MessageContract(IsWrapped = false)] public class TeljesReply { [MessageBodyMember(Namespace = P)] public TeljesOut getTeljesTorzsResponse; }
        [MessageContract(IsWrapped = false)] public class GenericCall { [MessageBodyMember(Namespace = P)] public In genericUpdaterFunction; }
        [MessageContract(IsWrapped = false)] public class GenericReply { [MessageBodyMember(Namespace = P)] public GenericOut genericUpdaterFunctionResponse; }

        private class BasicAuth : IClientMessageInspector, IEndpointBehavior
        {
            public string Token;
            public object BeforeSendRequest(ref Message request, IClientChannel channel)
            {
                var http = new HttpRequestMessageProperty();
                http.Headers[HttpRequestHeader.Authorization] = "Basic " + Token;
                request.Properties[HttpRequestMessageProperty.Name] = http;
                return null;
            }
            public void AfterReceiveReply(ref Message reply, object correlationState) { }
            public void ApplyClientBehavior(ServiceEndpoint endpoint, ClientRuntime clientRuntime) { clientRuntime.MessageInspectors.Add(this); }
            public void AddBindingParameters(ServiceEndpoint endpoint, BindingParameterCollection bindingParameters) { }
            public void ApplyDispatchBehavior(ServiceEndpoint endpoint, EndpointDispatcher endpointDispatcher) { }
            public void Validate(ServiceEndpoint endpoint) { }
        }

        private static IUpdater Client(int port, string password)
        {
            var binding = new CustomBinding(
                new TextMessageEncodingBindingElement(MessageVersion.Soap12WSAddressing10, Encoding.UTF8),
                new HttpTransportBindingElement());
            var factory = new ChannelFactory<IUpdater>(binding, new EndpointAddress("http://127.0.0.1:" + port + "/"));
            factory.Endpoint.EndpointBehaviors.Add(new BasicAuth { Token = Convert.ToBase64String(Encoding.Default.GetBytes("user:" + password)) });
            return factory.CreateChannel();
        }

        private static string Folder(string name)
        {
            var folder = Path.Combine(Path.GetTempPath(), name + "-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(folder, "torzs"));
            return folder;
        }

        [Fact]
        public void TorzsIsOfferedWithItsKeyAndDownloadedOnlyWithTheRightPassword()
        {
            var folder = Folder("upd");
            File.WriteAllText(Path.Combine(folder, "torzs", "CIK_42_AK_1.ugyfelfajl"), "adat");
            File.WriteAllText(Path.Combine(folder, "torzs", "CIK_42_AK_1.ugyfelfajl.ckk"), "kulcs");
            using (var server = new global::UpdateService.UpdateServer(0, folder, Path.Combine(folder, "efj"), "user", "pw"))
            {
                server.Start();
                var client = Client(server.Port, "pw");
                var offer = client.UpdateTorzs(new TorzsCall { UpdateTorzs = new In { xoRequest = new Req { SAPVevoKod = "42", UtolsoFrissitesDatuma = DateTime.Now.AddDays(-1) } } }).UpdateTorzsResponse.UpdateTorzsResult;
                var stale = client.UpdateTorzs(new TorzsCall { UpdateTorzs = new In { xoRequest = new Req { SAPVevoKod = "42", UtolsoFrissitesDatuma = DateTime.Now.AddDays(1) } } }).UpdateTorzsResponse.UpdateTorzsResult;
                var key = client.genericUpdaterFunction(new GenericCall { genericUpdaterFunction = new In { xoRequest = new Req { GenericRequestType = 1, GenericRequestData = offer.TaskId } } }).genericUpdaterFunctionResponse.genericUpdaterFunctionResult;

                Assert.Equal("YesPlease", offer.ResponseType);
                Assert.Equal("DoNothing", stale.ResponseType);
                Assert.Equal(1, key.GenericResponseType);
                Assert.Equal("kulcs", key.GenericResponseData);
                Assert.Equal("adat", new WebClient { Credentials = new NetworkCredential("user", "pw") }.DownloadString(offer.URL));
                var refused = Assert.Throws<WebException>(() => new WebClient { Credentials = new NetworkCredential("user", "rossz") }.DownloadString(offer.URL));
                Assert.Equal(HttpStatusCode.Unauthorized, ((HttpWebResponse)refused.Response).StatusCode);
                Assert.ThrowsAny<Exception>(() => Client(server.Port, "rossz").UpdateTorzs(new TorzsCall { UpdateTorzs = new In { xoRequest = new Req() } }));
            }
        }

        [Fact]
        public void ActivationGateAlwaysRefuses()
        {
            var folder = Folder("upd");
            File.WriteAllText(Path.Combine(folder, "torzs", "CIK_42_AK_1.ugyfelfajl"), "adat");
            using (var server = new global::UpdateService.UpdateServer(0, folder, Path.Combine(folder, "efj"), "user", "pw"))
            {
                server.Start();
                var answer = Client(server.Port, "pw").getTeljesTorzs(new TeljesCall { getTeljesTorzs = new In { xoRequest = new Req { SAPVevoKod = "42" } } });
                Assert.Equal("DoNothing", answer.getTeljesTorzsResponse.getTeljesTorzsResult.ResponseType);
            }
        }

        [Fact]
        public void EfjUploadedInFragmentsIsStoredReassembled()
        {
            var folder = Folder("upd");
            var xml = "<efj>" + new string('x', 20000) + "</efj>";
            using (var server = new global::UpdateService.UpdateServer(0, folder, Path.Combine(folder, "efj"), "user", "pw"))
            {
                server.Start();
                var client = Client(server.Port, "pw");
                Func<Req, Res> call = r => { r.GenericRequestType = 3; r.SAPVevoKod = "42"; return client.genericUpdaterFunction(new GenericCall { genericUpdaterFunction = new In { xoRequest = r } }).genericUpdaterFunctionResponse.genericUpdaterFunctionResult; };
                Func<Res, string, int> value = (r, name) => int.Parse(r.GenericResponseParam.Split(new[] { name + "=" }, StringSplitOptions.None)[1].Split(';')[0]);
                var answer = call(new Req { GenericRequestParam = "iTotalLength=" + xml.Length + ";" });
                var fragments = 0;
                while (value(answer, "iNextFragmentSize") > 0)
                {
                    int position = value(answer, "iNextPosition"), size = value(answer, "iNextFragmentSize");
                    answer = call(new Req { GenericRequestSyncTag = answer.GenericResponseSyncTag, GenericRequestData = xml.Substring(position, size),
                        GenericRequestParam = "iTotalLength=" + xml.Length + ";iFragmentSize=" + size + ";iNextPosition=" + position + ";" });
                    fragments++;
                }
                answer = call(new Req { GenericRequestSyncTag = answer.GenericResponseSyncTag, GenericRequestParam = "iTotalLength=" + xml.Length + ";" });

                Assert.True(fragments > 1);
                Assert.Equal(1, value(answer, "iRegistered"));
                Assert.Equal(xml, File.ReadAllText(Assert.Single(Directory.GetFiles(Path.Combine(folder, "efj")))));
            }
        }
    }
}
