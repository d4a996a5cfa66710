/*
 * Wraps one spooler printer. The constructor copies the name into unmanaged memory, reads the
 * capabilities through NativeMethods once, and builds paper size, paper source, media type and
 * resolution lists; each entry holds a back-reference to this object. The name pointer is then
 * shared by OpenHandle, the lazily started print worker and anything reading NamePointer. Dispose
 * frees the worker's native handles and the name buffer, while the finalizer frees only the name
 * buffer.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using ceTe.BelleTor.Printing;

internal unsafe class NativePrinter : IDisposable
{
    /// <summary>
    /// Unmanaged copy of the printer name, freed with Marshal.FreeHGlobal; it is passed to the
    /// native context call and to the print worker.
    /// </summary>
    private char* _namePointer;
    private bool _supportsColor;
    private bool _supportsCollate;
    private bool _supportsDuplex;
    private bool _supportsFax;
    private PrintWorker _printWorker;
    private int _maxCopies;
    private int _maxPaperWidth;
    private int _maxPaperHeight;
    private int _minPaperWidth;
    private int _minPaperHeight;
    private string _name;
    private PaperSizeList _paperSizes;
    private PaperSourceList _paperSources;
    private MediaTypeList _mediaTypes;
    private PrintJobTracker _jobTracker;
    private ResolutionList _resolutions;
    private int _driverVersion;
    private string _driverName;

    public bool SupportsColor
    {
      [return: MarshalAs(UnmanagedType.U1)]get
      {
        return this._supportsColor;
      }
    }
    public bool SupportsCollate
    {
      [return: MarshalAs(UnmanagedType.U1)]get
      {
        return this._supportsCollate;
      }
    }
    public bool SupportsDuplex
    {
      [return: MarshalAs(UnmanagedType.U1)]get
      {
        return this._supportsDuplex;
      }
    }
    public bool SupportsFax
    {
      [return: MarshalAs(UnmanagedType.U1)]get
      {
        return this._supportsFax;
      }
    }
    public int MaxCopies
    {
      get
      {
        return this._maxCopies;
      }
    }
    public int MaxPaperWidth
    {
      get
      {
        return this._maxPaperWidth;
      }
    }
    public int MaxPaperHeight
    {
      get
      {
        return this._maxPaperHeight;
      }
    }
    public int MinPaperWidth
    {
      get
      {
        return this._minPaperWidth;
      }
    }
    public int MinPaperHeight
    {
      get
      {
        return this._minPaperHeight;
      }
    }
    public string Name
    {
      get
      {
        return this._name;
      }
    }
    public PaperSizeList PaperSizes
    {
      get
      {
        return this._paperSizes;
      }
    }
    public PaperSourceList PaperSources
    {
      get
      {
        return this._paperSources;
      }
    }
    public MediaTypeList MediaTypes
    {
      get
      {
        return this._mediaTypes;
      }
    }
    public ResolutionList Resolutions
    {
      get
      {
        return this._resolutions;
      }
    }
    public int DriverVersion
    {
      get
      {
        return this._driverVersion;
      }
    }
    public string DriverName
    {
      get
      {
        return this._driverName;
      }
    }
    /// <summary>
    /// Returns null once the object has been disposed or finalized, so callers must not keep the
    /// pointer past this object's lifetime.
    /// </summary>
    internal char* NamePointer
    {
      get
      {
        return this._namePointer;
      }
    }
    internal PrintJobTracker JobTracker
    {
      get
      {
        return this._jobTracker;
      }
    }
    /// <summary>
    /// Reads the printer's capabilities and lists from the spooler; a name the spooler does not
    /// know is refused.
    /// </summary>
    internal NativePrinter(string name)
    {
      this._name = name;
      this._namePointer = (char*)Marshal.StringToHGlobalUni(name);
      PrinterCapabilities caps = NativeMethods.GetPrinterCapabilities(this._namePointer);
      // If the constructor throws, the object may still be finalized. Freeing the buffer and
      // nulling the field here means the later finalizer call to FreeNamePointer finds null and
      // does nothing.
      if (caps == null)
      {
        FreeNamePointer();
        throw new PrintingException(string.Concat("The printer, ", name, ", could not be found."));
      }
      this._supportsColor = caps.Color;
      this._supportsCollate = caps.Collate;
      this._supportsDuplex = caps.Duplex;
      this._supportsFax = caps.Fax;
      this._maxCopies = caps.MaxCopies;
      this._minPaperWidth = caps.MinPaperWidth;
      this._minPaperHeight = caps.MinPaperHeight;
      this._maxPaperWidth = caps.MaxPaperWidth;
      this._maxPaperHeight = caps.MaxPaperHeight;
      this._driverName = caps.DriverName;
      this._driverVersion = caps.DriverVersion;
      // Each name array is indexed in step with its value arrays. A value array shorter than its
      // name array throws here, and the constructor then leaves the name buffer allocated for the
      // finalizer to free.
      PaperSize[] paperSizes = new PaperSize[caps.PaperNames.Length];
      for (int i = 0; i < paperSizes.Length; i++)
        paperSizes[i] = new PaperSize(this, caps.PaperNames[i], caps.PaperKinds[i], caps.PaperWidths[i], caps.PaperLengths[i]);
      this._paperSizes = new PaperSizeList(paperSizes);
      PaperSource[] paperSources = new PaperSource[caps.BinNames.Length];
      for (int i = 0; i < paperSources.Length; i++)
        paperSources[i] = new PaperSource(this, caps.BinNames[i], caps.Bins[i]);
      this._paperSources = new PaperSourceList(paperSources);
      MediaType[] mediaTypes = new MediaType[caps.MediaTypeNames.Length];
      for (int i = 0; i < mediaTypes.Length; i++)
        mediaTypes[i] = new MediaType(this, caps.MediaTypeNames[i], caps.MediaTypes[i]);
      this._mediaTypes = new MediaTypeList(mediaTypes);
      // The capabilities give resolutions as a flat array of pairs. A length of 6 yields 3 entries
      // built from indexes (0,1), (2,3) and (4,5); with an odd length, integer division drops the
      // last value.
      Resolution[] resolutions = new Resolution[caps.Resolutions.Length / 2];
      for (int i = 0; i < resolutions.Length; i++)
        resolutions[i] = new Resolution(this, caps.Resolutions[2 * i], caps.Resolutions[2 * i + 1]);
      this._resolutions = new ResolutionList(resolutions);
      // The tracker is created last and handed to the worker in EnsureWorker, so every job tracked
      // for this printer shares this one instance.
      this._jobTracker = new PrintJobTracker(this);
    }
    #region Methods
    private void ReleaseAll()
    {
      // The worker's native handles are freed only on explicit dispose, since the worker is a
      // managed object the finalizer must not touch.
      if (this._printWorker != null)
      {
        this._printWorker.FreeNativeHandles();
      }
      if (this._namePointer != null)
      {
        // Nulling the field after freeing makes a second Dispose, or a later finalizer run, skip
        // the free.
        Marshal.FreeHGlobal((IntPtr)this._namePointer);
        this._namePointer = null;
      }
    }
    private void FreeNamePointer()
    {
      if (this._namePointer != null)
      {
        Marshal.FreeHGlobal((IntPtr)this._namePointer);
        this._namePointer = null;
      }
    }
    internal DeviceContext* OpenHandle()
    {
      // Each call asks the native layer for a new context. This class does not store or release
      // it, so the caller owns the returned pointer.
      DeviceContext* @printer = NativeMethods.CreatePrinterContext(null, this._namePointer, null, null);
      // Failure is detected by comparing against null and -1.
      if (@printer == null || (IntPtr)@printer == new IntPtr(-1))
        throw new PrintingException(string.Concat("The printer, ", this._name, ", could not be openned."));
      return @printer;
    }
    /// <summary>
    /// The worker is created lazily, at most once, and started with the native name pointer, so the
    /// pointer must stay allocated while the worker lives.
    /// </summary>
    internal void EnsureWorker()
    {
      if (this._printWorker == null)
      {
        PrintWorker worker = new PrintWorker(this._jobTracker);
        // The field is set before Start, so if Start throws, Dispose still frees the worker's
        // handles and a later EnsureWorker does not create a second worker.
        this._printWorker = worker;
        worker.Start(this._namePointer);
      }
    }
    [HandleProcessCorruptedStateExceptions]
    protected virtual void ReleaseResources([MarshalAs(UnmanagedType.U1)]bool disposing)
    {
      // Only the explicit Dispose path passes true and reaches the worker; the finalizer passes
      // false.
      if (disposing)
      {
        ReleaseAll();
        return;
      }
      // The finalizer path frees only the unmanaged name buffer.
      FreeNamePointer();
    }
    public void Dispose()
    {
      ReleaseResources(true);
      // Called after the resources are released, so a completed Dispose stops the finalizer from
      // running ReleaseResources again.
      GC.SuppressFinalize(this);
    }
    ~NativePrinter()
    {
      // Runs only if Dispose was never called, and then the worker's native handles are not freed.
      ReleaseResources(false);
    }
    #endregion
}
