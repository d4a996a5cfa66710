using System;

namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// The exception that is thrown when an attempt is made to print a password-protected
	/// PDF file with the wrong password.
	/// </summary>
	public class InvalidPasswordException : PrintingException
	{
		
		/// <summary>
		/// Internal constructors mean only this library raises the exception; callers can catch it
		/// apart from the general PrintingException.
		/// </summary>
		internal InvalidPasswordException(string message, Exception innerException):base(message, innerException)
		{
		}
		internal InvalidPasswordException(string message):base(message)
		{
		}
	}
}
