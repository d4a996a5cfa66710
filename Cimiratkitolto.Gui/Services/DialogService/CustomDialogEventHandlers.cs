/*
 * Declares two handler signatures sharing CustomDialogEventArgs, one for dialogs and one for
 * windows.
 */
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    delegate void CustomDialogEventHandler(object sender, CustomDialogEventArgs e);
    delegate void CustomWindowEventHandler(object sender, CustomDialogEventArgs e);
}
