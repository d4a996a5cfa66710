/*
 * Code-behind for a settings user control whose constructor only loads the XAML-defined layout; no
 * further logic lives here.
 */
using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Gui.Controls;

namespace Cimiratkitolto.Gui.View.Beallitasok
{
    /// <summary>
    /// Interaction logic for ucEFJKuldesBeallitas.xaml
    /// </summary>
    public partial class ucEFJKuldesBeallitas : UserControl
    {
        public ucEFJKuldesBeallitas()
        {
            InitializeComponent();
        }
    }
}
