/*
 * Save-file dialog parameters that add nothing to FileDialogParameters.
 */
namespace Cimiratkitolto.Gui.Services.DialogService
{
    class SaveFileDialogParameters : FileDialogParameters
    {
        public SaveFileDialogParameters()
        {
        }
    }
}
