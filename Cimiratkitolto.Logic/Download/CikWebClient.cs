/*
 * A WebClient that turns GET requests into HEAD requests while DownloadHeadOnly is set, so a URL
 * can be checked without fetching its body.
 */
using System.Net;

namespace Cimiratkitolto.Logic.Download
{
	public class CikWebClient : WebClient
	{
		public bool DownloadHeadOnly { get; set; }

		protected override WebRequest GetWebRequest(System.Uri address)
		{
			var request = base.GetWebRequest(address);

			if (request is HttpWebRequest && DownloadHeadOnly && request.Method == "GET")
			{
				request.Method = "HEAD";
				// Each HEAD check gives up after 10000 ms (10 s). Full downloads keep the default
				// timeout.
				request.Timeout = 10000;
			}

			return request;
		}
	}
}
