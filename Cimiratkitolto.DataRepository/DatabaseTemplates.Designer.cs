namespace Cimiratkitolto.DataRepository {
    using System;
    
    
    /// <summary>
    ///   A nyelvileg erősen típusos erőforrás-osztály, különféle karakterláncok keresésére és ezekbe való visszatérésre stb.
    /// </summary>
    // Az ez osztály az StronglyTypedResourceBuilder által a ResGen
    // osztály Create vagy Edit funkcióján keresztül generálva lett a
    // Debug tulajdonság értéke = False..
    // Az osztály módosításához vagy törléséhez vagy az ResX fájl szerkesztése, és újra a ResGen
    // a -str kapcsolóval itt újrageneráltatni, vagy a projektet újra kell építeni.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class DatabaseTemplates {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal DatabaseTemplates() {
        }
        
        /// <summary>
        ///   Visszaadja a gyorsítótárazott ResourceManager példányt, amelyet ez az osztály használ.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Cimiratkitolto.DataRepository.DatabaseTemplates", typeof(DatabaseTemplates).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Felülírja a gyorsítótárazott CurrentUICulture tulajdonságot az erre az erőforrás-osztályra
        ///   hivatkozó összes erőforrás aktuális szál számára.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///  adatbázis archíváló sablon
        /// </summary>
        internal static byte[] ArchiveTemplate {
            get {
                object obj = ResourceManager.GetObject("ArchiveTemplate", resourceCulture);
                return ((byte[])(obj));
            }
        }
        
        /// <summary>
        ///   Keres egy (Byte[] típusú) erőforrást keres.
        /// </summary>
        internal static byte[] GlobalDatabaseTemplate {
            get {
                object obj = ResourceManager.GetObject("GlobalDatabaseTemplate", resourceCulture);
                return ((byte[])(obj));
            }
        }
        
        /// <summary>
        ///   Keres egy (Byte[] típusú) erőforrást keres.
        /// </summary>
        internal static byte[] LocalDatabaseTemplate {
            get {
                object obj = ResourceManager.GetObject("LocalDatabaseTemplate", resourceCulture);
                return ((byte[])(obj));
            }
        }
    }
}
