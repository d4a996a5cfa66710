/*
 * Base class for entities edited in a UI, tracking an edit-mode flag and raising PropertyChanged
 * when it changes. Edit turns the flag on; AcceptChanges and RejectChanges both only turn it off
 * here, so any saving or restoring of values is left to overriding classes.
 */
using System.ComponentModel;
using Cimiratkitolto.Logic;

namespace Cimiratkitolto.Model
{
	public class EditableEntityBase : IEditableEntity
	{
		private bool _isInEditMode;

		public bool IsInEditMode
		{
			 get
			 {
				 return _isInEditMode;
			 }

			 private set
			 {
				 _isInEditMode = value;

				 OnPropertyChanged("IsInEditMode");
			 }
		}

		/// <summary>
		/// Always false here; subclasses override it to report validation failure.
		/// </summary>
		public virtual bool IsInvalid
		{
			 get
			 {
				 return false;
			 }
		}

		public bool IsNew { get; set; }

		public event PropertyChangedEventHandler PropertyChanged;

		protected void OnPropertyChanged(string propertyName)
		{
			 if (PropertyChanged != null)
			 {
				 PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			 }
		}

		public virtual void InitializeEntity()
		{
		}

		public virtual void Edit()
		{
			 IsInEditMode = true;
		}

		public virtual void AcceptChanges()
		{
			 IsInEditMode = false;
		}

		public virtual void RejectChanges()
		{
			 IsInEditMode = false;
		}
	}
}
