/*
 * Code-behind for this settings user control; the constructor only builds the XAML-defined
 * content. Its layout and bindings therefore come from the markup and its DataContext, not from
 * code here.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Microsoft.Win32;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Documents.FormatProviders.Html;

namespace Cimiratkitolto.Gui.View.Beallitasok
{
    /// <summary>
    /// Interaction logic for ucTajekoztatoEmailBellitas.xaml
    /// </summary>
    public partial class ucTajekoztatoEmailBellitas : UserControl
    {
        public ucTajekoztatoEmailBellitas()
        {
            InitializeComponent();
        }
    }
}
