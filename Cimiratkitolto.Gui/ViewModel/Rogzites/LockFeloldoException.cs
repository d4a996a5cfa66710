/*
 * Parameterless exception used as a signal to abort and release a lock.
 */
using System;

namespace Cimiratkitolto.Gui.ViewModel.Rogzites
{
	internal class LockFeloldoException : Exception
	{
		public LockFeloldoException()
		{
		}
	}
}
