// Stand-in for the native calls of ceTe.BelleTor.Printing (PDF engine, GDI, spooler, licence check); not the maker's code.
// Each call hands on to the spool device in SpoolDevice.cs.
using System;
using System.IO;
using System.Runtime.InteropServices;

/// <summary>The PDF engine and device-context calls, under the names ceTe.BelleTor.Printing calls them by.</summary>
internal static unsafe class Module1
{
    /// <summary>Allocates a native block.</summary>
    internal static void* AllocNative(uint size)
    {
        return (void*)Marshal.AllocHGlobal((int)size);
    }

    /// <summary>Loads a PDF file; null on failure, with the reason in GetLastLoadError().</summary>
    internal static void* LoadDocument(sbyte* filePath, sbyte* password)
    {
        string path = new string(filePath);
        return SpoolDevice.Load(File.Exists(path) ? File.ReadAllBytes(path) : null, password == null ? null : new string(password));
    }

    /// <summary>The last load error.</summary>
    internal static uint GetLastLoadError()
    {
        return (uint)SpoolDevice.LastError;
    }

    /// <summary>Loads one page of a document.</summary>
    internal static void* LoadPage(void* document, int pageIndex)
    {
        return SpoolDevice.ToHandle(new SpoolDevice.Page { Document = SpoolDevice.FromHandle<SpoolDevice.Document>(document), Index = pageIndex });
    }

    /// <summary>Closes a page.</summary>
    internal static void ClosePage(void* page)
    {
        SpoolDevice.FreeHandle(page);
    }

    /// <summary>Page height in points.</summary>
    internal static double GetPageHeight(void* page)
    {
        SpoolDevice.Page p = SpoolDevice.FromHandle<SpoolDevice.Page>(page);
        return p.Document.Pdf.Pages[p.Index].Height.Point;
    }

    /// <summary>Page width in points.</summary>
    internal static double GetPageWidth(void* page)
    {
        SpoolDevice.Page p = SpoolDevice.FromHandle<SpoolDevice.Page>(page);
        return p.Document.Pdf.Pages[p.Index].Width.Point;
    }

    /// <summary>Deletes a device context.</summary>
    internal static void DeleteDC(DeviceContext* hdc)
    {
        SpoolDevice.FreeHandle(hdc);
    }

    /// <summary>Resets a device context to a new device mode.</summary>
    internal static int ResetDC(DeviceContext* hdc, DevMode* devMode)
    {
        SpoolDevice.FromHandle<SpoolDevice.Context>(hdc).DevMode = *devMode;
        return 1;
    }

    /// <summary>Starts a page.</summary>
    internal static int StartPage(DeviceContext* hdc)
    {
        return 1;
    }

    /// <summary>Ends a page.</summary>
    internal static int EndPage(DeviceContext* hdc)
    {
        return 1;
    }
}

internal static unsafe class NativeMethods
{
    internal static void InitLibrary()
    {
    }

    internal static void* LoadMemDocument(byte* data, int size, sbyte* password)
    {
        var bytes = new byte[size];
        Marshal.Copy((IntPtr)data, bytes, 0, size);
        return SpoolDevice.Load(bytes, password == null ? null : new string(password));
    }

    internal static void CloseDocument(void* document)
    {
        SpoolDevice.FromHandle<SpoolDevice.Document>(document).Pdf.Dispose();
        SpoolDevice.FreeHandle(document);
    }

    internal static void DeleteDocument(void* document)
    {
        CloseDocument(document);
    }

    internal static int GetPageCount(void* document)
    {
        return SpoolDevice.FromHandle<SpoolDevice.Document>(document).Pdf.PageCount;
    }

    /// <summary>A value of the document's information dictionary, such as "Title".</summary>
    internal static string GetMetaText(void* document, string tag)
    {
        return SpoolDevice.FromHandle<SpoolDevice.Document>(document).Pdf.Info.Elements.GetString("/" + tag);
    }

    internal static string GetDefaultPrinterName()
    {
        return "BelleTor Spool";
    }

    /// <summary>The printer's capabilities, or null for a printer the spooler does not know (an empty name).</summary>
    internal static PrinterCapabilities GetPrinterCapabilities(char* printerName)
    {
        return string.IsNullOrEmpty(new string(printerName)) ? null : SpoolDevice.Capabilities;
    }

