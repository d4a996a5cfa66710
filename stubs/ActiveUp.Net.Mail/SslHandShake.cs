// Stand-in for ActiveUp.Net.Security.SslHandShake: the host and the certificate callbacks of a TLS handshake.
using System.Net.Security;

namespace ActiveUp.Net.Security
{
    public class SslHandShake
    {
        public SslHandShake(string hostName)
        {
            HostName = hostName;
        }

        public string HostName { get; private set; }

        public RemoteCertificateValidationCallback ServerCertificateValidationCallback { get; set; }

        public LocalCertificateSelectionCallback ClientCertificateSelectionCallback { get; set; }
    }
}
