// Stand-in for the native layer of ceTe.BelleTor.Printing (PDF engine, printer device context, spooler); not the maker's code.
// It is compiled into ceTe.BelleTor.Printing's assembly, as the native module was. Documents are read with PDFsharp; every printer name is a
// spool printer that writes each finished job, the PDF of its pages and its options, into the folder that the appSettings
// key "PrinterSpoolFolder" names (default: BelleTorSpool under the temp folder).
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;

/// <summary>What the spool printers offer, as the printer driver would report it.</summary>
internal class PrinterCapabilities
{
    public bool Color = true, Collate = true, Duplex = true, Fax = false;
    public int MaxCopies = 999;
    public int MinPaperWidth = 762, MinPaperHeight = 1270, MaxPaperWidth = 2970, MaxPaperHeight = 4200;
    public string DriverName = "BelleTor spool device";
    public int DriverVersion = 1;
    // Paper sizes in tenths of a millimetre, with their device-mode paper codes.
    public string[] PaperNames = { "A4", "A5", "A3", "Letter", "Legal" };
    public int[] PaperKinds = { 9, 11, 8, 1, 5 };
    public int[] PaperWidths = { 2100, 1480, 2970, 2159, 2159 };
    public int[] PaperLengths = { 2970, 2100, 4200, 2794, 3556 };
    public string[] BinNames = { "Automatically Select", "Tray 1", "Tray 2", "Manual Feed" };
    public int[] Bins = { 7, 1, 2, 4 };
    public string[] MediaTypeNames = { "Plain Paper", "Labels" };
    public int[] MediaTypes = { 1, 256 };
    // Horizontal and vertical dpi pairs.
    public int[] Resolutions = { 300, 300, 600, 600, 1200, 1200 };
}

internal static unsafe class SpoolDevice
{
    /// <summary>
    /// Every printer name gets this one fixed set of capabilities, whereas a real printer driver
    /// reports those of its own printer.
    /// </summary>
    internal static readonly PrinterCapabilities Capabilities = new PrinterCapabilities();
    [ThreadStatic] internal static int LastError;
    private static int lastJobId;
    private static readonly List<NotifyQueue> watchers = new List<NotifyQueue>();

    internal class Document
    {
        public byte[] Data;
        public PdfDocument Pdf;
    }

    internal class Page
    {
        public Document Document;
        public int Index;
    }

    internal class Context
    {
        public string Printer;
        public DevMode DevMode;
        public int JobId;
        public string DocumentName, Output;
        public List<Page> Pages = new List<Page>();
        public List<int> Rotations = new List<int>();
    }

    /// <summary>The notifications waiting for one printer's worker.</summary>
    internal class NotifyQueue
    {
        public string Printer;
        public bool Closed;
        public Queue<int[]> Records = new Queue<int[]>();
    }

    internal static void* ToHandle(object value)
    {
        return (void*)GCHandle.ToIntPtr(GCHandle.Alloc(value));
    }

    internal static T FromHandle<T>(void* handle)
    {
        return (T)GCHandle.FromIntPtr((IntPtr)handle).Target;
    }

    internal static void FreeHandle(void* handle)
    {
        GCHandle.FromIntPtr((IntPtr)handle).Free();
    }

    /// <summary>Reads a PDF; on failure returns null and sets the last error (2 no file, 3 not a PDF).</summary>
    internal static void* Load(byte[] data, string password)
    {
        if (data == null)
        {
            LastError = 2;
            return null;
        }
        try
        {
            var pdf = password == null ? PdfReader.Open(new MemoryStream(data), PdfDocumentOpenMode.Import)
                : PdfReader.Open(new MemoryStream(data), password, PdfDocumentOpenMode.Import);
            return ToHandle(new Document { Data = data, Pdf = pdf });
        }
        catch (Exception)
        {
            LastError = 3;
            return null;
        }
    }

    /// <summary>
    /// Every printer gets the same defaults whatever its name: A4 portrait at 600 dpi, colour, one
    /// copy, simplex, automatic bin and plain paper. A real driver supplies its own default device
    /// mode instead.
    /// </summary>
    internal static DevMode DefaultDevMode(string printer)
    {
        var dm = new DevMode();
        dm.dmSize = (short)sizeof(DevMode);
        for (int i = 0; i < printer.Length && i < 31; i++) dm.dmDeviceName[i] = printer[i];
        dm.dmOrientation = 1;
        dm.dmPaperSize = 9;
        dm.dmPaperLength = 2970;
        dm.dmPaperWidth = 2100;
        dm.dmCopies = 1;
        dm.dmDefaultSource = 7;
        dm.printQuality = 600;
        dm.yResolution = 600;
        dm.dmColor = 2;
        dm.dmDuplex = 1;
        dm.dmMediaType = 1;
        return dm;
    }

    /// <summary>Device capabilities in device pixels, for the paper, orientation and resolution of the context.</summary>
    internal static int GetDeviceCaps(Context context, int index)
    {
        DevMode dm = context.DevMode;
        bool landscape = dm.dmOrientation == 2;
        int width = landscape ? dm.dmPaperLength : dm.dmPaperWidth, length = landscape ? dm.dmPaperWidth : dm.dmPaperLength;
        // A zero or negative print quality, which includes the device-independent quality levels,
        // falls back to 600 dpi here instead of a resolution the driver picks.
        int dpiX = dm.printQuality > 0 ? dm.printQuality : 600, dpiY = dm.yResolution > 0 ? dm.yResolution : dpiX;
        switch (index)
        {
            // HORZRES equals PHYSICALWIDTH here, so no unprintable margin is reported and the
            // offsets give 0 below, whereas a real printer usually reports a margin. A4 portrait
            // at 600 dpi gives 2100 * 600 / 254 = 4960 pixels.
            case 8: case 110: return width * dpiX / 254;
            case 10: case 111: return length * dpiY / 254;
            case 88: return dpiX;
            case 90: return dpiY;
            default: return 0;
        }
    }

