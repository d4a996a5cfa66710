namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// Duplex settings; the values are the device-mode duplex codes, since the options cast
	/// between the two.
	/// </summary>
	public enum DuplexMode
	{
		Simplex = 1,
		DuplexVertical = 2,
		DuplexHorizontal = 3
	}

	public enum OrientationType
	{
		Auto,
		Portrait,
		Landscape
	}

	public enum HorizontalAlign
	{
		Left,
		Center,
		Right
	}

	public enum VerticalAlign
	{
		Top,
		Middle,
		Bottom
	}

	/// <summary>
	/// Whether AutoPageScaling fits a page to the printable area or to the physical page extents.
	/// </summary>
	public enum ScaleTo
	{
		PagePrintableArea,
		PageExtents
	}

	public enum PrintJobStatus
	{
		NotStarted,
		Spooling,
		Printing,
		Paused,
		Printed,
		Complete,
		Deleted,
		Error,
		StatusUnAvailable
	}

	public delegate void PrintJobStartingEventHandler(object sender, PrintJobStartingEventArgs e);

	public delegate void PrintJobFailedEventHandler(object sender, PrintJobFailedEventArgs e);

	public delegate void PrintJobEventHandler(object sender, PrintJobEventArgs e);
}
