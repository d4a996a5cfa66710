using System;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    /// <summary>
    /// Fájl megnyitása dialogus ablak paraméterei.
    /// </summary>
    public class OpenFileDialogParameters : FileDialogParameters
    {
        /// <summary>
        /// A dialógus által visszaadott listát tartalmazó vektor.
        /// </summary>
        /// <value>
        /// The file list as String[].
        /// </value>
        public string[] FileNames { get; set; }
        /// <summary>
        /// Több fájl egyidejű megnyitásának lehetősége.
        /// </summary>
        /// <value>
        /// Több fájl egyidejű ki(á)választásának engedélye.
        /// </value>
        public bool MultiSelect { get; set; }

        /// <summary>
        /// Creates a new instance of the <see cref="OpenFileDialogParameters"/> class.
        /// </summary>
        public OpenFileDialogParameters() : base()
        {
        }
    }
}
