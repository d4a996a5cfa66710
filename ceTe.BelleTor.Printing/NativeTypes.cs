using System;
using System.Runtime.InteropServices;

/// <summary>
/// The printer's device-mode block (DEVMODEW). PaperSize reads and writes the paper fields at
/// their raw byte offsets (78, 80, 82), so the layout must not move.
/// </summary>
[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
internal unsafe struct DevMode
{
	public fixed char dmDeviceName[32];
	public short dmSpecVersion;
	public short dmDriverVersion;
	public short dmSize;
	public short dmDriverExtra;
	public int dmFields;
	public short dmOrientation;
	public short dmPaperSize;
	public short dmPaperLength;
	public short dmPaperWidth;
	public short dmScale;
	public short dmCopies;
	public short dmDefaultSource;
	public short printQuality;
	public short dmColor;
	public short dmDuplex;
	public short yResolution;
	public short dmTTOption;
	public short dmCollate;
	public fixed char dmFormName[32];
	public short dmLogPixels;
	public int dmBitsPerPel;
	public int dmPelsWidth;
	public int dmPelsHeight;
	public int dmDisplayFlags;
	public int dmDisplayFrequency;
	public int dmICMMethod;
	public int dmICMIntent;
	public int dmMediaType;
	public int dmDitherType;
	public int dmReserved1;
	public int dmReserved2;
	public int dmPanningWidth;
	public int dmPanningHeight;
}

/// <summary>Opaque handle types of the native layer; only pointers to them are passed around.</summary>
internal struct DeviceContext
{
}

internal struct DocumentHandle
{
}

internal struct PrinterHandle
{
}

/// <summary>The spooler's notification buffer; PrintJobTracker reads it at raw offsets.</summary>
internal struct PrintJobInfoBuffer
{
}

/// <summary>
/// The document block InputPdf fills in, five pointer-sized slots (20 bytes in a 32-bit process,
/// 40 in a 64-bit one): size, file name pointer, then three zeroed slots.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal struct DocumentInfo
{
	public int cbSize;
}

/// <summary>One 20-byte record of a spooler notification; the job id is at offset 8.</summary>
[StructLayout(LayoutKind.Sequential)]
internal struct NotifyJobStatusInfo
{
	public ushort Type;
	public ushort Field;
	public uint Reserved;
	public int Id;
	public int Data;
	public int Data2;
}

/// <summary>Fax job parameters (unmanaged strings, freed by FaxOptions.FreeNativeOptions).</summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct FaxInfo
{
	public int SizeOfStruct;
	public char* RecipientNumber;
	public char* RecipientName;
	public char* Tsid;
	public char* SenderName;
	public char* SenderCompany;
	public char* SenderDept;
	public char* BillingCode;
}

/// <summary>
/// Fax cover page fields (unmanaged strings, freed by FaxCoverPage.FreeNativeCoverPage).
/// ServerCoverPage writes the name at offset 4 and the server flag at offset 8.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct FaxCoverPageInfo
{
	public int SizeOfStruct;
	public char* CoverPageName;
	public int UseServerCoverPage;
	public char* RecipientName;
	public char* RecipientFaxNumber;
	public char* RecipientCompany;
	public char* RecipientStreetAddress;
	public char* RecipientCity;
	public char* RecipientState;
	public char* RecipientZip;
	public char* RecipientCountry;
	public char* RecipientTitle;
	public char* RecipientDepartment;
	public char* RecipientOfficeLocation;
	public char* RecipientHomePhone;
	public char* RecipientOfficePhone;
	public char* SenderName;
	public char* SenderFaxNumber;
	public char* SenderCompany;
	public char* SenderAddress;
	public char* SenderTitle;
	public char* SenderDepartment;
	public char* SenderOfficeLocation;
	public char* SenderHomePhone;
	public char* SenderOfficePhone;
	public char* Note;
	public char* Subject;
}