    internal static int StartJob(Context context, string documentName, string output)
    {
        context.JobId = System.Threading.Interlocked.Increment(ref lastJobId);
        context.DocumentName = documentName;
        context.Output = output;
        context.Pages.Clear();
        context.Rotations.Clear();
        return context.JobId;
    }

    /// <summary>Writes the job's pages as one PDF, and its options beside it, then tells the printer's watchers.</summary>
    internal static void EndJob(Context context)
    {
        // The job is written out and reported as printed only here, at the end, as one notice. A
        // Windows spooler also reports the job's earlier states, such as spooling and printing.
        string folder = ConfigurationManager.AppSettings["PrinterSpoolFolder"];
        if (string.IsNullOrEmpty(folder)) folder = Path.Combine(Path.GetTempPath(), "BelleTorSpool");
        Directory.CreateDirectory(folder);
        string baseName = Path.Combine(folder, DateTime.Now.ToString("yyyyMMdd_HHmmss_fff", CultureInfo.InvariantCulture) + "_" + context.JobId);
        string pdfPath = context.Output ?? baseName + ".pdf";
        using (var pdf = new PdfDocument())
        {
            pdf.Info.Title = context.DocumentName;
            for (int i = 0; i < context.Pages.Count; i++)
            {
                Page page = context.Pages[i];
                PdfPage added = pdf.AddPage(page.Document.Pdf.Pages[page.Index]);
                added.Rotate = (added.Rotate + context.Rotations[i] * 90) % 360;
            }
            pdf.Save(pdfPath);
        }
        DevMode dm = context.DevMode;
        PrinterCapabilities caps = Capabilities;
        var options = new XElement("PrintJob",
            new XAttribute("id", context.JobId),
            new XAttribute("printer", context.Printer),
            new XAttribute("document", context.DocumentName ?? string.Empty),
            new XAttribute("file", Path.GetFileName(pdfPath)),
            new XAttribute("pages", context.Pages.Count),
            new XAttribute("copies", dm.dmCopies),
            new XAttribute("collate", dm.dmCollate == 1),
            new XAttribute("duplex", dm.dmDuplex == 2 ? "Vertical" : dm.dmDuplex == 3 ? "Horizontal" : "Simplex"),
            new XAttribute("paperSize", NameOf(caps.PaperNames, caps.PaperKinds, dm.dmPaperSize)),
            new XAttribute("paperSource", NameOf(caps.BinNames, caps.Bins, dm.dmDefaultSource)),
            new XAttribute("mediaType", NameOf(caps.MediaTypeNames, caps.MediaTypes, dm.dmMediaType)),
            new XAttribute("resolution", dm.printQuality + "x" + dm.yResolution),
            new XAttribute("color", dm.dmColor == 2),
            new XAttribute("orientation", dm.dmOrientation == 2 ? "Landscape" : "Portrait"));
        for (int i = 0; i < context.Pages.Count; i++)
        {
            options.Add(new XElement("Page", new XAttribute("number", context.Pages[i].Index + 1), new XAttribute("rotation", context.Rotations[i] * 90)));
        }
        options.Save(baseName + ".xml");
        // JOB_NOTIFY_FIELD_STATUS with JOB_STATUS_PRINTED.
        Notify(context.Printer, new[] { context.JobId, 0x0A, 0x80 });
    }

    private static string NameOf(string[] names, int[] codes, int code)
    {
        int i = Array.IndexOf(codes, code);
        return i < 0 ? code.ToString(CultureInfo.InvariantCulture) : names[i];
    }

    internal static void Notify(string printer, int[] record)
    {
        lock (watchers)
        {
            foreach (NotifyQueue queue in watchers)
            {
                if (string.Equals(queue.Printer, printer, StringComparison.CurrentCultureIgnoreCase))
                {
                    queue.Records.Enqueue(record);
                }
            }
            System.Threading.Monitor.PulseAll(watchers);
        }
    }

    internal static NotifyQueue Watch(string printer)
    {
        var queue = new NotifyQueue { Printer = printer };
        lock (watchers) watchers.Add(queue);
        return queue;
    }

    /// <summary>
    /// Waits for the queue's next notifications and returns them in a native buffer: the record
    /// count at offset 8, then 20-byte records (type, field, reserved, job id, status).
    /// </summary>
    internal static PrintJobInfoBuffer* Wait(NotifyQueue queue)
    {
        var records = new List<int[]>();
        lock (watchers)
        {
            while (!queue.Closed && queue.Records.Count == 0) System.Threading.Monitor.Wait(watchers);
            if (queue.Closed) return null;
            while (queue.Records.Count > 0) records.Add(queue.Records.Dequeue());
        }
        byte* buffer = (byte*)Marshal.AllocHGlobal(12 + 20 * records.Count);
        *(int*)buffer = 2;
        *(int*)(buffer + 4) = 0;
        *(int*)(buffer + 8) = records.Count;
        for (int i = 0; i < records.Count; i++)
        {
            NotifyJobStatusInfo* info = (NotifyJobStatusInfo*)(buffer + 12 + 20 * i);
            info->Type = 1;
            info->Field = (ushort)records[i][1];
            info->Reserved = 0;
            info->Id = records[i][0];
            info->Data = records[i][2];
            info->Data2 = 0;
        }
        return (PrintJobInfoBuffer*)buffer;
    }

    internal static void Close(NotifyQueue queue)
    {
        lock (watchers)
        {
            queue.Closed = true;
            watchers.Remove(queue);
            System.Threading.Monitor.PulseAll(watchers);
        }
    }
}
