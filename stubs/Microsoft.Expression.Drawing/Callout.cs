// Stand-in for Microsoft.Expression.Controls.Callout (xmlns "http://schemas.microsoft.com/expression/2010/drawing"):
// a plain content control, so that LoginWindow.xaml compiles; it draws no callout shape.
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.microsoft.com/expression/2010/drawing", "Microsoft.Expression.Controls")]

namespace Microsoft.Expression.Controls
{
    public class Callout : ContentControl
    {
    }
}
