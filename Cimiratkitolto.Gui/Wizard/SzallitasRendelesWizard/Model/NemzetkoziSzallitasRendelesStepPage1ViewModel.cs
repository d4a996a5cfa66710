/*
 * Backs one page of an international shipment-order wizard step. It copies the order held by the
 * wizard model into bindable text and flag properties, checks each edited field against a rule
 * registered with the shared Validator, and writes the values back when the wizard moves on. Each
 * validated setter re-runs its rule and keeps _colRendben, the list of property names whose rule
 * currently fails; IsRendben, and so IsValid, is true only while that list is empty. WizardOnNext
 * calls ViewModelToBusiness, and an UpdateRequired event from the model reloads every field
 * through BusinessToViewModel.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;
using System.Collections.ObjectModel;
using Cimiratkitolto.Gui.ViewModel.JegyzekNyitas;
using Cimiratkitolto.Model;
namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    /// <summary>
    /// The generic base ties BusinessObject to NemzetkoziSzallitasRendelesWizardModel, whose
    /// SzallitasRendeles is the order this page reads and writes.
    /// </summary>
    public class NemzetkoziSzallitasRendelesStepPage1ViewModel : WizardStepViewModelBase<NemzetkoziSzallitasRendelesWizardModel>
    {
        /// <summary>
        /// Localized unit suffix, loaded on the first construction and then shared by every
        /// instance; removeDarab strips it from quantity text before parsing.
        /// </summary>
        private static string DarabString = null;

        /// <summary>
        /// Holds the selectable agreements and the current choice for the order's Mfeladojegyzek;
        /// KivalasztottMegallapodas and ValaszthatoMegallapodasok read through it.
        /// </summary>
        private readonly NemzetkoziMegallapodasSelector _megallapodasSelector;

        #region UI properties

        private string _alapMeretMeghaladoRaklap;
        private DateTime _atvetelDatum;
        /// <summary>
        /// Earliest pickup date the page allows: today, or tomorrow when the order is lehívásos.
        /// IsLehivasos sets it, and BusinessToViewModel raises an earlier loaded date up to it.
        /// </summary>
        private DateTime _atvetelDatumKezdo;
        /// <summary>
        /// The pickup times are kept as text in the form ToShortTimeString gives; the time rule and
        /// ViewModelToBusiness parse them back with Convert.ToDateTime.
        /// </summary>
        private string _atvetelIdopontEnd;
        private string _atvetelIdopontStart;
        private string _egyediKezelesu;
        private string _ejszakaiKezb;
        private string _extraKezb;
        private bool _eloreJelzes;
        private string _felvevohely;
        private bool _isCimiratIgeny;
        private bool _isEditalhatoMennyiseg;
        private bool _isLathatoEloreJelzes;
        private bool _isLathatoMegrendeles;
        private bool _isLehivasos;
        private string _megjegyzes;
        private string _raklapcsere;
        /// <summary>
        /// Quantities are held as strings so the view can show input that is not yet a number;
        /// their rules require an integer no greater than 999.
        /// </summary>
        private string _varhatoMennyiseg_40_alatt;
        private string _varhatoMennyiseg_40_felett;
        private string _varhatoMennyiseg_raklapos;
        /// <summary>
        /// Names of the properties whose last validation failed. Each validated setter removes its
        /// own name before validating and adds it back only on failure, so a name appears at most
        /// once.
        /// </summary>
        private readonly List<string> _colRendben = new List<string>();
        /// <summary>
        /// Filled from the selector on the first read of ValaszthatoMegallapodasok and reused after
        /// that.
        /// </summary>
        private List<NemzetkoziMegallapodasComboItem> _valaszthatoMegallapodasok;
        private bool _felveohelyComboLathato;


        #endregion

        public NemzetkoziSzallitasRendelesStepPage1ViewModel(NemzetkoziSzallitasRendelesWizardModel businessObject)

            : base(businessObject)
        {

            // The suffix is looked up only while the static is still null, so later pages reuse
            // the first lookup.
            if (DarabString == null)
            {
                DarabString = Lokalizacio.Instance.GetUIString("ROVID_DB");
            }


            // A model-side change reloads the page through BusinessToViewModel.
            businessObject.UpdateRequired += businessObject_UpdateRequired;

            _megallapodasSelector = new NemzetkoziMegallapodasSelector(businessObject.SzallitasRendeles.Mfeladojegyzek);

            // Pickup date rule. Only the date part is compared, so the time of day has no effect.
            // A date before today fails with TIMEVALIDATION6. For a lehívásos order, today also
            // fails, with TIMEVALIDATION7: with today as the 10th, the 10th is rejected and the
            // 11th passes. Any exception becomes TIMEVALID1.
            Validator.AddRule(() => AtvetelDatum, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    var x = AtvetelDatum;

                    var Datum = _atvetelDatum.Date;
                    var mostDatum = DateTime.Now.Date;

                    //Nem lehet múltbeli dátum    
                    if (Datum < mostDatum)
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION6"));
                        return result;
                    }

                    //ha lehívásos, akkor a szállítás legkorábbi ideje a holnap
                    if (_isLehivasos)
                    {
                        if (Datum < mostDatum.AddDays(1))
                        {
                            result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION7"));
                            return result;
                        }
                    }
                }
                catch { result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALID1")); }
                return result;
            });


            // One rule covers both time fields, so it runs when either of them is validated. It
            // puts the two times on the pickup date and then checks, in order, whole hours, the
            // 8–20 hour range and the gap between start and end. The first failing check sets the
            // only error.
            Validator.AddRule(() => AtvetelIdopontStart, () => AtvetelIdopontEnd,
                    () =>
                    {
                        var result = new MvvmValidation.RuleResult();

                        try
                        {
                            DateTime Datum = new DateTime();

                            if (AtvetelIdopontStart != null && AtvetelIdopontEnd != null)
                            {
                                Datum = _atvetelDatum;
                                // Only the hour, minute and second of each parsed string are kept;
                                // the date comes from _atvetelDatum. A string that cannot be
                                // parsed throws, and the catch reports TIMEVALID1.
                                var kezdoido = new DateTime(Datum.Year, Datum.Month, Datum.Day, Convert.ToDateTime(AtvetelIdopontStart).Hour, Convert.ToDateTime(AtvetelIdopontStart).Minute, Convert.ToDateTime(AtvetelIdopontStart).Second);
                                var vegido = new DateTime(Datum.Year, Datum.Month, Datum.Day, Convert.ToDateTime(AtvetelIdopontEnd).Hour, Convert.ToDateTime(AtvetelIdopontEnd).Minute, Convert.ToDateTime(AtvetelIdopontEnd).Second);

                                //egész órákat kell megadni
                                if (vegido.Second != 0 || vegido.Minute != 0 || kezdoido.Second != 0 || kezdoido.Minute != 0)
                                {
                                    result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION3"));
                                    return result;
                                }

                                //8-20 óra közötti időpont  
                                if (kezdoido.Hour < 8 || kezdoido.Hour > 20 || vegido.Hour < 8 || vegido.Hour > 20)
                                {
                                    // Both hours must be from 8 to 20 inclusive, so an end of
                                    // 20:00 is accepted and 21:00 is not.
                                    result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION4"));
                                    return result;
                                }

                                // The start must be at least two hours before the end. For
                                // 08:00–10:00 the test 08:00 > 08:00 is false, so it passes;
                                // 09:00–10:00 fails with TIMEVALIDATION1.
                                if (kezdoido > vegido.AddHours(-2))
                                {
                                    result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALIDATION1"));
                                }
                            }
                            else
                            {
                                // A null start or end counts as invalid rather than being skipped.
                                result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALID1"));
                            }
                        }
                        catch { result.AddError(Lokalizacio.Instance.GetUIString("TIMEVALID1")); }

                        return result;
                    });

            // Quantity under 40: text that does not parse as an int fails with INTVALIDATIONRES1.
            // A parsed value above 999 fails with INTVALIDATIONRES2, filled with the VARMENNY_A
            // label and the bounds 0 and 999. Only the upper bound is tested after parsing.
            Validator.AddRule(() => VarhatoMennyiseg_40_alatt, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    int x;
                    if (!int.TryParse(VarhatoMennyiseg_40_alatt, out x))
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                    else
                    {
                        // Parsing again gives the same value TryParse already put in x.
                        x = int.Parse(VarhatoMennyiseg_40_alatt);
                        if (x > 999) result.AddError(string.Format(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"), Lokalizacio.Instance.GetUIString("VARMENNY_A"), 0, 999));
                    }
                }
                catch { result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1")); }

                return result;
            });

            // Same check for the quantity over 40, labelled VARMENNY_F in the range message.
            Validator.AddRule(() => VarhatoMennyiseg_40_felett, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    int x;
                    if (!int.TryParse(VarhatoMennyiseg_40_felett, out x))
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                    else
                    {
                        x = int.Parse(VarhatoMennyiseg_40_felett);
                        if (x > 999) result.AddError(string.Format(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"), Lokalizacio.Instance.GetUIString("VARMENNY_F"), 0, 999));
                    }
                }
                catch { result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1")); }

                return result;
            });

            // Same check for the palletised quantity, labelled VARMENNY_R.
            Validator.AddRule(() => VarhatoMennyiseg_raklapos, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    int x;
                    if (!int.TryParse(VarhatoMennyiseg_raklapos, out x))
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                    else
                    {
                        x = int.Parse(VarhatoMennyiseg_raklapos);
                        if (x > 999) result.AddError(string.Format(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"), Lokalizacio.Instance.GetUIString("VARMENNY_R"), 0, 999));
                    }
                }
                catch { result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1")); }

                return result;
            });

            // Same check for the oversized-pallet count, labelled NAGYRAKLAPSZAM.
            Validator.AddRule(() => AlapMeretMeghaladoRaklap, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    int x;
                    if (!int.TryParse(AlapMeretMeghaladoRaklap, out x))
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                    else
                    {
                        x = int.Parse(AlapMeretMeghaladoRaklap);
                        if (x > 999) result.AddError(string.Format(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"), Lokalizacio.Instance.GetUIString("NAGYRAKLAPSZAM"), 0, 999));
                    }
                }
                catch { result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1")); }

                return result;
            });




            // Same check for the pallet-exchange count, labelled RAKLAPCSERESZAM.
            Validator.AddRule(() => Raklapcsere, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    int x;
                    if (!int.TryParse(Raklapcsere, out x))
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                    else
                    {
                        x = int.Parse(Raklapcsere);
                        if (x > 999) result.AddError(string.Format(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"), Lokalizacio.Instance.GetUIString("RAKLAPCSERESZAM"), 0, 999));
                    }
                }
                catch { result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1")); }

                return result;
            });

            // Same check for the individually handled count, labelled EGYEDIKEZELES.
            Validator.AddRule(() => EgyediKezelesu, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    int x;
                    if (!int.TryParse(EgyediKezelesu, out x))
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                    else
                    {
                        x = int.Parse(EgyediKezelesu);
                        if (x > 999) result.AddError(string.Format(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"), Lokalizacio.Instance.GetUIString("EGYEDIKEZELES"), 0, 999));
                    }
                }
                catch { result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1")); }

                return result;
            });

            // Same check for EjszakaiKezb, labelled EJSZAKAIKEZB.
            Validator.AddRule(() => EjszakaiKezb, () =>
            {
                var result = new MvvmValidation.RuleResult();
                try
                {
                    int x;
                    if (!int.TryParse(EjszakaiKezb, out x))
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }
                    else
                    {
                        x = int.Parse(EjszakaiKezb);
                        if (x > 999) result.AddError(string.Format(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES2"), Lokalizacio.Instance.GetUIString("EJSZAKAIKEZB"), 0, 999));
                    }
                }
                catch { result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1")); }

                return result;
            });

            // Unlike the other numeric rules, a parse failure and a value above 999 both give the
            // single INTVALIDATIONRES1 message, and there is no try block.
            Validator.AddRule(() => ExtraKezb, () =>
            {
                var result = new MvvmValidation.RuleResult();
                int x;
                if (!int.TryParse(ExtraKezb, out x) || x > 999)
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                return result;
            });


            // Loading runs only after every rule is registered, because each validated setter
            // calls Validator.Validate for its own property as soon as it is assigned.
            BusinessToViewModel();
        }



        #region General


        /// <summary>
        /// Derived only from _colRendben: true when no property is recorded as invalid.
        /// </summary>
        public bool IsRendben
        {
            get
            { return _colRendben.Count == 0; }
            // The assigned value is ignored. Setters write IsRendben = false only to raise the
            // change notification, and the getter recomputes the state.
            set
            {
                OnPropertyChanged("IsRendben");
            }
        }
        #endregion

        #region Lathatosag/Editalhatosag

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


        public bool IsLehivasos
        {
            get { return _isLehivasos; }
            private set
            {
                _isLehivasos = value;
                OnPropertyChanged("IsLehivasos");
                // Keeps the earliest selectable pickup date in step with the lehívásos flag:
                // tomorrow when set, today otherwise.
                AtvetelDatumKezdo = value ? DateTime.Today.AddDays(1) : DateTime.Today;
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

        #endregion Editalhatosag

        #region Felvevőhely és Megállapodás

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
        /// Stores the choice in the selector and derives the pickup-place text from the agreement's
        /// first Felvevohely entry. A null choice, a null agreement, a null list or an empty list
        /// gives an empty string.
        /// </summary>
        public NemzetkoziMegallapodasComboItem KivalasztottMegallapodas
        {
            get { return _megallapodasSelector.KivalasztottMegallapodas; }
            set
            {
                _megallapodasSelector.KivalasztottMegallapodas = value;
                if (_megallapodasSelector.KivalasztottMegallapodas != null && _megallapodasSelector.KivalasztottMegallapodas.Megallapodas != null
                    && _megallapodasSelector.KivalasztottMegallapodas.Megallapodas.Felvevohelyek != null)
                {
                    NemzetkoziFelvevohelyEntity felveohely = _megallapodasSelector.KivalasztottMegallapodas.Megallapodas.Felvevohelyek.FirstOrDefault();
                    if (felveohely != null)
                    {
                        // The text is the postal code and name joined by a single space;
                        // BusinessToViewModel matches stored values against this same format.
                        _felvevohely = string.Format("{0} {1}", felveohely.Irsz, felveohely.Nev);
                    }
                    else
                    {
                        _felvevohely = string.Empty;
                    }
                }
                else
                {
                    _felvevohely = string.Empty;
                }
                // The backing field is set directly, so this setter raises no Felvevohely
                // notification; it notifies ValaszthatoSzamlaszamok instead.
                OnPropertyChanged("ValaszthatoSzamlaszamok");
            }
        }

        /// <summary>
        /// Each read returns a new ObservableCollection copied from the cached list, so two reads
        /// give two separate collections with the same items.
        /// </summary>
        public ObservableCollection<NemzetkoziMegallapodasComboItem> ValaszthatoMegallapodasok
        {
            get
            {
                if (_valaszthatoMegallapodasok == null)
                {
                    _valaszthatoMegallapodasok = _megallapodasSelector.ValaszthatoMegallapodasok;
                }
                return new ObservableCollection<NemzetkoziMegallapodasComboItem>(_valaszthatoMegallapodasok);
            }
        }

        #endregion Felvevőhely és Megállapodás

        #region Adatok

        public DateTime AtvetelDatum
        {
            get
            {
                return _atvetelDatum;
            }
            // Validated setter pattern: clear this property's failure mark, store the value,
            // notify, then run only this property's rule and record a failure.
            set
            {
                _colRendben.Remove("AtvetelDatum");
                _atvetelDatum = value;
                OnPropertyChanged("AtvetelDatum");
                if (!Validator.Validate(() => AtvetelDatum).IsValid)
                {
                    _colRendben.Add("AtvetelDatum");
                    // Assigning false here only raises the IsRendben notification, since the
                    // getter reads _colRendben.
                    IsRendben = false;
                }
            }
        }


        public DateTime AtvetelDatumKezdo
        {
            get { return _atvetelDatumKezdo; }
            set
            {
                _atvetelDatumKezdo = value;
                OnPropertyChanged("AtvetelDatumKezdo");
            }
        }

        public string AtvetelIdopontStart
        {
            get
            {
                return _atvetelIdopontStart;
            }
            set
            {
                // Both names are cleared because the shared time rule decides the validity of the
                // start and the end together.
                _colRendben.Remove("AtvetelIdopontStart");
                _colRendben.Remove("AtvetelIdopontEnd");
                _atvetelIdopontStart = value;
                OnPropertyChanged("AtvetelIdopontStart");
                if (!Validator.Validate(() => AtvetelIdopontStart).IsValid)
                {
                    _colRendben.Add("AtvetelIdopontStart");
                    IsRendben = false;
                }
                // When nothing is invalid, a change notification for the end lets the view query
                // that field again and drop an error it still shows from earlier.
                if (IsRendben) //mindkettőt nem lehet egyszerre validálni, mert akkor hibásnak írja ki.
                { OnPropertyChanged("AtvetelIdopontEnd"); }
            }
        }



        public string AtvetelIdopontEnd
        {
            get
            {
                return _atvetelIdopontEnd;
            }
            set
            {
                // Mirrors the start setter: the shared rule is run through the end property, and
                // the start is re-notified when the page is fully valid.
                _colRendben.Remove("AtvetelIdopontStart");
                _colRendben.Remove("AtvetelIdopontEnd");
                _atvetelIdopontEnd = value;
                OnPropertyChanged("AtvetelIdopontEnd");
                if (!Validator.Validate(() => AtvetelIdopontEnd).IsValid)
                {
                    _colRendben.Add("AtvetelIdopontEnd");
                    IsRendben = false;
                }

                if (IsRendben) //mindkettőt nem lehet egyszerre validálni, mert akkor hibásnak írja ki.
                { OnPropertyChanged("AtvetelIdopontStart"); }
            }
        }

        /// <summary>
        /// Same validated pattern as AtvetelDatum, except that the change notification is raised
        /// after validation.
        /// </summary>
        public string VarhatoMennyiseg_40_alatt
        {
            get
            { return _varhatoMennyiseg_40_alatt; }
            set
            {
                _colRendben.Remove("VarhatoMennyiseg_40_alatt");


                _varhatoMennyiseg_40_alatt = value;

                if (!Validator.Validate(() => VarhatoMennyiseg_40_alatt).IsValid)
                {
                    _colRendben.Add("VarhatoMennyiseg_40_alatt");
                    IsRendben = false;
                }


                OnPropertyChanged("VarhatoMennyiseg_40_alatt");
            }
        }

        public string VarhatoMennyiseg_40_felett
        {
            get
            { return _varhatoMennyiseg_40_felett; }
            set
            {
                _colRendben.Remove("VarhatoMennyiseg_40_felett");


                _varhatoMennyiseg_40_felett = value;

                if (!Validator.Validate(() => VarhatoMennyiseg_40_felett).IsValid)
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

                if (!Validator.Validate(() => VarhatoMennyiseg_raklapos).IsValid)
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

                if (!Validator.Validate(() => AlapMeretMeghaladoRaklap).IsValid)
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

                if (!Validator.Validate(() => Raklapcsere).IsValid)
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

                if (!Validator.Validate(() => EgyediKezelesu).IsValid)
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

                if (!Validator.Validate(() => EjszakaiKezb).IsValid)
                {
                    _colRendben.Add("EjszakaiKezb");
                    IsRendben = false;
                }


                OnPropertyChanged("EjszakaiKezb");
            }
        }


        /// <summary>
        /// Validated like the other counts, but by the ExtraKezb rule, which gives one message for
        /// any failure.
        /// </summary>
        public string ExtraKezb
        {
            get
            {
                return _extraKezb;
            }
            set
            {
                _colRendben.Remove("ExtraKezb");
                _extraKezb = value;

                if (!Validator.Validate(() => ExtraKezb).IsValid)
                {
                    _colRendben.Add("ExtraKezb");
                    IsRendben = false;
                }

                OnPropertyChanged("ExtraKezb");
            }
        }

        /// <summary>
        /// Not validated, so it never affects IsRendben.
        /// </summary>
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
        #endregion

        #region dataBinding




        /// <summary>
        /// Reloads every bound value from the model when the model signals that an update is
        /// needed.
        /// </summary>
        private void businessObject_UpdateRequired(object sender, EventArgs e)
        {
            BusinessToViewModel();
        }

        /// <summary>
        /// Assignments go through the property setters, so each one notifies the view and the
        /// validated ones re-run their rules and update _colRendben.
        /// </summary>
        private void BusinessToViewModel()
        {
            FelveohelyComboLathato = BusinessObject.SzallitasRendeles.FelveohelyComboLathato;
            IsLathatoEloreJelzes = BusinessObject.SzallitasRendeles.IsLathatoEloreJelzes;
            IsLathatoMegrendeles = BusinessObject.SzallitasRendeles.IsLathatoMegrendeles;
            IsEditalhatoMennyiseg = BusinessObject.SzallitasRendeles.IsEditalhatoMennyiseg;
            // IsLehivasos is assigned before AtvetelDatum, so AtvetelDatumKezdo already holds the
            // right minimum when the date is compared below.
            IsLehivasos = BusinessObject.SzallitasRendeles.IsLehivasos;
            EloreJelzes = BusinessObject.SzallitasRendeles.EloreJelzes;

            if (FelveohelyComboLathato)
            {
                // Picks the agreement that has a pickup place whose "Irsz Nev" text equals the
                // order's stored Felvevohely. With no match it falls back to the first agreement,
                // and First throws when the list is empty.
                KivalasztottMegallapodas = ValaszthatoMegallapodasok.FirstOrDefault(i => i.Megallapodas.Felvevohelyek != null
                    && i.Megallapodas.Felvevohelyek.Any(j => string.Format("{0} {1}", j.Irsz, j.Nev) == BusinessObject.SzallitasRendeles.Felado.Felvevohely))
                    ?? ValaszthatoMegallapodasok.First();
            }
            // The displayed pickup place is then set from the order itself, replacing the text the
            // agreement setter derived.
            Felvevohely = BusinessObject.SzallitasRendeles.Felado.Felvevohely;

            // The date is assigned first and then raised to the minimum. With a stored date of
            // yesterday and a non-lehívásos order, the rule reports an error, and the second
            // assignment to today clears it.
            AtvetelDatum = BusinessObject.SzallitasRendeles.Atvetel.Date;
            if (AtvetelDatum < AtvetelDatumKezdo)
            {
                AtvetelDatum = AtvetelDatumKezdo;
            }
            // Times are turned into short-time strings in the current culture, the same form the
            // time rule parses back.
            AtvetelIdopontStart = BusinessObject.SzallitasRendeles.AtvetelidoTol.ToShortTimeString();
            AtvetelIdopontEnd = BusinessObject.SzallitasRendeles.AtvetelidoIg.ToShortTimeString();
            // Integer counts become their decimal text; the setters then validate them against the
            // 0–999 message.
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


        /// <summary>
        /// Taken from the order; when true, BusinessToViewModel chooses an agreement for the combo.
        /// </summary>
        public bool FelveohelyComboLathato
        {
            get
            {
                return _felveohelyComboLathato;
            }
            set
            {
                _felveohelyComboLathato = value;
                OnPropertyChanged("FelveohelyComboLathato");
            }
        }

        /// <summary>
        /// Writes the page back to the order. It reads the backing fields, so no rule runs here,
        /// and it assumes the time strings still parse.
        /// </summary>
        private void ViewModelToBusiness()
        {
            BusinessObject.SzallitasRendeles.FelveohelyComboLathato = FelveohelyComboLathato;
            BusinessObject.SzallitasRendeles.EloreJelzes = _eloreJelzes;
            BusinessObject.SzallitasRendeles.Felado.Felvevohely = _felvevohely;

            BusinessObject.SzallitasRendeles.Atvetel = _atvetelDatum;
            // The stored start and end combine the pickup date with the hour, minute and second of
            // the time text.
            var X = new DateTime(_atvetelDatum.Year, _atvetelDatum.Month, _atvetelDatum.Day, Convert.ToDateTime(_atvetelIdopontStart).Hour, Convert.ToDateTime(_atvetelIdopontStart).Minute, Convert.ToDateTime(_atvetelIdopontStart).Second);
            BusinessObject.SzallitasRendeles.AtvetelidoTol = X;
            X = new DateTime(_atvetelDatum.Year, _atvetelDatum.Month, _atvetelDatum.Day, Convert.ToDateTime(_atvetelIdopontEnd).Hour, Convert.ToDateTime(_atvetelIdopontEnd).Minute, Convert.ToDateTime(_atvetelIdopontEnd).Second);
            BusinessObject.SzallitasRendeles.AtvetelidoIg = X;
            // Each count goes through toIntDarab, so text that does not parse is stored as 0.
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
        /// Null becomes an empty string. When the text ends with DarabString, three characters are
        /// cut from the end, and text of three characters or fewer becomes empty. Other text is
        /// returned unchanged.
        /// </summary>
        private string removeDarab(string sInput)
        {
            string s = sInput;
            if (sInput == null) { return ""; }

            if (sInput.EndsWith(DarabString))
            {
                s = sInput.Length - 3 > 0 ? sInput.Remove(sInput.Length - 3) : "";
            }
            return s;
        }

        /// <summary>
        /// TryParse leaves X at 0 on failure, so empty or non-numeric text yields 0 rather than an
        /// exception.
        /// </summary>
        private int toIntDarab(string sInput)
        {
            int X;
            int.TryParse(removeDarab(sInput), out X);
            return X;
        }
        #endregion

        #region WizardStepViewModelBase impl

        /// <summary>
        /// The page title follows the pre-notice flag: SZALLITASELOREJELZES_ADATOK1 when
        /// EloreJelzes is set, SZALLITASRENDELES_ADATOK1 otherwise.
        /// </summary>
        public override string DisplayName
        {
            get
            {
                if (EloreJelzes)
                {
                    return Lokalizacio.Instance.GetUIString("SZALLITASELOREJELZES_ADATOK1");
                }

                return Lokalizacio.Instance.GetUIString("SZALLITASRENDELES_ADATOK1");
            }
        }

        /// <summary>
        /// Moving to the next step commits the page's values to the order.
        /// </summary>
        public override void WizardOnNext()
        {
            ViewModelToBusiness();
        }

        /// <summary>
        /// This page never allows finishing the wizard.
        /// </summary>
        public override bool WizardCanFinish()
        {
            return false;
        }

        public override string GetFinishButtonText()
        {
            // The localized send label, upper-cased in the current culture.
            return Lokalizacio.Instance.GetUIString("KULDES").ToUpper();
        }

        /// <summary>
        /// Reports the running result kept by the setters; it runs no rule itself.
        /// </summary>
        public override bool IsValid()
        {
            return IsRendben;
        }

        #endregion

    }
}
