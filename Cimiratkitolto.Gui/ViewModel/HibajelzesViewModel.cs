/*
 * Backs the error-report form on top of a Hibajelzes model created for the current user. The
 * model's UpdateRequired event copies its fields into this view model through VMFeltolt, and each
 * setter validates its own field. IsRendben is true only while no field is listed as failing, and
 * the send command depends on it. Sending validates all rules and writes the copy and comment
 * fields back to the model. It then builds an HTML body and calls the model's EmailKuld; a
 * non-empty return is shown as an alert, and an empty one raises Visszalepes.
 */
using Cimiratkitolto.Gui.Services;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
    internal class HibajelzesViewModel : ViewModelBase
    {
        private readonly Hibajelzes _model;
        /// <summary>
        /// Holds the names of properties whose last validation failed; IsRendben reads true only
        /// when the list is empty.
        /// </summary>
        private readonly List<String> _colRendben = new List<string>();
        private string _cimzettEmail;

        public HibajelzesViewModel()
            : base(false)
        {
            // The setter ignores the value and only raises a change notification; the list is
            // empty here, so IsRendben reads true.
            IsRendben = false;
            _model = new Hibajelzes(Hibajelzes.JelzesMuvelet.Hiba, App.Current.AktualisFelhasznalo);
            // This handler is removed again in Dispose.
            _model.UpdateRequired += model_UpdateRequired;

            Validator.AddRule(() => CimzettEmail, () =>
            {
                var res = string.IsNullOrEmpty(CimzettEmail)
                    ? RuleResult.Assert(!string.IsNullOrEmpty(CimzettEmail), Lokalizacio.Instance.GetUIString("FIELDREQUIRED"))
                    : RuleResult.Assert(Regex.IsMatch(CimzettEmail, @"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"), Lokalizacio.Instance.GetUIString("VALIDEMAILREQ"));
                return res;
            });
            Validator.AddRule(() => Masolat, () =>
            {
                RuleResult res = new RuleResult();
                if (!string.IsNullOrEmpty(Masolat))
                    res = RuleResult.Assert(Regex.IsMatch(Masolat, @"^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$"), Lokalizacio.Instance.GetUIString("VALIDEMAILSREQ"));
                return res;
            });

            // The rules are added first, so the setters called here validate the model's initial
            // values.
            VMFeltolt();
        }

        #region Parancsok

        private RelayCommand _emailKuldesCommand;
        private RelayCommand _eldobasCommand;

        public RelayCommand EmailKuldesCommand
        {
            get
            {
                // The command can run only while IsRendben is true.
                return _emailKuldesCommand ?? (_emailKuldesCommand = new RelayCommand(EmailKuldesVegrahajtasa, () => IsRendben));
            }
        }

        public RelayCommand EldobasCommand
        {
            get
            {
                // Discarding is always allowed and just raises Visszalepes.
                return _eldobasCommand ?? (_eldobasCommand = new RelayCommand(OnVisszalepes, () => true));
            }
        }

        #endregion Parancsok

        #region Konstruktor mezők

        public bool IsRendben
        {
            get { return _colRendben.Count == 0; }
            private set { OnPropertyChanged("IsRendben"); }
        }

        public String CimzettEmail
        {
            get { return _cimzettEmail; }
            private set
            {
                // The name is removed first and added back only on failure, so each field is
                // listed at most once. Fixing an invalid entry therefore clears it.
                _colRendben.Remove("CimzettEmail");
                _cimzettEmail = value;
                OnPropertyChanged("CimzettEmail");
                var vr = Validator.Validate(() => CimzettEmail);
                if (!vr.IsValid) { _colRendben.Add("CimzettEmail"); IsRendben = false; }
            }
        }

        private String _masolat;

        public String Masolat
        {
            get { return _masolat; }
            set
            {
                // Uses the same list handling as CimzettEmail, so an emptied copy field clears its
                // entry.
                _colRendben.Remove("Masolat");
                _masolat = value;
                OnPropertyChanged("Masolat");
                var vr = Validator.Validate(() => Masolat);
                if (!vr.IsValid) { _colRendben.Add("Masolat"); IsRendben = false; }
            }
        }

        private String _megjegyzes;

        public String Megjegyzes
        {
            get { return _megjegyzes; }
            set
            {
                _megjegyzes = value;
                OnPropertyChanged("Megjegyzes");
            }
        }
        private String _hibaleiro;

        public String Hibaleiro
        {
            get { return _hibaleiro; }
            private set
            {
                _hibaleiro = value;
                OnPropertyChanged("Hibaleiro");
            }
        }

        #endregion Konstruktor mezők

        #region Metódusok

        private void EmailKuldesVegrahajtasa()
        {
            // Every rule is checked again here, whatever IsRendben currently says.
            if (Validator.ValidateAll().IsValid)
            {
                // The model must hold the user's copy and comment before EmailKuld runs and
                // LevelGeneralas reads them.
                ULFeltolt();
                String hiba = _model.EmailKuld(App.Current.EmailManager, Lokalizacio.Instance.GetUIString("EMAILERROR"), LevelGeneralas());
                // An empty string from EmailKuld means the mail went out; any other text is the
                // error to show.
                if (hiba != String.Empty)
                {
                    // Hibaüzenet megjelenítése.
                    TextBlock tb = new TextBlock()
                    {
                        TextWrapping = TextWrapping.Wrap,
                        Text = hiba,
                        Width = 250
                    };
                    DialogParameters dp = new DialogParameters();
                    dp.Content = tb;
                    App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, ValaszFeldolgozasa);
                }
                else
                {
                    OnVisszalepes();
                }
            }
        }

        public void ValaszFeldolgozasa(WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
            {
            }
        }

        /// <summary>
        /// Builds the mail body from the model's description, comment and customer name and email,
        /// so ULFeltolt must run first.
        /// </summary>
        private String LevelGeneralas()
        {
            StringBuilder levelSB = new StringBuilder();
            levelSB.AppendLine(String.Format("{0}", "Tisztelt Címzett!"));
            levelSB.AppendLine();
            levelSB.AppendLine(String.Format("{0}", "Hibajelzés"));
            levelSB.AppendLine();
            levelSB.AppendLine(String.Format("{0}:", "Hiba"));
            levelSB.AppendLine(String.Format(" {0}", _model.Hibaleiro));
            levelSB.AppendLine();
            levelSB.AppendLine(String.Format("{0}:", "A hibával kapcsolatos egyéb információk"));
            levelSB.AppendLine(String.Format(" {0}", _model.Megjegyzes));
            levelSB.AppendLine();
            levelSB.AppendLine();
            levelSB.AppendLine(String.Format("{0}:", "Üdvözlettel"));
            levelSB.AppendLine(String.Format(" {0}", _model.Ugyfel.Nev));
            levelSB.AppendLine(String.Format(" {0}", _model.Ugyfel.Email));

            // Line breaks become <br/> and every space becomes &nbsp; so the plain-text layout,
            // including the leading indent, survives as HTML.
            return levelSB.ToString().Replace(Environment.NewLine, "<br/>").Replace(" ", "&nbsp;");
        }

        #endregion Metódusok

        #region Eventek

        public event EventHandler Visszalepes;

        protected void OnVisszalepes()
        {
            if (Visszalepes != null) Visszalepes(this, EventArgs.Empty);
        }

        #endregion Eventek

        #region Felszabadítás

        /// <summary>
        /// Unhooking keeps the model from calling VMFeltolt on a disposed view model.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            _model.UpdateRequired -= model_UpdateRequired;
            base.Dispose(disposing);
        }

        #endregion Felszabadítás

        #region Eseménykezelők

        private void model_UpdateRequired(object sender, EventArgs e)
        {
            VMFeltolt();
        }

        #endregion Eseménykezelők

        /// <summary>
        /// Ezzel a paranccsal tölthető ki a hibaszöveg mező.
        /// </summary>
        /// <param name="hibaszoveg">A hibaüzenet magyarázata.</param>
        public void SetHibaszoveg(String hibaszoveg)
        {
            // The model receives the text; Hibaleiro here changes only when the model's
            // UpdateRequired handler runs VMFeltolt.
            _model.SetHibaSzoveg(hibaszoveg);
        }

        private void ULFeltolt()
        {
            // Only the copy and comment go back to the model; the recipient and description only
            // flow from the model to this view model.
            _model.Masolat = _masolat;
            _model.Megjegyzes = _megjegyzes;
        }

        private void VMFeltolt()
        {
            // Assigning through the setters runs validation again for the recipient and copy
            // fields.
            CimzettEmail = _model.CimzettEmail;
            Masolat = _model.Masolat;
            Megjegyzes = _model.Megjegyzes;
            Hibaleiro = _model.Hibaleiro;
        }
    }
}
