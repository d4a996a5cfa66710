using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui
{
    /// <summary>
    /// The error window (global exception handler, failed archiving): shows its HibaWindowViewModel's
    /// current view, the error message or the error report form.
    /// </summary>
    public partial class HibaWindow : RadWindow
    {
        public HibaWindow()
        {
            InitializeComponent();
        }
    }
}
