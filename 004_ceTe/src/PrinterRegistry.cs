using System;
using System.Collections.Generic;

/// <summary>
/// Holds a case-insensitive, culture-sensitive name-to-printer map shared by all instances.
/// </summary>
internal class PrinterRegistry
{
    private static NativePrinter deleted;

    private static Dictionary<String, NativePrinter> printers 
        = new Dictionary<String, NativePrinter>(StringComparer.CurrentCultureIgnoreCase);

    internal PrinterRegistry()
    {
    }
}
