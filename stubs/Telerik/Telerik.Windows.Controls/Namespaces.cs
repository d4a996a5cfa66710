// Stand-in namespaces of Telerik.Windows.Controls that the GUI imports but uses nothing from. A namespace exists in an
// assembly only through a type, so each holds an empty internal one.
namespace Telerik.Windows.Controls.Navigation
{
    internal static class NamespaceMarker
    {
    }
}

namespace Telerik.Windows.Controls.Docking
{
    internal static class NamespaceMarker
    {
    }
}

namespace Telerik.Windows.Controls.ChartView
{
    internal static class NamespaceMarker
    {
    }
}
