/*
 * Creates the resource manager for the embedded "Cimiratkitolto.Gui.TelerikStr" resources of this
 * assembly on first use, and holds a culture that callers may set.
 */
namespace Cimiratkitolto.Gui {
    
    
    /// <summary>
    ///   The resource plumbing of TelerikStr (the texts that LoginViewModel hands to Telerik's LocalizationManager).
    /// </summary>
    internal partial class TelerikStr {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        /// <summary>
        /// Starts as null until a caller assigns Culture. This class only stores the value.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                // The manager is built only on the first read. Later reads return that same
                // instance.
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("Cimiratkitolto.Gui.TelerikStr", typeof(TelerikStr).Assembly);
                }
                return resourceMan;
            }
        }
        
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
    }
}
