/*
 * Event data that carries a single international dispatch ledger to handlers.
 */
using System;
using Cimiratkitolto.Logic;

namespace Cimiratkitolto.Model
{
	public class NemzetkoziFeladojegyzekEventArgs : EventArgs
	{
		public NemzetkoziFeladojegyzekEventArgs(NemzetkoziFeladojegyzek fj)
		{
			 Feladojegyzek = fj;
		}

		/// <summary>
		/// Set only by the constructor.
		/// </summary>
		public NemzetkoziFeladojegyzek Feladojegyzek { get; private set; }
	}
}
