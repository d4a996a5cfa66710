/*
 * Code-behind for the email settings user control; its constructor only builds the XAML content
 * and adds no further logic.
 */
using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Gui.Controls;

namespace Cimiratkitolto.Gui.View.Beallitasok
{
    /// <summary>
    /// Interaction logic for ucBeallitasokEmail.xaml
    /// </summary>
    public partial class ucBeallitasokEmail : UserControl
    {
        public ucBeallitasokEmail()
        {
            InitializeComponent();
        }
    }
}
