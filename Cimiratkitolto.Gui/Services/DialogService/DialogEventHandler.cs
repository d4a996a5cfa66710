/*
 * Declares a generic event handler whose DialogEventArgs carry parameters of type T.
 */
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    internal delegate void DialogEventHandler<T>(object sender, DialogEventArgs<T> e) where T : DialogParameters;
}
