/*
 * Declares a callback receiving dialog parameters of type T, limited to DialogParameters and its
 * subclasses.
 */
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    internal delegate void DialogCallback<T>(T parameters) where T : DialogParameters;
}
