/*
 * Wraps a typed set of Telerik dialog parameters, set once in the constructor and read-only to
 * code outside the class.
 */
using System.Windows;
using System.Windows.Forms;
using Cimiratkitolto.Gui.View;
using Cimiratkitolto.Gui.ViewModel;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    #region dialogeventargs

    class DialogEventArgs<T> where T : DialogParameters
    {
        public DialogEventArgs(T parameters)
        {
            Parameters = parameters;
        }

        public T Parameters { get; private set; }
    }
    #endregion
}
