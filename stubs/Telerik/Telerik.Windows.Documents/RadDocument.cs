// Stand-in for Telerik.Windows.Documents.Model.RadDocument: a document reduced to its paragraphs of plain text.
using System.Collections.Generic;

namespace Telerik.Windows.Documents.Model
{
    public class RadDocument
    {
        internal List<string> Paragraphs { get; } = new List<string>();
    }
}

// Imported by the GUI, nothing of it is used. A namespace exists in an assembly only through a type.
namespace Telerik.Windows.Documents.Layout
{
    internal static class NamespaceMarker
    {
    }
}
