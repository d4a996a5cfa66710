/// <summary>
/// Holds two static unmanaged pointers behind read-only properties; the private constructor
/// prevents creating instances.
/// </summary>
class NativeHandles
{
	private NativeHandles()
	{
	}

	unsafe internal static void* Empty
	{
		get
		{
			return emptyDeletedObject;
		}
	}

	unsafe internal static void* FreedObject
	{
		get
		{
			return freedObject;
		}
	}

	unsafe static private void* emptyDeletedObject;
	unsafe static private void* freedObject;
}
