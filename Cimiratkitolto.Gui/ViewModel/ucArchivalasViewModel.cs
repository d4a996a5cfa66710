/*
 * Archives data up to a chosen date on a BackgroundWorker. TovabbCommand is enabled only when the
 * date lies before today and the entered password matches the current user's. When run, it refuses
 * while other users are logged into the same company, and otherwise asks for confirmation. After
 * confirmation the worker runs Archivalas, passes its percentage to CurrentProgress and returns
 * any exception. On completion a success alert is shown followed by the Visszalepes event, or an
 * error window is shown instead. The back command is disabled while the worker runs.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Controls;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Telerik.Windows.Controls;
using System.Windows;
using System.Windows.Input;
using MvvmValidation;

namespace Cimiratkitolto.Gui.ViewModel
{
    internal class ucArchivalasViewModel : ViewModelBase
    {
        private readonly BackgroundWorker worker;
        /// <summary>
        /// Holds the names of properties that currently fail validation. IsReady is true exactly
        /// when this list is empty.
        /// </summary>
        private readonly List<string> colRendben = new List<string>();

        private string _password;

        private DateTime mArchivDatum;
        private int mCurrentProgress;

        public ucArchivalasViewModel()
            : base(false)
        {
            // The rule rejects any date equal to or later than today, comparing dates only. For
            // example, today fails while yesterday passes. If evaluating the rule throws, a
            // separate localized error is added instead.
            this.Validator.AddRule(() => this.ArchivDatum,
                                                () =>
                                                {
                                                    RuleResult result = new RuleResult();
                                                    try
                                                    {
                                                        if (mArchivDatum.Date >= DateTime.Now.Date)
                                                        {
                                                            result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION2"));
                                                        }
                                                    }
                                                    catch
                                                    {
                                                        result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALID1"));
                                                    }
                                                    return result;
                                                });

            worker = new BackgroundWorker();
            // The default is yesterday, the latest date the rule accepts, so the view starts in a
            // valid state.
            this.ArchivDatum = DateTime.Now.Date.AddDays(-1);

            // This only raises a change notification; the value still comes from colRendben.
            this.IsReady = true;

            worker.DoWork += DoWork;
            worker.ProgressChanged += ProgressChanged;
            // ReportProgress throws unless this is true, and obl_ProgressFrissit calls it during
            // archiving.
            worker.WorkerReportsProgress = true;
            worker.RunWorkerCompleted += worker_RunWorkerCompleted;
        }

        public int CurrentProgress
        {
            get
            {
                return mCurrentProgress;
            }

            private set
            {
                if (mCurrentProgress != value)
                {
                    mCurrentProgress = value;
                    OnPropertyChanged("CurrentProgress");
                }
            }
        }

        public bool IsReady
        {
            get { return colRendben.Count == 0; }
            private set
            {
                OnPropertyChanged("IsReady");
            }
        }

        public DateTime ArchivDatum
        {
            get
            {
                return mArchivDatum;
            }
            set
            {
                // The old entry is removed before revalidating, so the name appears at most once
                // and is added back only when validation fails.
                colRendben.Remove("ArchivDatum");
                mArchivDatum = value;
                var validity = this.Validator.Validate(() => ArchivDatum);
                if (!validity.IsValid)
                {
                    colRendben.Add("ArchivDatum");
                }
                // IsReady has no backing field, so it is notified explicitly whenever colRendben
                // may have changed.
                OnPropertyChanged("IsReady");
                OnPropertyChanged("ArchivDatum");
            }
        }

        private void Figyelmeztetes()
        {
            DialogParameters dp = new DialogParameters();

            // Archiving does not start while other users are logged into the same company. The
            // alert lists their names, joined with commas.
            if (SessionManager.Instance.VanMasEbbeACegbeBejelentkezettFelhasznalo())
            {
                MainWindow.Alert(string.Format(Lokalizacio.Instance.GetUIString("VAN_MAS_BEJELNTKEZETT_FELHASZNALO"), string.Join(",", SessionManager.Instance.GetMasBejelentkezettFelhasznalok())));
            }
            else
            {
                
                var textBlockContent = new TextBlock
                {
                    Width = 200,
                    TextWrapping = TextWrapping.Wrap,
                    Text = string.Format(Lokalizacio.Instance.GetUIString("ARCHIVALASFIGYELMEZTETES"), mArchivDatum.ToLongDateString())
                };

                dp.Content = textBlockContent;
                dp.CancelButtonContent = Lokalizacio.Instance.GetUIString("MEGSEM");
                dp.OkButtonContent = Lokalizacio.Instance.GetUIString("RENDBEN");
                // FigyelmeztetesAnswerProcess handles the answer to the confirm dialog.
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Confirm, FigyelmeztetesAnswerProcess);
            }
        }

        private void FigyelmeztetesAnswerProcess(WindowClosedEventArgs result)
        {
            // Only an explicit true starts archiving; false or no result does nothing.
            if (result.DialogResult == true)
            {
                worker.RunWorkerAsync();
            }
        }

        private void DoWork(object sender, DoWorkEventArgs e)
        {
            this.IsReady = false;
            List<object> results = new List<object>();
            // This runs on the worker thread. The exception returned by Archivalas, or null on
            // success, is carried as the first item of e.Result.
            var ex = Archivalas(mArchivDatum);
            results.Add(ex);
            results.Add(null);
            e.Result = results;
        }

        private void worker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            List<object> results = (List<object>)e.Result;

            // Command availability depends on worker.IsBusy, which WPF does not observe, so the
            // commands are told to re-evaluate now that the worker has stopped.
            CommandManager.InvalidateRequerySuggested();
            Exception ex = (Exception)results.ElementAt(0);

            if (ex == null)
            {
                MainWindow.Alert(new DialogParameters() { Content = new TextBlock() { TextWrapping = TextWrapping.Wrap, Text = Lokalizacio.Instance.GetUIString("ARCHIVALAS_SIKERESS"), Width = 200 } });
                // After a successful run the page is left through Visszalepes, just as the back
                // command would do.
                OnVisszalepes();
            }
            else
            {
                HibaMegjelenit(ex);
            }
        }

        private void ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // BackgroundWorker raises ProgressChanged on the starting thread when that thread has
            // a synchronization context, so the bound property is set there rather than on the
            // worker thread.
            CurrentProgress = e.ProgressPercentage;
        }

        private Exception Archivalas(DateTime datum)
        {
            var obl = new Archivalas(Lokalizacio.Instance.GetUIString("ARCHWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"), datum);
            obl.ProgressFrissit += obl_ProgressFrissit;
            // Archiving runs synchronously here. Progress is forwarded only while it runs, and
            // errors come back as a returned exception rather than being thrown.
            Exception ex = obl.ArchivalasInditasa();
            obl.ProgressFrissit -= obl_ProgressFrissit;
            return ex;
        }

        private void obl_ProgressFrissit(object source, ProgressFrissitEventArgs e)
        {
            worker.ReportProgress(e.iPercent);
        }

        private void HibaMegjelenit(Exception ex)
        {
            HibaWindowViewModel model = new HibaWindowViewModel(ex);

            DialogParameters dp = new DialogParameters
            {
                Content = model
            };

            // The error window is shown without any follow-up action when it closes.
            App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Hibajelzes, result =>
            {
            });
        }

        public bool IsJelszoValid
        {
            get
            {
                // A null _password never matches, so the start command stays disabled until a
                // matching password has been set.
                return App.Current.AktualisFelhasznalo.Jelszo.Equals(_password);
            }
        }

        public void SetPassword(string pPassword)
        {
            _password = pPassword;
            OnPropertyChanged("IsJelszoValid");
        }


        #region [ VisszaCommand ]

        private RelayCommand visszaCommand;

        public RelayCommand VisszaCommand
        {
            get
            {
                return visszaCommand ??
                       (visszaCommand = new RelayCommand(VisszaExecute, VisszaCanExecute));
            }
        }

        public event EventHandler Visszalepes;

        protected void OnVisszalepes()
        {
            if (Visszalepes != null)
                Visszalepes(this, EventArgs.Empty);
        }

        private void VisszaExecute()
        {
            OnVisszalepes();
        }

        private bool VisszaCanExecute()
        {
            // Leaving is blocked while archiving runs.
            return !this.worker.IsBusy;
        }

        #endregion

        #region [ Indít CommandCommand ]

        private RelayCommand tovabbCommand;

        public RelayCommand TovabbCommand
        {
            get
            {
                return tovabbCommand ?? (tovabbCommand = new RelayCommand(Figyelmeztetes, TovabbCanExecute));
            }
        }

        private bool TovabbCanExecute()
        {
            // All three conditions must hold: the worker is idle, the date is valid, and the
            // password matches the current user's.
            return (!this.worker.IsBusy && this.IsReady && this.IsJelszoValid);
        }

        #endregion
    }
}
