/*
 * Backs the first step of a wizard that edits a SzallitasRendeles. BusinessToViewModel copies the
 * business object's values into bindable properties, mostly as strings, and WizardOnNext writes
 * them back through ViewModelToBusiness, parsing the strings into integers and date-times. Each
 * validated setter runs the MvvmValidation rule registered for it in the constructor and keeps the
 * names of failing properties in _colRendben; IsRendben and IsValid report whether that list is
 * empty. The rules must exist before the first BusinessToViewModel call, because the setters it
 * drives validate at once. An UpdateRequired event from the business object reloads every value.
 */
using Cimiratkitolto.Gui.ViewModel.JegyzekNyitas;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;
using Cimiratkitolto.Logic.Common;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;

namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    /// <summary>
    /// The generic argument types BusinessObject as SzallitasRendelesWizardModel; every value this
    /// step loads or saves goes through its SzallitasRendeles.
    /// </summary>
    public class SzallitasRendelesStepPage1ViewModel : WizardStepViewModelBase<SzallitasRendelesWizardModel>
    {
        /// <summary>
        /// Static, so it is shared by every instance. It is filled from localization by the first
        /// constructor call and reused afterwards by removeDarab.
        /// </summary>
        private static string DarabString;

        /// <summary>
        /// Names of properties whose latest validation failed. Each setter removes its own name
        /// before it may add it again, so a name is held at most once.
        /// </summary>
        private readonly List<String> _colRendben = new List<string>();
        /// <summary>
        /// Supplies both the list of agreements offered for selection and the current selection;
        /// KivalasztottMegallapodas reads and writes through it.
        /// </summary>
        private readonly MegallapodasSelector _megallapodasSelector;
        private string _alapMeretMeghaladoRaklap;          // alap méret meghaladó raklapok
        private DateTime _atvetelDatum;                    // Átvétel dátuma
        private DateTime _atvetelDatumKezdo;
        private string _atvetelIdopontEnd;                 // Vég időpont string
        private string _atvetelIdopontStart;               // Indító időpont string
        private string _egyediKezelesu;                    // egyedi kezelésű csomagok
        private string _ejszakaiKezb;                      // éjszakai kézbesítési csomagok
        private string _extraKezb;                         // külön szállítást igénylő skatulyák
        private bool _eloreJelzes;
        private string _felvevohely;
        private bool _isCimiratIgeny;
        private bool _isEditalhatoMennyiseg;
        private bool _isLathatoEloreJelzes;
        private bool _isLathatoMegrendeles;
        private bool _isLehivasos;
        private string _megjegyzes;                        // Felvevő megjegyzése
        private string _raklapcsere;                       // Raklapcsere csomagok
        private string _varhatoMennyiseg_40_alatt;
        private string _varhatoMennyiseg_40_felett;
        private string _varhatoMennyiseg_raklapos;
        /// <summary>
        /// Cached copy of the selector's list, filled on the first read of
        /// ValaszthatoMegallapodasok.
        /// </summary>
        private List<MegallapodasComboItem> _valaszthatoMegallapodasok;
        private bool _felveohelyComboLathato;

        public SzallitasRendelesStepPage1ViewModel(SzallitasRendelesWizardModel businessObject) : base(businessObject)
        {
            // Lazy one-time load: later instances skip the localization lookup.
            if (DarabString == null)
            {
                DarabString = Lokalizacio.Instance.GetUIString("ROVID_DB");
            }
            // Makes later changes to the business object flow back into this view model through
            // BusinessToViewModel.
            businessObject.UpdateRequired += businessObject_UpdateRequired;
            _megallapodasSelector = new MegallapodasSelector(businessObject.SzallitasRendeles.Mfeladojegyzek);

            #region ValidatonRules

            // Rejects a pickup date before today, and for a lehivasos order also today itself. For
            // example, if today is the 10th, the 10th passes normally but fails when _isLehivasos
            // is set; the 11th passes in both cases.
            Validator.AddRule(() => AtvetelDatum, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    var atv = AtvetelDatum;
                    // Only the date part is compared, so the time of day stored with the date has
                    // no effect.
                    var atvDate = _atvetelDatum.Date;
                    var now = DateTime.Now.Date;

                    if (atvDate < now)
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION6"));
                        return result;
                    }

                    if (_isLehivasos && atvDate < now.AddDays(1))
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION7"));
                        return result;
                    }
                }
                catch
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALID1"));
                    return result;
                }

                return result;
            });

            // One rule bound to both time properties, so validating either Start or End runs this
            // same check against the current values of both.
            Validator.AddRule(() => AtvetelIdopontStart, () => AtvetelIdopontEnd, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    var date = new DateTime();
                    if (AtvetelIdopontStart != null && AtvetelIdopontEnd != null)
                    {
                        date = _atvetelDatum;

                        // Takes only the hour, minute and second from each parsed string and puts
                        // them on the pickup date, so whatever date part Convert.ToDateTime
                        // assigns to the parsed string is dropped.
                        var start = new DateTime(date.Year, date.Month, date.Day, Convert.ToDateTime(AtvetelIdopontStart).Hour, Convert.ToDateTime( AtvetelIdopontStart).Minute, Convert.ToDateTime(AtvetelIdopontStart).Second);
                        var end = new DateTime(date.Year, date.Month, date.Day, Convert.ToDateTime(AtvetelIdopontEnd).Hour, Convert.ToDateTime(AtvetelIdopontEnd).Minute, Convert.ToDateTime(AtvetelIdopontEnd).Second);

                        // Both ends must fall on a whole hour; for example, 08:30 fails here.
                        if (end.Second != 0 || end.Minute != 0 || start.Second != 0 || start.Minute != 0)
                        {
                            result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION3"));
                            return result;
                        }

                        // Both hours must lie between 8 and 20 inclusive. 20:00 is accepted, but
                        // 21:00 and 07:00 are not.
                        if (start.Hour < 8 || start.Hour > 20 || end.Hour < 8 || end.Hour > 20)
                        {
                            result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION4"));
                            return result;
                        }

                        // The window must be at least two hours long. With an end of 10:00 the
                        // limit is 08:00: a start of 08:00 passes, and a start of 09:00 fails.
                        if (start > end.AddHours(-2))
                        {
                            result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION1"));
                            return result;
                        }
                    }
                    else
                    {
                        // A missing start or end counts as an error. On the first load this
                        // happens when Start is set while End is still null.
                        result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALID1"));
                    }
                }
                catch
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALID1"));
                    return result;
                }

                return result;
            });

            // Pattern shared by this rule and the next six quantity rules: a non-integer string
            // gives INTVALIDATIONRES1, and an integer above 999 gives INTVALIDATIONRES2, filled
            // with the field's localized label and the range 0 to 999. For example, "1000" gets
            // the range message, and "abc" gets the plain error.
            Validator.AddRule(() => VarhatoMennyiseg_40_alatt, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    // The TryParse check comes first, so the int.Parse below is reached only for
                    // strings that parse.
                    if (int.TryParse(VarhatoMennyiseg_40_alatt, out _))
                    {
                        int eredmeny = int.Parse(VarhatoMennyiseg_40_alatt);
                        if (eredmeny > 999)
                        {
                            result.AddError(
                                string.Format(
                                    Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"),
                                    Lokalizacio.Instance.GetUIString("VARMENNY_A"),
                                    0,
                                    999));
                        }
                    }
                    else
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                }
                catch
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                return result;
            });

            Validator.AddRule(() => VarhatoMennyiseg_40_felett, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    if (int.TryParse(VarhatoMennyiseg_40_felett, out _))
                    {
                        var eredmeny = int.Parse(VarhatoMennyiseg_40_felett);
                        if (eredmeny > 999)
                        {
                            result.AddError(
                                string.Format(
                                    Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"),
                                    Lokalizacio.Instance.GetUIString("VARMENNY_F"),
                                    0,
                                    999));
                        }
                    }
                    else
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                }
                catch
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                return result;
            });

            Validator.AddRule(() => VarhatoMennyiseg_raklapos, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    if (int.TryParse(VarhatoMennyiseg_raklapos, out _))
                    {
                        var eredmeny = int.Parse(VarhatoMennyiseg_raklapos);
                        if (eredmeny > 999)
                        {
                            result.AddError(
                                string.Format(
                                    Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"),
                                    Lokalizacio.Instance.GetUIString("VARMENNY_R"),
                                    0,
                                    999));
                        }
                    }
                    else
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                }
                catch
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                return result;
            });

            Validator.AddRule(() => AlapMeretMeghaladoRaklap, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    if (int.TryParse(AlapMeretMeghaladoRaklap, out _))
                    {
                        var eredmeny = int.Parse(AlapMeretMeghaladoRaklap);
                        if (eredmeny > 999)
                        {
                            result.AddError(
                                string.Format(
                                    Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"),
                                    Lokalizacio.Instance.GetUIString("NAGYRAKLAPSZAM"),
                                    0,
                                    999));
                        }
                    }
                    else
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                }
                catch
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                return result;
            });
            Validator.AddRule(() => Raklapcsere, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    if (int.TryParse(Raklapcsere, out _))
                    {
                        var eredmeny = int.Parse(Raklapcsere);
                        if (eredmeny > 999)
                        {
                            result.AddError(
                                string.Format(
                                    Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"),
                                    Lokalizacio.Instance.GetUIString("RAKLAPCSERESZAM"),
                                    0,
                                    999));
                        }
                    }
                    else
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                }
                catch
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                return result;
            });
            Validator.AddRule(() => EgyediKezelesu, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    if (int.TryParse(EgyediKezelesu, out _))
                    {
                        var eredmeny = int.Parse(EgyediKezelesu);
                        if (eredmeny > 999)
                        {
                            result.AddError(
                                string.Format(
                                    Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"),
                                    Lokalizacio.Instance.GetUIString("EGYEDIKEZELES"),
                                    0,
                                    999));
                        }
                    }
                    else
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                }
                catch
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                return result;
            });
            Validator.AddRule(() => EjszakaiKezb, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    if (int.TryParse(EjszakaiKezb, out _))
                    {
                        var eredmeny = int.Parse(EjszakaiKezb);
                        if (eredmeny > 999)
                        {
                            result.AddError(
                                string.Format(
                                    Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"),
                                    Lokalizacio.Instance.GetUIString("EJSZAKAIKEZB"),
                                    0,
                                    999));
                        }
                    }
                    else
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                }
                catch
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                return result;
            });
            // Unlike the other quantity rules, this one folds "not an integer" and "above 999"
            // into a single check. Both cases give INTVALIDATIONRES1 without the range message.
            Validator.AddRule(() => ExtraKezb, () =>
            {
                var result = new MvvmValidation.RuleResult();
                if (!int.TryParse(ExtraKezb, out var eredmeny) || eredmeny > 999)
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                return result;
            });

            #endregion ValidationRules

            // Runs last because the setters it calls validate immediately through the rules
            // registered above.
            BusinessToViewModel();
        }

        /// <summary>
        /// The getter is derived from _colRendben. The setter ignores its value and only raises the
        /// change notification, so assigning false just makes bindings read the getter again.
        /// </summary>
        public bool IsRendben
        {
            get { return _colRendben.Count == 0; }
            set { OnPropertyChanged("IsRendben"); }
        }

        public bool IsLathatoEloreJelzes
        {
            get { return _isLathatoEloreJelzes; }
            private set
            {
                _isLathatoEloreJelzes = value;
                OnPropertyChanged("IsLathatoEloreJelzes");
            }
        }

        public bool IsLathatoMegrendeles
        {
            get { return _isLathatoMegrendeles; }
            private set
            {
                _isLathatoMegrendeles = value;
                OnPropertyChanged("IsLathatoMegrendeles");
            }
        }

        public bool IsEditalhatoMennyiseg
        {
            get { return _isEditalhatoMennyiseg; }
            private set
            {
                _isEditalhatoMennyiseg = value;
                OnPropertyChanged("IsEditalhatoMennyiseg");
            }
        }

        /// <summary>
        /// Besides storing the flag, the setter moves AtvetelDatumKezdo to tomorrow for a lehivasos
        /// order and to today otherwise, matching the limits of the date rule.
        /// </summary>
        public bool IsLehivasos
        {
            get { return _isLehivasos; }
            private set
            {
                _isLehivasos = value;
                OnPropertyChanged(nameof(IsLehivasos));
                AtvetelDatumKezdo = value == true ? DateTime.Today.AddDays(1) : DateTime.Today;
            }
        }

        public bool EloreJelzes
        {
            get { return _eloreJelzes; }
            set
            {
                _eloreJelzes = value;
                OnPropertyChanged("EloreJelzes");
            }
        }

        public string Felvevohely
        {
            get { return _felvevohely; }
            private set
            {
                _felvevohely = value;
                OnPropertyChanged("Felvevohely");
            }
        }

        /// <summary>
        /// Setting an agreement also derives _felvevohely from that agreement's first Felvevohelyek
        /// entry, formatted as "Irsz Nev". It is set to an empty string when there is no agreement,
        /// no list, or an empty list.
        /// </summary>
        public MegallapodasComboItem KivalasztottMegallapodas
        {
            get { return _megallapodasSelector.KivalasztottMegallapodas; }
            set
            {
                _megallapodasSelector.KivalasztottMegallapodas = value;
                if (_megallapodasSelector.KivalasztottMegallapodas != null && _megallapodasSelector.KivalasztottMegallapodas.Megallapodas != null && _megallapodasSelector.KivalasztottMegallapodas.Megallapodas.Felvevohelyek != null)
                {
                    var inrange = _megallapodasSelector.KivalasztottMegallapodas.Megallapodas.Felvevohelyek.FirstOrDefault();
                    if (inrange != null)
                        _felvevohely = String.Format("{0} {1}", inrange.Irsz, inrange.Nev);
                    else
                        _felvevohely = String.Empty;
                }
                else
                {
                    _felvevohely = String.Empty;
                }

                OnPropertyChanged("ValaszthatoSzamlaszamok");
            }
        }

        /// <summary>
        /// Each read returns a new ObservableCollection built from the cached list, so two reads
        /// yield different collection instances with the same items.
        /// </summary>
        public ObservableCollection<MegallapodasComboItem> ValaszthatoMegallapodasok
        {
            get
            {
                if (_valaszthatoMegallapodasok == null)
                {
                    _valaszthatoMegallapodasok = _megallapodasSelector.ValaszthatoMegallapodasok;
                }

                return new ObservableCollection<MegallapodasComboItem>(_valaszthatoMegallapodasok);
            }
        }

        /// <summary>
        /// The validation pattern used by the edited properties: drop the name from _colRendben,
        /// store the value, validate, and on failure re-add the name and notify IsRendben.
        /// </summary>
        public DateTime AtvetelDatum
        {
            get { return _atvetelDatum; }
            set
            {
                _colRendben.Remove("AtvetelDatum");
                _atvetelDatum = value;
                OnPropertyChanged("AtvetelDatum");
                if (!this.Validator.Validate(() => AtvetelDatum).IsValid)
                {
                    _colRendben.Add("AtvetelDatum");
                    IsRendben = false;
                }
            }
        }

        /// <summary>
        /// The earliest acceptable pickup date. IsLehivasos sets it, and BusinessToViewModel uses
        /// it to lift an older stored date.
        /// </summary>
        public DateTime AtvetelDatumKezdo
        {
            get { return _atvetelDatumKezdo; }
            set
            {
                _atvetelDatumKezdo = value;
                OnPropertyChanged(nameof(AtvetelDatumKezdo));
            }
        }

        /// <summary>
        /// Both time names are cleared because they share one rule; this keeps a stale failure
        /// recorded under End from blocking IsRendben after Start fixes the window.
        /// </summary>
        public string AtvetelIdopontStart
        {
            get { return _atvetelIdopontStart; }
            set
            {
                _colRendben.Remove("AtvetelIdopontStart");
                _colRendben.Remove("AtvetelIdopontEnd");
                _atvetelIdopontStart = value;
                OnPropertyChanged("AtvetelIdopontStart");
                if (!this.Validator.Validate(() => AtvetelIdopontStart).IsValid)
                {
                    _colRendben.Add("AtvetelIdopontStart");
                    IsRendben = false;
                }
                // When everything is valid, End is notified too, so its binding re-reads a value
                // whose shared rule may have just passed.
                if (IsRendben) OnPropertyChanged("AtvetelIdopontEnd");
            }
        }

        public string AtvetelIdopontEnd
        {
            get { return _atvetelIdopontEnd; }
            set
            {
                _colRendben.Remove("AtvetelIdopontStart");
                _colRendben.Remove("AtvetelIdopontEnd");
                _atvetelIdopontEnd = value;
                OnPropertyChanged("AtvetelIdopontEnd");
                if (!this.Validator.Validate(() => AtvetelIdopontEnd).IsValid)
                {
                    _colRendben.Add("AtvetelIdopontEnd");
                    IsRendben = false;
                }
                // Mirror of the Start setter: after a valid change, Start is notified so its
                // binding refreshes as well.
                if (IsRendben) OnPropertyChanged("AtvetelIdopontStart");
            }
        }

        /// <summary>
        /// Unlike the date and time setters, the quantity setters validate before they raise
        /// PropertyChanged, so _colRendben is already updated when bindings react.
        /// </summary>
        public string VarhatoMennyiseg_40_alatt
        {
            get { return _varhatoMennyiseg_40_alatt; }
            set
            {
                _colRendben.Remove("VarhatoMennyiseg_40_alatt");
                _varhatoMennyiseg_40_alatt = value;
                if (!this.Validator.Validate(() => VarhatoMennyiseg_40_alatt).IsValid)
                {
                    _colRendben.Add("VarhatoMennyiseg_40_alatt");
                    IsRendben = false;
                }
                OnPropertyChanged("VarhatoMennyiseg_40_alatt");
            }
        }

        public string VarhatoMennyiseg_40_felett
        {
            get { return _varhatoMennyiseg_40_felett; }
            set
            {
                _colRendben.Remove("VarhatoMennyiseg_40_felett");
                _varhatoMennyiseg_40_felett = value;
                if (!this.Validator.Validate(() => VarhatoMennyiseg_40_felett).IsValid)
                {
                    _colRendben.Add("VarhatoMennyiseg_40_felett");
                    IsRendben = false;
                }
                OnPropertyChanged("VarhatoMennyiseg_40_felett");
            }
        }

        public string VarhatoMennyiseg_raklapos
        {
            get { return _varhatoMennyiseg_raklapos; }
            set
            {
                _colRendben.Remove("VarhatoMennyiseg_raklapos");
                _varhatoMennyiseg_raklapos = value;
                if (!this.Validator.Validate(() => VarhatoMennyiseg_raklapos).IsValid)
                {
                    _colRendben.Add("VarhatoMennyiseg_raklapos");
                    IsRendben = false;
                }
                OnPropertyChanged("VarhatoMennyiseg_raklapos");
            }
        }

        public string AlapMeretMeghaladoRaklap
        {
            get { return _alapMeretMeghaladoRaklap; }
            set
            {
                _colRendben.Remove("AlapMeretMeghaladoRaklap");
                _alapMeretMeghaladoRaklap = value;
                if (!this.Validator.Validate(() => AlapMeretMeghaladoRaklap).IsValid)
                {
                    _colRendben.Add("AlapMeretMeghaladoRaklap");
                    IsRendben = false;
                }
                OnPropertyChanged("AlapMeretMeghaladoRaklap");
            }
        }

        public string Raklapcsere
        {
            get { return _raklapcsere; }
            set
            {
                _colRendben.Remove("Raklapcsere");
                _raklapcsere = value;
                if (!this.Validator.Validate(() => Raklapcsere).IsValid)
                {
                    _colRendben.Add("Raklapcsere");
                    IsRendben = false;
                }
                OnPropertyChanged("Raklapcsere");
            }
        }

        public string EgyediKezelesu
        {
            get { return _egyediKezelesu; }
            set
            {
                _colRendben.Remove("EgyediKezelesu");
                _egyediKezelesu = value;
                if (!this.Validator.Validate(() => EgyediKezelesu).IsValid)
                {
                    _colRendben.Add("EgyediKezelesu");
                    IsRendben = false;
                }
                OnPropertyChanged("EgyediKezelesu");
            }
        }

        public string EjszakaiKezb
        {
            get { return _ejszakaiKezb; }
            set
            {
                _colRendben.Remove("EjszakaiKezb");
                _ejszakaiKezb = value;
                if (!this.Validator.Validate(() => EjszakaiKezb).IsValid)
                {
                    _colRendben.Add("EjszakaiKezb");
                    IsRendben = false;
                }
                OnPropertyChanged("EjszakaiKezb");
            }
        }

        public string ExtraKezb
        {
            get { return _extraKezb; }
            set
            {
                _colRendben.Remove("ExtraKezb");
                _extraKezb = value;
                if (!this.Validator.Validate(() => ExtraKezb).IsValid)
                {
                    _colRendben.Add("ExtraKezb");
                    IsRendben = false;
                }
                OnPropertyChanged("ExtraKezb");
            }
        }

        public string Megjegyzes
        {
            get { return _megjegyzes; }
            set
            {
                _megjegyzes = value;
                OnPropertyChanged("Megjegyzes");
            }
        }

        public bool IsCimiratIgeny
        {
            get { return _isCimiratIgeny; }
            set
            {
                _isCimiratIgeny = value;
                OnPropertyChanged("IsCimiratIgeny");
            }
        }

        /// <summary>
        /// Reloads all displayed values whenever the business object asks for it.
        /// </summary>
        void businessObject_UpdateRequired(object sender, EventArgs e)
        {
            BusinessToViewModel();
        }

        /// <summary>
        /// The order matters: the flags come first, and IsLehivasos sets AtvetelDatumKezdo, which
        /// both the date clamp and the date rule depend on. The date must be in place before the
        /// times, because the time rule builds its values on _atvetelDatum.
        /// </summary>
        private void BusinessToViewModel()
        {
            FelveohelyComboLathato = BusinessObject.SzallitasRendeles.FelveohelyComboLathato;
            IsLathatoEloreJelzes = BusinessObject.SzallitasRendeles.IsLathatoEloreJelzes;
            IsLathatoMegrendeles = BusinessObject.SzallitasRendeles.IsLathatoMegrendeles;
            IsEditalhatoMennyiseg = BusinessObject.SzallitasRendeles.IsEditalhatoMennyiseg;
            IsLehivasos = BusinessObject.SzallitasRendeles.IsLehivasos;
            EloreJelzes = BusinessObject.SzallitasRendeles.EloreJelzes;

            // The agreement list is consulted only when the pickup-place combo is shown.
            if (FelveohelyComboLathato)
            {
                // Picks the agreement whose pickup places include one whose "Irsz Nev" text equals
                // the stored Felvevohely, or else the first agreement. First throws if the list is
                // empty.
                KivalasztottMegallapodas = ValaszthatoMegallapodasok.FirstOrDefault(i => i.Megallapodas.Felvevohelyek != null && i.Megallapodas.Felvevohelyek.Any(j => String.Format("{0} {1}", j.Irsz, j.Nev) == BusinessObject.SzallitasRendeles.Felado.Felvevohely)) ?? ValaszthatoMegallapodasok.First();
            }
            // Runs after the agreement selection, so the stored business value replaces the place
            // text derived by the KivalasztottMegallapodas setter.
            Felvevohely = BusinessObject.SzallitasRendeles.Felado.Felvevohely;


            AtvetelDatum = BusinessObject.SzallitasRendeles.Atvetel.Date;
            // Example: for a lehivasos order loaded today with today's date, AtvetelDatumKezdo is
            // tomorrow, so the date is lifted to tomorrow and validated again.
            if (AtvetelDatum < AtvetelDatumKezdo)
                AtvetelDatum = AtvetelDatumKezdo;
            // Start is set before End. On the first load, End is still null, so Start fails and is
            // recorded. Setting End then clears both names and re-runs the shared rule with both
            // values present.
            AtvetelIdopontStart = BusinessObject.SzallitasRendeles.AtvetelidoTol.ToShortTimeString();
            AtvetelIdopontEnd = BusinessObject.SzallitasRendeles.AtvetelidoIg.ToShortTimeString();

            // Integer ToString gives plain digits, which the quantity rules accept when the value
            // is at most 999.
            VarhatoMennyiseg_40_alatt = BusinessObject.SzallitasRendeles.VarhatoMennyiseg_40_alatt.ToString();
            VarhatoMennyiseg_40_felett = BusinessObject.SzallitasRendeles.VarhatoMennyiseg_40_felett.ToString();
            VarhatoMennyiseg_raklapos = BusinessObject.SzallitasRendeles.VarhatoMennyiseg_raklapos.ToString();
            AlapMeretMeghaladoRaklap = BusinessObject.SzallitasRendeles.AlapMeretMeghaladoRaklap.ToString();
            Raklapcsere = BusinessObject.SzallitasRendeles.Raklapcsere.ToString();

            IsCimiratIgeny = BusinessObject.SzallitasRendeles.IsCimiratIgeny;

            EgyediKezelesu = BusinessObject.SzallitasRendeles.EgyediKezelesu.ToString();
            EjszakaiKezb = BusinessObject.SzallitasRendeles.EjszakaiKezb.ToString();
            ExtraKezb = BusinessObject.SzallitasRendeles.ExtraKezb.ToString();
            Megjegyzes = BusinessObject.SzallitasRendeles.Megjegyzes;
        }

        public bool FelveohelyComboLathato
        {
            get { return _felveohelyComboLathato; }
            set
            {
                _felveohelyComboLathato = value;
                OnPropertyChanged("FelveohelyComboLathato");
            }
        }

        /// <summary>
        /// Inverse of BusinessToViewModel. Strings are converted back to numbers and times, and the
        /// selected agreement itself is not written; only the place text is.
        /// </summary>
        private void ViewModelToBusiness()
        {
            BusinessObject.SzallitasRendeles.FelveohelyComboLathato = FelveohelyComboLathato;
            BusinessObject.SzallitasRendeles.EloreJelzes = _eloreJelzes;
            BusinessObject.SzallitasRendeles.Felado.Felvevohely = _felvevohely;
            BusinessObject.SzallitasRendeles.Atvetel = _atvetelDatum;
            // The stored start time is the pickup date combined with the hour, minute and second
            // parsed from the start string. A string that cannot be parsed throws here.
            DateTime idolabel = new DateTime(_atvetelDatum.Year, _atvetelDatum.Month, _atvetelDatum.Day, Convert.ToDateTime(_atvetelIdopontStart).Hour, Convert.ToDateTime(_atvetelIdopontStart).Minute, Convert.ToDateTime(_atvetelIdopontStart).Second);
            BusinessObject.SzallitasRendeles.AtvetelidoTol = idolabel;
            idolabel = new DateTime(_atvetelDatum.Year, _atvetelDatum.Month, _atvetelDatum.Day, Convert.ToDateTime(_atvetelIdopontEnd).Hour, Convert.ToDateTime(_atvetelIdopontEnd).Minute, Convert.ToDateTime(_atvetelIdopontEnd).Second);
            BusinessObject.SzallitasRendeles.AtvetelidoIg = idolabel;
            // toIntDarab turns any string that still fails to parse into 0 instead of throwing.
            BusinessObject.SzallitasRendeles.VarhatoMennyiseg_40_alatt = toIntDarab(_varhatoMennyiseg_40_alatt);
            BusinessObject.SzallitasRendeles.VarhatoMennyiseg_40_felett = toIntDarab(_varhatoMennyiseg_40_felett);
            BusinessObject.SzallitasRendeles.VarhatoMennyiseg_raklapos = toIntDarab(_varhatoMennyiseg_raklapos);
            BusinessObject.SzallitasRendeles.AlapMeretMeghaladoRaklap = toIntDarab(_alapMeretMeghaladoRaklap);
            BusinessObject.SzallitasRendeles.Raklapcsere = toIntDarab(_raklapcsere);
            BusinessObject.SzallitasRendeles.IsCimiratIgeny = _isCimiratIgeny;
            BusinessObject.SzallitasRendeles.EgyediKezelesu = toIntDarab(_egyediKezelesu);
            BusinessObject.SzallitasRendeles.EjszakaiKezb = toIntDarab(_ejszakaiKezb);
            BusinessObject.SzallitasRendeles.ExtraKezb = toIntDarab(_extraKezb);
            BusinessObject.SzallitasRendeles.Megjegyzes = _megjegyzes;
        }

        /// <summary>
        /// Returns an empty string for null. If the input ends with DarabString, a fixed three
        /// characters are cut from the end, and input of length 3 or less becomes empty; other
        /// input is returned unchanged.
        /// </summary>
        private string removeDarab(string sInput)
        {
            string sOutput = sInput;
            if (sInput == null) return "";
            if (sInput.EndsWith(DarabString))
            {
                sOutput = sInput.Length - 3 > 0 ? sInput.Remove(sInput.Length - 3) : "";
            }
            return sOutput;
        }

        /// <summary>
        /// int.TryParse leaves darab at 0 when parsing fails, so unparseable text is stored as 0.
        /// </summary>
        private int toIntDarab(string sInput)
        {
            int darab;
            int.TryParse(removeDarab(sInput), out darab);
            return darab;
        }

        /// <summary>
        /// The page title follows EloreJelzes and switches between two localized captions.
        /// </summary>
        public override string DisplayName
        {
            get
            {
                return EloreJelzes ? Lokalizacio.Instance.GetUIString("SZALLITASELOREJELZES_ADATOK1") : Lokalizacio.Instance.GetUIString("SZALLITASRENDELES_ADATOK1");
            }
        }

        /// <summary>
        /// Moving to the next step is the point where edits are copied into the business object.
        /// </summary>
        public override void WizardOnNext()
        {
            ViewModelToBusiness();
        }

        /// <summary>
        /// This step never offers finishing the wizard.
        /// </summary>
        public override bool WizardCanFinish()
        {
            return false;
        }

        /// <summary>
        /// The localized send caption, shown in upper case.
        /// </summary>
        public override string GetFinishButtonText()
        {
            return Lokalizacio.Instance.GetUIString("KULDES").ToUpper();
        }

        /// <summary>
        /// The wizard's validity check for this step is the _colRendben-based IsRendben flag, not a
        /// fresh run of the rules.
        /// </summary>
        public override bool IsValid()
        {
            return IsRendben;
        }
    }
}
