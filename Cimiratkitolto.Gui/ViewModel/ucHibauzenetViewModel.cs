/*
 * Holds a message text for display and exposes two commands: one raises the HibaJelzes event to
 * its subscribers, the other closes the window passed to it as the command parameter. The message
 * is set through setHibauzenet, and each change notifies bindings. Both commands are built on
 * first read and can always run.
 */
using System;
using System.Windows.Input;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui.ViewModel
{
	/// <summary>
	/// Üzenet megjelenítő ViewModel
	/// </summary>
	internal class ucHibauzenetViewModel : ViewModelBase
	{
		private RelayCommand hibaJelzesCommand;
		private ICommand eldobasCommand;
		private string mHibauzenet;

		/// <summary>
		/// ucHibauzenetViewModel konstruktora
		/// </summary>
		public ucHibauzenetViewModel()
			: base(false)
		{

		}

		public RelayCommand HibaJelzesCommand
		{
			get
			{
				// Built once and cached, so every binding gets the same command instance.
				if (hibaJelzesCommand == null)
				{
					hibaJelzesCommand = new RelayCommand(HibaJelzesExecute, HibaJelzesCanExecute);
				}
				return hibaJelzesCommand;
			}
		}

		private void HibaJelzesExecute()
		{
			OnHibaJelzes();
		}

		private bool HibaJelzesCanExecute()
		{
			return true;
		}

		public ICommand EldobasCommand
		{
			get
			{
				if (eldobasCommand == null)
				{
					eldobasCommand = new ParameterizedRelayCommand(EldobasExecute, EldobasCanExecute);
				}
				return eldobasCommand;
			}
		}

		/// <summary>
		/// Expects the hosting Window as the command parameter, since the as-cast yields null for
		/// any other object.
		/// </summary>
		private void EldobasExecute(object win)
		{
			(win as System.Windows.Window).Close();
		}

		private bool EldobasCanExecute(object obj)
		{
			return true;
		}

		/// <summary>
		/// Vissza léptető esemény
		/// </summary>
		public event EventHandler Visszalepes;

		/// <summary>
		/// Vissza léptető esemény kezelő függvénye
		/// </summary>
		protected void OnVisszalepes()
		{
			if (Visszalepes != null)
				Visszalepes(this, System.EventArgs.Empty);
		}

		/// <summary>
		/// Hiba jelző esemény
		/// </summary>
		public event EventHandler HibaJelzes;

		/// <summary>
		/// Hiba jelző esemény kezelő függvénye
		/// </summary>
		protected void OnHibaJelzes()
		{
			if (HibaJelzes != null)
				HibaJelzes(this, System.EventArgs.Empty);
		}

		public string Hibauzenet
		{
			get { return mHibauzenet; }
			// Raises PropertyChanged on every assignment, even when the same text is set again.
			private set
			{
				mHibauzenet = value;
				OnPropertyChanged("Hibauzenet");
			}
		}

		public void setHibauzenet(string hibaszoveg)
		{
			Hibauzenet = hibaszoveg;
		}

	}
}
