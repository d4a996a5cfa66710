using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    /// <summary>
    /// Fájldialógus paraméterek.
    /// </summary>
    /// <seealso cref="Telerik.Windows.Controls.DialogParameters" />
    public abstract class FileDialogParameters : DialogParameters
    {
        /// <summary>
        /// Kiterjesztés
        /// </summary>
        /// <value>
        /// A kiterjesztés nélkül.
        /// </value>
        public string DefaultExtension { get; set; }
        /// <summary>
        /// Fájlok szűrése.
        /// </summary>
        /// <value>
        /// Csak a megadott feltételhez illő fájlok jelenítődnek meg.
        /// </value>
        public string Filter { get; set; }
        /// <summary>
        /// Fájl útvonal és név.
        /// </summary>
        /// <value>
        /// A fájl elérési útvonala, beleértve az azonosító nevet és a kiterjesztést is.
        /// </value>
        public string FileName { get; set; }
        /// <summary>
        /// Címke mező.
        /// </summary>
        /// <value>
        /// A dialógus ablak felső részén lévő szöveg.
        /// </value>
        public string DialogTitle { get; set; }
        /// <summary>
        /// Választ megerősítése.
        /// </summary>
        public bool SelectionConfirmed { get; set; }
        /// <summary>
        /// Tulajdonságok beállítása.
        /// </summary>
        protected FileDialogParameters() : base()
        {
        }
    }
}
