/*
 * Checks a typed password against the current user's stored password, and re-notifies
 * IsJelszoValid each time SetPassword is called.
 */
using System;

namespace Cimiratkitolto.Gui.ViewModel
{
    public class PasswordDialogBoxViewModel : ViewModelBase
    {
        private string _password;

        public PasswordDialogBoxViewModel() : base(false)
        {
            // The current user is reloaded before any check is made.
            App.Current.ReloadAktualisFelhasznalo();
        }

        public bool IsJelszoValid
        {
            get
            {
                // A null _password never matches, so this stays false until SetPassword stores a
                // matching value.
                return App.Current.AktualisFelhasznalo.Jelszo.Equals(_password);
            }
        }

        public void SetPassword(string pPassword)
        {
            _password = pPassword;
            OnPropertyChanged("IsJelszoValid");
        }
    }
}
