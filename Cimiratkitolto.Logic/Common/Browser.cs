/*
 * Opens a URL with the system's default handler through Process.Start, including tracking links
 * built from an identifier.
 */
using System.Diagnostics;

namespace Cimiratkitolto.Logic.Common
{
  public class Browser
  {

    public void Open(string url)
    {
      Process.Start(new ProcessStartInfo(url));
    }

    public void OpenNyomkovetesLink(string azonosito)
    {
      var url = BeallitasokManager.NyomkovetesURL(azonosito);
      Open(url);
    }
  }
}
