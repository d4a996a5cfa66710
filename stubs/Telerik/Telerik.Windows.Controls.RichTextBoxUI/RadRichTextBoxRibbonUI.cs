// Stand-in for Telerik.Windows.Controls.RichTextBoxUI.RadRichTextBoxRibbonUI: the editing ribbon above a rich text box;
// its DataContext is bound in XAML. The stand-in shows no commands.
using System.Windows.Controls;

namespace Telerik.Windows.Controls.RichTextBoxUI
{
    public class RadRichTextBoxRibbonUI : ContentControl
    {
    }
}
