/*
 * Backs the error window, which switches between two child views through CurrentView. It starts on
 * a message view that shows the exception's Message. When that view raises HibaJelzes, a new
 * report view is built with the full exception chain as its text, and the chain is also logged as
 * an error. Going back from the report unhooks its event, returns to the message view, then
 * disposes the report view model.
 */
using Cimiratkitolto.Gui.Services;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using System;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
    internal class HibaWindowViewModel : ViewModelBase
    {
        private readonly ucHibauzenetViewModel hibaUzenetVM;
        private readonly Exception mHiba;

        /// <summary>
        /// Holds a value only while the report view is shown.
        /// </summary>
        private HibajelzesViewModel hibaJelzesVM;

        private ViewModelBase mCurrentView;

        public HibaWindowViewModel(Exception ex)
            : base(false)
        {
            mHiba = ex;

            hibaUzenetVM = new ucHibauzenetViewModel();
            hibaUzenetVM.Visszalepes += hibaUzenetVM_Visszalepes;
            hibaUzenetVM.HibaJelzes += hibaUzenetVM_HibaJelzes;
            hibaUzenetVM.setHibauzenet(mHiba.Message);

            CurrentView = hibaUzenetVM;
        }

        public ViewModelBase CurrentView
        {
            get { return mCurrentView; }
            set
            {
                // Notification is raised on every assignment, even when the same view is set
                // again.
                mCurrentView = value;
                OnPropertyChanged("CurrentView");
            }
        }

        /// <summary>
        /// Joins the outer exception's ToString text and that of each inner exception, each
        /// followed by '|'. Example: an exception with one inner exception gives "outer|inner|".
        /// The result is logged and returned.
        /// </summary>
        private String ExceptionKifejtes(Exception error)
        {
            StringBuilder sb = new StringBuilder();
            Exception ex = error;
            sb.Append(error.ToString() + "|");
            while (ex.InnerException != null)
            {
                ex = ex.InnerException;
                sb.Append(ex.ToString() + "|");
            }
            String retval = sb.ToString();
            Logolas.Instance.Error(retval);
            return retval;
        }

        #region Eseménykezelők

        private void hibaUzenetVM_HibaJelzes(object sender, EventArgs e)
        {
            // A new report view model is built on each request, so its text always comes from the
            // stored exception.
            hibaJelzesVM = new HibajelzesViewModel();
            hibaJelzesVM.Visszalepes += hibaJelzesVM_Visszalepes;
            hibaJelzesVM.SetHibaszoveg(ExceptionKifejtes(mHiba));
            CurrentView = hibaJelzesVM;
        }

        private void hibaJelzesVM_Visszalepes(object sender, EventArgs e)
        {
            hibaJelzesVM.Visszalepes -= hibaJelzesVM_Visszalepes;
            // The view switches back to the message before the report view model is disposed.
            CurrentView = hibaUzenetVM;
            hibaJelzesVM.Dispose();
            hibaJelzesVM = null;
        }

        private void hibaUzenetVM_Visszalepes(object sender, EventArgs e)
        {
        }

        #endregion Eseménykezelők

    }
}
