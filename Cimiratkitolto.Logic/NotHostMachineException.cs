using System;

namespace Cimiratkitolto.Logic {
   
	/// <summary>
	/// Signals that the action is only allowed on the host machine.
	/// </summary>
	public class NotHostMachineException : ApplicationException {

		public NotHostMachineException() {}
	}//end NotHostMachineException
}//end namespace Cimiratkitolto.Logic
