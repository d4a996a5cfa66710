/*
 * Backs the login screen. First it picks the UI culture: a one-off CurrentLanguage.txt short code
 * takes priority and is saved as the global "NYELV" setting before the file is deleted; otherwise
 * the stored setting is used, and hu-HU is the fallback for a missing value or any error. The
 * matching entry of a fixed language list becomes the selection, and SetLanguage applies the
 * culture to the thread, to WPFLocalizeExtension and to Telerik, then re-raises every
 * culture-dependent text. The user list loads lazily and preselects the default user. Login saves
 * the chosen language, compares the password and, on a match, sets the application's current user.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Telerik.Windows.Controls;
using WPFLocalizeExtension.Engine;

namespace Cimiratkitolto.Gui.ViewModel
{
    public class LoginViewModel : ViewModelBase
    {
	    /// <summary>
	    /// True while there are no users to log in with; the constructor and RefreshFelhasznalok
	    /// recompute it from Felhasznalok.Count.
	    /// </summary>
	    private bool _IsInitial = true;
	    /// <summary>
	    /// Fallback for a missing or unreadable setting and for short codes that are not
	    /// recognized.
	    /// </summary>
	    private const string DefaultCulture = "hu-HU";
        private List<FelhasznaloEntity> _felhasznalok;
        private FelhasznaloEntity _kivalasztottFelhasznalo;
        private FelhasznalokManager _manager;
        private string _selectedCulture = DefaultCulture;
        public IList<SelectableLanguage> _selectableLanguages;
        private SelectableLanguage _selectedLanguage;

		public LoginViewModel()
            : base(false)
        {
            // Must run first, because the culture lookup below indexes into the list it builds.
            DetectLanguages();

            if (!DesignMode)
            {
                try
                {
                    // This file overrides the stored language once: its short code is saved to the
                    // database and the file is then deleted, so later starts read the database
                    // value.
                    var settingFile = Path.Combine(Infrastructure.ApplicationInstallPath, "CurrentLanguage.txt");
                    if (File.Exists(settingFile))
                    {
                        var lang = File.ReadAllText(settingFile);
                        // The code must match exactly, so "en" followed by a newline maps to
                        // hu-HU.
                        _selectedCulture = GetCultureInfoFromShortCode(lang);

                        using (var db = new UnitOfWorkGlobalDb())
                            db.Beallitasok.InsertOrUpdate("NYELV", _selectedCulture);

                        File.Delete(settingFile);
                    }
                    else
                    {
                        // GetErtek is given hu-HU as the fallback for when no NYELV value is
                        // stored.
                        using (var db = new UnitOfWorkGlobalDb())
                            _selectedCulture = db.Beallitasok.GetErtek("NYELV", DefaultCulture);
                    }
                }
                catch (Exception ex)
                {
                    Logolas.Instance.Error("Nem sikerült a globális adatbázis megnyitása vagy mentése az alapértelmezett nyelv kiolvasásához!", ex);
                    // Any failure in reading the file or using the database leaves the UI in
                    // Hungarian and does not stop the screen from opening.
                    _selectedCulture = DefaultCulture;
                }

                // A stored culture that is not in the list, such as de-DE, falls back to the first
                // entry (hu-HU), and _selectedCulture is brought in line with it.
                var selectedLanguage = _selectableLanguages.FirstOrDefault(l => l.CultureCode == _selectedCulture);
                if (selectedLanguage == null)
                {
                    _selectedLanguage = _selectableLanguages[0];
                    _selectedCulture = _selectableLanguages[0].CultureCode;


                }
                else
                {
                    _selectedLanguage = selectedLanguage;
                }

                SetLanguage(_selectedCulture);
            }

            // Reading Felhasznalok here triggers the lazy load and the preselection of a user.
            IsInitial = Felhasznalok.Count <= 0;

		}
        /// <summary>
        /// Enabled only when there are no users, so the hint about loading a client file shows just
        /// then.
        /// </summary>
        public bool ToolTipEnabled
        {
            get
            {
                if (_felhasznalok == null || _felhasznalok.Count == 0)
                {
                    return true;
                }
                return false;
            }
        }

        public List<FelhasznaloEntity> Felhasznalok
        {
            get
            {
                // Loads once per null field; RefreshFelhasznalok clears the field to force a
                // reload with a new manager.
                if (_felhasznalok == null)
                {
                    _manager = new FelhasznalokManager();
                    _felhasznalok = _manager.ListFelhasznalok();

                    // Prefers the user flagged as default and otherwise takes the first one; an
                    // empty list leaves the selection null.
                    KivalasztottFelhasznalo = _felhasznalok.FirstOrDefault(f => f.Alapertelmezett);
                    if (KivalasztottFelhasznalo == null && _felhasznalok.Count > 0)
                    {
                        KivalasztottFelhasznalo = _felhasznalok.First();
                    }
                }
                return _felhasznalok;
            }
        }

        public FelhasznaloEntity KivalasztottFelhasznalo
        {
            get { return _kivalasztottFelhasznalo; }
            // Always raises, even for the same value, and also notifies IsAlapertelmezett because
            // that property is derived from the selection.
            set
            {
                _kivalasztottFelhasznalo = value;
                OnPropertyChanged("IsAlapertelmezett");
                OnPropertyChanged("KivalasztottFelhasznalo");
            }
        }

		public bool IsInitial
		{
			get { return _IsInitial; }
			set
			{
				if (_IsInitial == value)
					return;
				_IsInitial = value;
				OnPropertyChanged("IsInitial");
			}
		}

		public bool IsAlapertelmezett
        {
            get { return _kivalasztottFelhasznalo != null && _kivalasztottFelhasznalo.Alapertelmezett; }
            // Needs a selected user and a loaded list; with no selection this dereferences null.
            set
            {
                // Setting true on a user who is not yet the default first clears the flag on every
                // user, so the selected one ends up as the only default in the list.
                if (value && value != _kivalasztottFelhasznalo.Alapertelmezett)
                {
                    foreach (var f in _felhasznalok)
                        f.Alapertelmezett = false;
                }
                _kivalasztottFelhasznalo.Alapertelmezett = value;
                OnPropertyChanged("IsAlapertelmezett");
            }
        }

        public Dictionary<string, string> LanguageItemSource
        {
            // A new dictionary is built on every read, so its localized display names follow the
            // current culture when KepernyoFrissit re-raises this property.
            get { return new Dictionary<string, string>
                {
                    { Lokalizacio.Instance.GetUIString("Lang_Hu"), "hu-HU" },
                    { Lokalizacio.Instance.GetUIString("Lang_En") , "en-US" }
                };
            }
        }

        public IList<SelectableLanguage> SelectableLanguages
        {
            get { return _selectableLanguages; }
        }

        public SelectableLanguage SelectedLanguage
        {
            get { return _selectedLanguage; }
            set
            {
                if (_selectedLanguage != value)
                {
                    _selectedLanguage = value;
                    // Applies the culture before notifying, so texts re-read by bindings are
                    // already in the new language.
                    SetLanguage(_selectedLanguage.CultureCode);

                    OnPropertyChanged("SelectedLanguage");

                    // Keeps each item's IsSelected in step, with exactly one item matching the new
                    // value.
                    foreach (var language in SelectableLanguages)
                        language.IsSelected = language == value;
                }
            }
        }

        public string KivalasztottNyelvKod
        {
            // Takes the part after the hyphen, for example "hu-HU" gives "HU"; the code must
            // contain a hyphen.
            get { return _selectedCulture.Split('-')[1]; }
        }

        public string HeaderText
        {
            // In design mode fixed Hungarian literals are shown; otherwise the localized string is
            // used, and ToUpper follows the thread culture that SetLanguage sets.
            get { return DesignMode ? "BEJELENTKEZÉS" : Lokalizacio.Instance.GetUIString("BEJELENTKEZES").ToUpper(); }
        }

        public string CegText
        {
            get { return DesignMode ? "cég:" : string.Format("{0}:", Lokalizacio.Instance.GetUIString("CEG")); }
        }

        public string JelszoText
        {
            get { return DesignMode ? "jelszó:" : string.Format("{0}:", Lokalizacio.Instance.GetUIString("JELSZO")); }
        }

        public string NyelvText
        {
            get { return DesignMode ? "Nyelv" : string.Format("{0}:", Lokalizacio.Instance.GetUIString("NYELV")); }
        }

        public string AlapertelmezettChbText
        {
            get { return DesignMode ? "Ez legyen az alapértelmezett cég" : Lokalizacio.Instance.GetUIString("EZ_LEGYEN_AZ_ALAPERTELMEZETT_CEG"); }
        }

        public string BelepesText
        {
            get { return DesignMode ? "BELÉPÉS" : Lokalizacio.Instance.GetUIString("BELEPES").ToUpper(); }
        }

        public string KilepesText
        {
            get { return DesignMode ? "KILÉPÉS" : Lokalizacio.Instance.GetUIString("KILEPES").ToUpper(); }
        }

        public string UjCegText
        {
            get { return DesignMode ? "Ügyfél fájl betöltés" : Lokalizacio.Instance.GetUIString("UJ_CEG"); }
        }

        public string NINCS_UGYFEL_TOOLTIP
        {
            get { return DesignMode ? "Kérem, először töltsön be ügyfél fájlt ezzel a gombbal!" : Lokalizacio.Instance.GetUIString("NINCS_UGYFEL_TOOLTIP"); }
        }

        private string GetCultureInfoFromShortCode(string code)
        {
            // Only "en" maps to en-US; "hu" and any other value give hu-HU.
            switch (code)
            {
                case "en" :
                    return "en-US";
                case "hu" :
                    return "hu-HU";
                default:
                    return "hu-HU";
            }
        }

        /// <summary>
        /// The order matters: index 0 (Magyar) is the fallback when the stored culture is not
        /// found.
        /// </summary>
        private void DetectLanguages()
        {
            _selectableLanguages = new List<SelectableLanguage>();

			this.SelectableLanguages.Add(new SelectableLanguage("hu-HU", "Magyar"));
			this.SelectableLanguages.Add(new SelectableLanguage("en-US", "English"));
		}

        public void SetLanguage(string code)
        {
            // Stores the code first because KivalasztottNyelvKod reads it.
            _selectedCulture = code;
            // new CultureInfo throws for an unknown culture name, so only codes from the fixed
            // list should reach here.
            LocalizeDictionary.Instance.Culture = new CultureInfo(_selectedCulture);
            Thread.CurrentThread.CurrentCulture = new CultureInfo(_selectedCulture);
            Thread.CurrentThread.CurrentUICulture = new CultureInfo(_selectedCulture);

			// Replaces Telerik's global LocalizationManager with one backed by
			// TelerikStr.ResourceManager, so Telerik controls pick up the new thread UI culture.
			LocalizationManager.Manager = new LocalizationManager
			{
				ResourceManager = TelerikStr.ResourceManager
			};

			KepernyoFrissit();
        }

        /// <summary>
        /// Raises PropertyChanged for every culture-dependent property so that bound controls read
        /// them again after a language switch.
        /// </summary>
        public void KepernyoFrissit()
        {
            OnPropertyChanged("CegText");
            OnPropertyChanged("KivalasztottNyelvKod");
            OnPropertyChanged("LanguageItemSource");
            OnPropertyChanged("JelszoText");
            OnPropertyChanged("NyelvText");
            OnPropertyChanged("AlapertelmezettChbText");
            OnPropertyChanged("BelepesText");
            OnPropertyChanged("KilepesText");
            OnPropertyChanged("UjCegText");
            OnPropertyChanged("NINCS_UGYFEL_TOOLTIP");
            OnPropertyChanged("IsAlapertelmezett");
	        OnPropertyChanged("IsInitial");
	        OnPropertyChanged("ToolTipEnabled");
	        OnPropertyChanged("HeaderText");
        }

        public void RefreshFelhasznalok()
        {
            // Clearing the field makes the next read reload the users and reselect the default
            // one.
            _felhasznalok = null;
            OnPropertyChanged("Felhasznalok");

			// The Count read performs that reload.
			if (Felhasznalok.Count > 0)
				IsInitial = false;
			else
				IsInitial = true;

            OnPropertyChanged("ToolTipEnabled");
		}

        public bool Login(string password)
        {
            // The language is saved before the password check, so the choice persists even when
            // the login fails; this step is outside the try block.
            if (DesignMode) return false;

            using (var unofWork = new UnitOfWorkGlobalDb())
            {
                unofWork.Beallitasok.InsertOrUpdate("NYELV", SelectedLanguage.CultureCode);
                unofWork.Commit();
            }

            try
            {
                if (_kivalasztottFelhasznalo != null)
                {
                    // Plain ordinal string equality; a null selection or a mismatch returns false.
                    if (_kivalasztottFelhasznalo.Jelszo == password)
                    {
                        App.Current.AktualisFelhasznalo = _kivalasztottFelhasznalo;
                        // Save is called only after a successful match, on the manager that loaded
                        // the list.
                        _manager.Save();
                        return true;
                    }
                    return false;
                }
                return false;
            }
            catch (Exception ex)
            {
                // Exceptions from the check or the save are logged, and the login is reported as
                // failed.
                Logolas.Instance.Error("Login hiba", ex);
                return false;
            }
        }
    }

    /// <summary>
    /// One language option in the selector; IsSelected notifies so the item's selection state can
    /// be shown.
    /// </summary>
    public class SelectableLanguage : System.ComponentModel.INotifyPropertyChanged
    {
        private bool _isSelected;

        public SelectableLanguage(string cultureCode) : this(cultureCode, null) { }

        public SelectableLanguage(string cultureCode, string name)
        {
            this.CultureCode = cultureCode;
            // Without a display name, the name is looked up as the UI string keyed by the culture
            // code, in that same culture.
            if (string.IsNullOrEmpty(name))
            {
                var culture = CultureInfo.GetCultureInfo(cultureCode);
                this.Name = Lokalizacio.Instance.GetUIString(cultureCode, culture);
            }
            else
            {
                this.Name = name;
            }
        }

        public string CultureCode { get; private set; }
        /// <summary>
        /// The part after the hyphen, for example "en-US" gives "US".
        /// </summary>
        public string CultureCodeShort { get { return CultureCode.Split('-')[1]; } }
        public string Name { get; set; }

        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                if(_isSelected != value)
                {
                    _isSelected = value;
                    OnPropertyChanged("IsSelected");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
                this.PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }
    }
}
