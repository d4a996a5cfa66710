/*
 * Defines PrintingException and its subclass DocumentLoadException; both have only internal
 * constructors, so only this assembly can create them.
 */
namespace ceTe.BelleTor.Printing
{
	using System;

	public class PrintingException : Exception
	{

		internal PrintingException(string s, Exception e) : base(s, e)
		{
		}


		internal PrintingException(string s) : base (s)
		{
		}
	}

	public class DocumentLoadException : PrintingException
	{

		internal DocumentLoadException(string s, Exception e) : base(s, e)
		{
		}


		internal DocumentLoadException(string s) : base (s)
		{
		}
	}

}
