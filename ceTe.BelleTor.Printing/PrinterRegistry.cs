/*
 * Caches one NativePrinter per printer name in a process-wide table whose keys compare
 * case-insensitively under the current culture.
 */
using System;
using System.Collections.Generic;

internal class PrinterRegistry
{
    private static NativePrinter deleted;

    private static Dictionary<String, NativePrinter> printers 
        = new Dictionary<String, NativePrinter>(StringComparer.CurrentCultureIgnoreCase);

    internal PrinterRegistry()
    {
    }

    /// <summary>
    /// Opens each printer once; later requests for the same name, in any case, share it.
    /// </summary>
    internal static NativePrinter GetPrinter(string printerName)
    {
        // The lookup and the add run under one lock, so two threads asking for "Office" and
        // "OFFICE" at the same time get the same instance.
        lock (printers)
        {
            NativePrinter printer;
            if (!printers.TryGetValue(printerName, out printer))
            {
                printer = new NativePrinter(printerName);
                printers.Add(printerName, printer);
            }
            return printer;
        }
    }

    internal static NativePrinter DefaultPrinter
    {
        get
        {
            // Resolving the default name through GetPrinter makes the default printer share its
            // instance with a lookup by that same name.
            return GetPrinter(NativeMethods.GetDefaultPrinterName());
        }
    }
}
