/*
 * Static settings for database access: a debug switch, the local database path, where the email
 * config files are found, and the factories that build contexts. Each context factory is created
 * on first use unless a setter has already supplied one. createGlobal and createLocal ask a
 * factory for a context and wrap it in a new DbContextHandle on every call. The local connection
 * string is built from LocalDbFileName the first time it is read and cached after that, so
 * LocalDbFileName must be set before that first read.
 */
using Cimiratkitolto.Model;
using System.IO;
using System.Linq;

namespace Cimiratkitolto.DataRepository
{
   public static class Config
    {
        public static class Database
        {
            public static bool IsDebug => false;

            public static bool LogChangesDuringSave
            {
                // IsDebug is fixed to false, so this getter returns false whatever was stored; the
                // stored value only counts if IsDebug changes.
                get => IsDebug && _LogChangesDuringSave;

                set => _LogChangesDuringSave = value;
            }

            private static bool _LogChangesDuringSave = IsDebug;

            public static string LocalDbFileName { get; set; }

            private static string localDbConnectionString;

            public static string LocalDbConnectionString
            {
                get
                {
                    if (string.IsNullOrEmpty(localDbConnectionString))
                    {
                        // Keeps only the last backslash-separated part of LocalDbFileName, e.g.
                        // C:\Data\posta.db gives |DataDirectory|\adatbazisok\posta.db; a null
                        // LocalDbFileName throws here.
                        localDbConnectionString = $@"|DataDirectory|\adatbazisok\{LocalDbFileName.Split('\\').Last()}"; 
                        
                    }
 
                    return localDbConnectionString;
                }
            }

            private static IDbContextFactory _localFactory;
            public static IDbContextFactory LocalContextFactory
            {
                // The getter is private, so only createLocal reads it; the setter lets another
                // factory replace the default before it is next used.
                private get { return _localFactory ?? (_localFactory = new LocalContextFactory()); }
                set { _localFactory = value; }
            }

            private static IDbContextFactory _globalFactory;
            public static IDbContextFactory GlobalContextFactory
            {
                private get { return _globalFactory ?? (_globalFactory = new GlobalContextFactory()); }
                set { _globalFactory = value; }
            }

            public static string EmailConfigPath
            {
                get
                {
                    // Looks in the install folder first, then a fixed temp folder, and returns an
                    // empty string when neither file exists; File.Exists runs again on every read.
                    var result = Path.Combine(Infrastructure.ApplicationInstallPath, "EmailConfig.xml");

                    if (File.Exists(result))
                    {
                        return result;
                    }

                    result = @"c:\Temp\EmailConfig.xml";
                    if (File.Exists(result))
                    {
                        return result;
                    }

                    return "";
                }
            }

            public static string NemzetkoziEmailConfigPath
            {
                get
                {
                    var result = Path.Combine(Infrastructure.ApplicationInstallPath, "NemzetkoziEmailConfig.xml");

                    if (File.Exists(result))
                    {
                        return result;
                    }

                    result = @"c:\Temp\NemzetkoziEmailConfig.xml";
                    if (File.Exists(result))
                    {
                        return result;
                    }

                    return "";
                }
            }

            public static IGlobalDbContextHandle createGlobal()
            {
                var ctx = GlobalContextFactory.CreateContext(string.Empty);
                var handle = new DbContextHandle(ctx);
                return handle;
            }

            public static ILocalDbContextHandle createLocal(string pFileName = null)
            {
                // A non-empty pFileName takes precedence over the cached connection string; null
                // or empty falls back to it.
                var ctx = LocalContextFactory.CreateContext(!string.IsNullOrEmpty(pFileName) ? pFileName : LocalDbConnectionString);
                var handle = new DbContextHandle(ctx);
                return handle;
            }
        }
    }
}