    /// <summary>A copy of the printer's default device mode, allocated with AllocHGlobal.</summary>
    internal static DevMode* GetDefaultDevMode(char* printerName)
    {
        DevMode* devMode = (DevMode*)Marshal.AllocHGlobal(sizeof(DevMode));
        *devMode = SpoolDevice.DefaultDevMode(new string(printerName));
        return devMode;
    }

    internal static DeviceContext* CreatePrinterContext(char* driver, char* device, char* output, DevMode* devMode)
    {
        string printer = new string(device);
        var context = new SpoolDevice.Context { Printer = printer, DevMode = devMode != null ? *devMode : SpoolDevice.DefaultDevMode(printer) };
        return (DeviceContext*)SpoolDevice.ToHandle(context);
    }

    internal static int StartDocument(DeviceContext* hdc, string documentName, string output)
    {
        return SpoolDevice.StartJob(SpoolDevice.FromHandle<SpoolDevice.Context>(hdc), documentName, output);
    }

    internal static int EndDocument(DeviceContext* hdc)
    {
        SpoolDevice.EndJob(SpoolDevice.FromHandle<SpoolDevice.Context>(hdc));
        return 1;
    }

    internal static int AbortDocument(DeviceContext* hdc)
    {
        SpoolDevice.Context context = SpoolDevice.FromHandle<SpoolDevice.Context>(hdc);
        context.Pages.Clear();
        context.Rotations.Clear();
        return 1;
    }

    /// <summary>
    /// Puts a page on the job's current sheet. The spool keeps the page itself, turned by
    /// rotation quarter turns; the box and the flags are a renderer's concern.
    /// </summary>
    internal static void RenderPage(DeviceContext* hdc, void* page, int x, int y, int width, int height, int rotation, int flags)
    {
        SpoolDevice.Context context = SpoolDevice.FromHandle<SpoolDevice.Context>(hdc);
        SpoolDevice.Page p = SpoolDevice.FromHandle<SpoolDevice.Page>(page);
        context.Pages.Add(new SpoolDevice.Page { Document = p.Document, Index = p.Index });
        context.Rotations.Add(rotation);
    }
}

internal static unsafe class msvcrt
{
    internal enum DeviceCapabilityIndex
    {
        HORZRES = 8,
        VERTRES = 10,
        LOGPIXELSX = 88,
        LOGPIXELSY = 90,
        PHYSICALWIDTH = 110,
        PHYSICALHEIGHT = 111,
        PHYSICALOFFSETX = 112,
        PHYSICALOFFSETY = 113
    }

    internal static int GetDeviceCaps(DeviceContext* hdc, int index)
    {
        return SpoolDevice.GetDeviceCaps(SpoolDevice.FromHandle<SpoolDevice.Context>(hdc), index);
    }
}

/// <summary>The spooler's printer object.</summary>
internal static unsafe class ip
{
    internal static void* OpenIPrinter(char* printerName)
    {
        return SpoolDevice.ToHandle(new string(printerName));
    }

    internal static void CloseIPrinter(void* printer)
    {
        SpoolDevice.FreeHandle(printer);
    }
}

/// <summary>The spooler's change notifications for one printer.</summary>
internal static unsafe class ic
{
    internal static void* NotifyOpen(void* printer)
    {
        return SpoolDevice.ToHandle(SpoolDevice.Watch(SpoolDevice.FromHandle<string>(printer)));
    }

    /// <summary>Blocks until notifications arrive; null once the handle is closed.</summary>
    internal static PrintJobInfoBuffer* NotifyWait(void* notify)
    {
        return SpoolDevice.Wait(SpoolDevice.FromHandle<SpoolDevice.NotifyQueue>(notify));
    }

    internal static void NotifyFree(PrintJobInfoBuffer* buffer)
    {
        Marshal.FreeHGlobal((IntPtr)buffer);
    }

    internal static void NotifyClose(void* notify)
    {
        SpoolDevice.Close(SpoolDevice.FromHandle<SpoolDevice.NotifyQueue>(notify));
        SpoolDevice.FreeHandle(notify);
    }
}

/// <summary>The library's licence check: no key is accepted.</summary>
internal static class LicenseValidator
{
    internal static bool d(string licenseKey)
    {
        return false;
    }
}
