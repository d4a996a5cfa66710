/*
 * Reads application settings lazily from appSettings and caches each one in a static field, so the
 * configuration is read on first access rather than at startup.
 */
using System.Configuration;

namespace Cimiratkitolto.Logic.Common
{
  public class GlobalConfigParameters
  {

    /// <summary>
    /// -1 marks the value as not yet read, and any value below zero makes the getter read the
    /// configuration again.
    /// </summary>
    private static int _RagszamTartomanyLekerdezesLimitSzazalek = -1;
    public static int RagszamTartomanyLekerdezesLimitSzazalek
    {
      get
      {
        if (_RagszamTartomanyLekerdezesLimitSzazalek < 0)
        {
          string res = ConfigurationManager.AppSettings["RagszamTartomanyLekerdezesLimitSzazalek"];
          // A missing, empty or non-integer setting falls back to 10; a failed TryParse writes 0
          // into the field before that overwrite.
          if (string.IsNullOrEmpty(res) || !int.TryParse(res, out _RagszamTartomanyLekerdezesLimitSzazalek))
            _RagszamTartomanyLekerdezesLimitSzazalek = 10;
        }

        return _RagszamTartomanyLekerdezesLimitSzazalek;
      }
      // The setter keeps only values from 0 to 100, so 150 or -3 stores 10.
      set { _RagszamTartomanyLekerdezesLimitSzazalek = (value >= 0 && value <= 100) ? value : 10; }
    }

    private static string _WebserviceAuthUsername = string.Empty;
    public static string WebserviceAuthUsername {
      get {
        // An empty cache sends the lookup back to the configuration, so a missing or empty setting
        // is read again on every access and returns an empty string.
        if (string.IsNullOrEmpty(_WebserviceAuthUsername)) {
          string res = ConfigurationManager.AppSettings["WebserviceAuthUsername"];
          _WebserviceAuthUsername = string.IsNullOrEmpty(res) ? "" : res;
        }

        return _WebserviceAuthUsername;
      }
    }

    private static string _WebserviceAuthPassword = string.Empty;
    public static string WebserviceAuthPassword
    {
      get
      {
        if (string.IsNullOrEmpty(_WebserviceAuthPassword))
        {
          string res = ConfigurationManager.AppSettings["WebserviceAuthPassword"];
          _WebserviceAuthPassword = string.IsNullOrEmpty(res) ? "" : res;
        }

        return _WebserviceAuthPassword;
      }
    }

    private static string _WebserviceUrl = string.Empty;
    public static string WebserviceUrl
    {
      get
      {
        if (string.IsNullOrEmpty(_WebserviceUrl))
        {
          string res = ConfigurationManager.AppSettings["WebserviceUrl"];
          _WebserviceUrl = string.IsNullOrEmpty(res) ? "" : res;
        }

        return _WebserviceUrl;
      }
    }
  }
}
