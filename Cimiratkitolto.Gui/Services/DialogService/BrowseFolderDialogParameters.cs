/*
 * Carries a folder path and a flag for whether the selection was confirmed.
 */
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    class BrowseFolderDialogParameters : DialogParameters
    {
        public bool SelectionConfirmed { get; set; }
        public string Path { get; set; }
    }
}
