namespace Cimiratkitolto.Logic.PdfTools {
    /// <summary>
    ///   Egy erősen típusos erőforrás-osztály lokalizált karakterláncok lekérdezésére stb.
    /// </summary>
    // Ezt az osztályt a ResGen vagy a Visual Studio automatikusan létrehozta a(z) StronglyTypedResourceBuilder
    // osztály használatával.
    // Tag hozzáadásához vagy eltávolításához szerkessze a .ResX fájlt, majd futtassa újra a ResGen parancsot
    // a /str kapcsolóval, vagy építse újra a VS-projektet.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class XmlTemplates {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal XmlTemplates() {
        }
        
        /// <summary>
        ///   Visszaadja az osztály által használt gyorsítótárazott ResourceManager-példányt.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Cimiratkitolto.Logic.PdfTools.XmlTemplates", typeof(XmlTemplates).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Erőforrás-karakterlánc fordítása az aktuális szálhoz rendelt aktuális szál 
        /// számára.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   A(z) Arial (AHTIJL+ArialMT) nevű, byte típusú lokalizált erőforrást keresi.
        /// </summary>
        public static byte[] arial {
            get {
                object obj = ResourceManager.GetObject("arial", resourceCulture);
                return ((byte[])(obj));
            }
        }
        
        /// <summary>
        ///   A(z) Arial (KEXMCK+Arial-BoldMT) nevű, byte típusú lokalizált erőforrást keresi.
        /// </summary>
        public static byte[] arialbd {
            get {
                object obj = ResourceManager.GetObject("arialbd", resourceCulture);
                return ((byte[])(obj));
            }
        }
        
        /// <summary>
        ///   A(z) Arial (EFCJEG+Arial-BoldItalicMT) nevű, byte típusú lokalizált erőforrást keresi.
        /// </summary>
        public static byte[] arialbi {
            get {
                object obj = ResourceManager.GetObject("arialbi", resourceCulture);
                return ((byte[])(obj));
            }
        }
        
        /// <summary>
        ///   A(z) Arial (CSBIFK+Arial-ItalicMT) nevű, byte típusú lokalizált erőforrást keresi.
        /// </summary>
        public static byte[] ariali {
            get {
                object obj = ResourceManager.GetObject("ariali", resourceCulture);
                return ((byte[])(obj));
            }
        }
        
        /// <summary>
        ///   A CimiratEuropaPlusszCsomag nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string CimiratEuropaPlusszCsomag {
            get {
                return ResourceManager.GetString("CimiratEuropaPlusszCsomag", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A CimiratNemzetkoziEMS nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string CimiratNemzetkoziEMS {
            get {
                return ResourceManager.GetString("CimiratNemzetkoziEMS", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A CimiratNemzetkoziTalvotor nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string CimiratNemzetkoziTalvotor {
            get {
                return ResourceManager.GetString("CimiratNemzetkoziTalvotor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A CimiratNemzetkoziPostacsomag nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string CimiratNemzetkoziPostacsomag {
            get {
                return ResourceManager.GetString("CimiratNemzetkoziPostacsomag", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A CimiratNetCsomag nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string CimiratNetCsomag {
            get {
                return ResourceManager.GetString("CimiratNetCsomag", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A CimiratUzletiCsomagEtikettEgymasAlatt nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string CimiratUzletiCsomagEtikettEgymasAlatt {
            get {
                return ResourceManager.GetString("CimiratUzletiCsomagEtikettEgymasAlatt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A CimiratUzletiCsomagInverz nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string CimiratUzletiCsomagInverz {
            get {
                return ResourceManager.GetString("CimiratUzletiCsomagInverz", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A CimiratUzletiCsomagInverzEgyedi nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string CimiratUzletiCsomagInverzEgyedi {
            get {
                return ResourceManager.GetString("CimiratUzletiCsomagInverzEgyedi", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A CimiratUzletiCsomagNormal nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string CimiratUzletiCsomagNormal {
            get {
                return ResourceManager.GetString("CimiratUzletiCsomagNormal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A JegyzekNyomtatvany nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string JegyzekNyomtatvany {
            get {
                return ResourceManager.GetString("JegyzekNyomtatvany", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A JegyzekOsszesitoNyomtatvany nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string JegyzekOsszesitoNyomtatvany {
            get {
                return ResourceManager.GetString("JegyzekOsszesitoNyomtatvany", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A NemzetkoziCimiratReszletezoPotlap nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string NemzetkoziCimiratReszletezoPotlap {
            get {
                return ResourceManager.GetString("NemzetkoziCimiratReszletezoPotlap", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A NemzetkoziJegyzekNyomtatvany nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string NemzetkoziJegyzekNyomtatvany {
            get {
                return ResourceManager.GetString("NemzetkoziJegyzekNyomtatvany", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A RaklaposJegyzekNyomtatvany nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string RaklaposJegyzekNyomtatvany {
            get {
                return ResourceManager.GetString("RaklaposJegyzekNyomtatvany", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A Tertiveveny nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string Tertiveveny {
            get {
                return ResourceManager.GetString("Tertiveveny", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A Tertiveveny_config nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string Tertiveveny_config {
            get {
                return ResourceManager.GetString("Tertiveveny_config", resourceCulture);
            }
        }
        
        /// <summary>
        ///   A Teszt nevű lokalizált karakterláncot keresi.
        /// </summary>
        public static string Teszt {
            get {
                return ResourceManager.GetString("Teszt", resourceCulture);
            }
        }
    }
}
