/*
 * A lazily created single instance that resolves UI strings through WPFLocalizeExtension from the
 * Strings resource of a named assembly. When the lookup gives null or empty, the key itself is
 * returned.
 */
using System.Windows;
using System.Globalization;

using WPFLocalizeExtension.Extensions;

namespace Cimiratkitolto.Logic.Common
{
  /// <summary>
  /// UI-on megjelenő stringek lokalizálásához
  /// </summary>
  public class Lokalizacio
  {
    private static Lokalizacio _instance;
    private string Cimiratkitolto_exe_Assembly_Name;
    private Lokalizacio()
    {
      // The assembly name defaults to Cimiratkitolto, and a later SetResourceAssemblyName call
      // changes it for all following lookups.
      this.SetResourceAssemblyName("Cimiratkitolto");
    }

    public static Lokalizacio Instance
    {
      get
      {
        if (_instance == null)
          _instance = new Lokalizacio();

        return _instance;
      }
    }

    /// <summary>
    /// one time call
    /// </summary>
    public void SetResourceAssemblyName(string AssemblyAmibenAResourceVan)
    {
      Cimiratkitolto_exe_Assembly_Name = AssemblyAmibenAResourceVan;
    }

    public string GetUIString(string key)
    {
      string result;
      // The key is built as assembly:Strings:key, such as "Cimiratkitolto:Strings:Mentes". The
      // overload below differs only in resolving for a given culture.
      LocExtension locExtension = new LocExtension(string.Format("{0}:Strings:{1}", Cimiratkitolto_exe_Assembly_Name, key));
      locExtension.ResolveLocalizedValue(out result);
      if (string.IsNullOrEmpty(result))
        return key;
      return result;
    }

    public string GetUIString(string key, CultureInfo culture)
    {
      string result;
      LocExtension locExtension = new LocExtension(string.Format("{0}:Strings:{1}", Cimiratkitolto_exe_Assembly_Name, key));
      locExtension.ResolveLocalizedValue(out result, culture);
      if (string.IsNullOrEmpty(result))
        return key;
      return result;
    }

    /// <summary>
    /// Forces the hu-HU culture regardless of the current UI culture.
    /// </summary>
    public string GetUIStringMagyar(string key)
    {
      CultureInfo cinfo = CultureInfo.GetCultureInfo("hu-HU");
      return GetUIString(key, cinfo);
    }
  }
}
