/*
 * Code-behind that only loads the XAML layout, with no event handlers or state.
 */
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucUgyfelFajlBetoltes.xaml
    /// </summary>
    public partial class ucUgyfelFajlBetoltes : UserControl
    {
        public ucUgyfelFajlBetoltes()
        {
            InitializeComponent();
        }

    }
}
