/*
 * View model for a wizard step that edits service-related basic settings, reading and writing
 * straight through to BusinessObject.Alapbeallitas. Boolean and string properties write the model
 * and raise change notifications, and the radio-style groups also notify their siblings. The
 * constructor builds eighteen extra-service panels, indexes them by code and routes their changes
 * into "code;0" or "code;1" entries in the Kulonszolgaltatasok list. BeforeShow rebuilds the panel
 * states from that list. The EUtDij surcharge must lie between 0 and 100; IsValid stores the
 * validation result on the business object, and WizardCanFinish reads it back.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Cimiratkitolto.Model;
using Cimiratkitolto.Logic.Common;
using System.Runtime.CompilerServices;
using Cimiratkitolto.DataRepository;
using Telerik.Windows.Controls;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;

namespace Cimiratkitolto.Gui.Wizard.Alapbeallitasok.Model
{
    public class _1StepViewModel : WizardStepViewModelBase<AlapbeallitasokWizardModel>
    {

        /// <summary>
        /// Maps each service code to the same panel instance held by the matching property. The
        /// change handler and SetKulonszolgaltatasok look panels up here by code, so an unknown
        /// code throws KeyNotFoundException.
        /// </summary>
        Dictionary<string, ucKulonszolgaltatasBeallitas> _kulonszolgaltatasBeallitasItems;

        public override void WizardOnNext()
        {
            
        }

        public _1StepViewModel(AlapbeallitasokWizardModel businessObject) : base(businessObject)
        {
            // The rule checks the EUtDij getter, which formats the stored double. It does not see
            // the text the user typed, so unparsable input has already become 0 and passes. For
            // example, "150" is stored as 150 and fails, while "abc" is stored as 0 and passes.
            // The message fills "100" into the localized template.
            Validator.AddRule(() => EUtDij, () =>
            {
                double outValue;
                var valid = false;
                if (double.TryParse(EUtDij, out outValue))
                {
                    if (outValue >= 0 && outValue <= 100)
                    {
                        valid = true;
                    }
                }
                return MvvmValidation.RuleResult.Assert(valid, string.Format(Lokalizacio.Instance.GetUIString("E_UTDIJ_MAXIMUM_KARAKTER"), "100"));
            });
            // The validation rule is registered before the panels are built. Both are set up once
            // per view model instance.
            InitKulonszolgaltatasPanel();
        }

        public override string DisplayName
        {
            // Joins three localized captions with " / " to build a breadcrumb-style title for the
            // step.
            get { return string.Format("{0} / {1} / {2}", Lokalizacio.Instance.GetUIString("BEALLITASOK"), Lokalizacio.Instance.GetUIString("ALAPBEALLITASOK_KARBANTARTASA"), Lokalizacio.Instance.GetUIString("SZOLGALTATASOK")); }
        }

        /// <summary>
        /// All eighteen panels are created in InitKulonszolgaltatasPanel. The dictionary and event
        /// subscriptions keep those first instances, so assigning a new panel through a setter is
        /// not seen by the handler or by SetKulonszolgaltatasok.
        /// </summary>
        public ucKulonszolgaltatasBeallitas Idogarancia { get; set; }
        public ucKulonszolgaltatasBeallitas AtfutasiIdo1 { get; set; }
        public ucKulonszolgaltatasBeallitas AlkalmiAtvevo { get; set; }
        public ucKulonszolgaltatasBeallitas SajatKezbe { get; set; }
        public ucKulonszolgaltatasBeallitas Terjedelmes { get; set; }
        public ucKulonszolgaltatasBeallitas EgyediKezeles { get; set; }
        public ucKulonszolgaltatasBeallitas Szombati { get; set; }
        public ucKulonszolgaltatasBeallitas Ejszakai { get; set; }
        public ucKulonszolgaltatasBeallitas Aruhazi { get; set; }
        public ucKulonszolgaltatasBeallitas Teteles { get; set; }
        public ucKulonszolgaltatasBeallitas Zsilipes { get; set; }
        public ucKulonszolgaltatasBeallitas Torekeny { get; set; }
        public ucKulonszolgaltatasBeallitas Tertiveveny { get; set; }
        public ucKulonszolgaltatasBeallitas DokMenedzsment { get; set; }
        public ucKulonszolgaltatasBeallitas CimzettFizet { get; set; }
        public ucKulonszolgaltatasBeallitas Raklapcsere { get; set; }
        public ucKulonszolgaltatasBeallitas PostaiLezaras { get; set; }
        public ucKulonszolgaltatasBeallitas ExtraKezeles { get; set; }

        public bool SzallitmanyEgyuttesKezbesitese
        {
            get { return BusinessObject.Alapbeallitas.SzallitmanyEgyuttesKezbesitese; }
            set
            {
                BusinessObject.Alapbeallitas.SzallitmanyEgyuttesKezbesitese = value;
                OnPropertyChanged("SzallitmanyEgyuttesKezbesitese");
            }
        }

        public bool SzallitasiDij
        {
            get { return BusinessObject.Alapbeallitas.SzallitasiDij; }
            set
            {
                BusinessObject.Alapbeallitas.SzallitasiDij = value;

                // Turning the fee off resets the surcharge through the EUtDij setter, which stores
                // 0 and re-runs its validation. Turning it on leaves the current surcharge
                // unchanged.
                if (value == false)
                {
                    EUtDij = "0";
                }
                OnPropertyChanged("SzallitasiDij");
            }
        }

        public bool NetCsomagDijazas
        {
            get 
            {

                // The model keeps this flag as a string. A null, empty or "0" value reads as
                // false, and any other value, for example "1" or "2", reads as true. The setter
                // only ever writes "1" or "0".
                if (String.IsNullOrEmpty(BusinessObject.Alapbeallitas.NetCsomagDijazas))
                {
                    return false;
                }
                if(BusinessObject.Alapbeallitas.NetCsomagDijazas=="0")
                {
                    return false;
                }
                return true;
            }
            set
            {
                BusinessObject.Alapbeallitas.NetCsomagDijazas = value == true ? "1" : "0";
                OnPropertyChanged("NetCsomagDijazas");
            }
        }

        public bool AlapertelmezettKulonszolgaltatasokImport
        {
            get { return BusinessObject.Alapbeallitas.AlapertelmezettKulonszolgaltatasokImport; }
            set
            {
                BusinessObject.Alapbeallitas.AlapertelmezettKulonszolgaltatasokImport = value;
                OnPropertyChanged("AlapertelmezettKulonszolgaltatasokImport");
            }
        }

        public String EUtDij
        {
            // Returns the stored double formatted with the current culture, so the text shown can
            // differ from what was typed; "5.50" comes back as "5.5".
            get { return BusinessObject.Alapbeallitas.EUtDijFelar.ToString(); }
            set
            {
                double outValue;
                // If TryParse fails, outValue is 0, so invalid text silently stores 0 rather than
                // keeping the previous value. Validation then runs on the stored number before the
                // change is announced.
                double.TryParse(value, out outValue);
                BusinessObject.Alapbeallitas.EUtDijFelar = outValue;
                Validator.Validate("EUtDij");
                OnPropertyChanged("EUtDij");
            }
        }

        public bool UV_AT
        {
            get { return BusinessObject.Alapbeallitas.UtanvetelKezelese == "UV_AT"; }
            // The setter ignores the incoming value and always selects "UV_AT". It notifies both
            // properties so the UV_KP binding refreshes and the pair behaves like radio buttons
            // sharing one model field.
            set
            {
                BusinessObject.Alapbeallitas.UtanvetelKezelese = "UV_AT";
                OnPropertyChanged("UV_AT");
                OnPropertyChanged("UV_KP");
            }
        }
        public bool UV_KP
        {
            get { return BusinessObject.Alapbeallitas.UtanvetelKezelese == "UV_KP"; }
            // Mirror of UV_AT. It always writes "UV_KP" and notifies both, so exactly one of the
            // pair reads true whenever the field holds one of these two codes. If it holds
            // anything else, both read false.
            set
            {
                BusinessObject.Alapbeallitas.UtanvetelKezelese = "UV_KP";
                OnPropertyChanged("UV_AT");
                OnPropertyChanged("UV_KP");
            }
        }

        public bool OrzIdo0
        {
            get { return BusinessObject.Alapbeallitas.OrzesiIdo == "0"; }
            // The three retention-time properties share the OrzesiIdo field. Each setter writes
            // its own value ("0", "5" or "10") regardless of the bool passed, and raises all three
            // notifications so only the matching option shows as selected.
            set
            {
                BusinessObject.Alapbeallitas.OrzesiIdo = "0";
                OnPropertyChanged("OrzIdo0");
                OnPropertyChanged("OrzIdo5");
                OnPropertyChanged("OrzIdo10");
            }
        }

        public bool OrzIdo5
        {
            get { return BusinessObject.Alapbeallitas.OrzesiIdo == "5"; }
            set
            {
                BusinessObject.Alapbeallitas.OrzesiIdo = "5";
                OnPropertyChanged("OrzIdo0");
                OnPropertyChanged("OrzIdo5");
                OnPropertyChanged("OrzIdo10");
            }
        }

        public bool OrzIdo10
        {
            get { return BusinessObject.Alapbeallitas.OrzesiIdo == "10"; }
            set
            {
                BusinessObject.Alapbeallitas.OrzesiIdo = "10";
                OnPropertyChanged("OrzIdo0");
                OnPropertyChanged("OrzIdo5");
                OnPropertyChanged("OrzIdo10");
            }
        }

        private void Validate()
        {
            // ValidateAll runs every registered rule, which here is only the EUtDij range rule. It
            // stores the outcome on the business object so other steps or the wizard can read it.
            var validationResult = Validator.ValidateAll();
            BusinessObject.IsValid = validationResult.IsValid;
        }

        public override bool IsValid()
        {
            // Revalidates on every call, so the result reflects the current surcharge rather than
            // a cached value.
            Validate();
            return BusinessObject.IsValid;
        }

        public override bool WizardCanFinish()
        {
            // Does not revalidate. It returns whatever the most recent Validate call stored, so it
            // depends on IsValid having run first.
            return BusinessObject.IsValid;

        }
        public override void BeforeShow()
        {
            // Panel states are rebuilt from the model's Kulonszolgaltatasok list before the base
            // class handles the show, so changes made to the list elsewhere appear each time the
            // step is displayed.
            SetKulonszolgaltatasok();
            base.BeforeShow();
        }


        private void InitKulonszolgaltatasPanel()
        {
            // Each panel gets a localized caption, its service code and an icon, which is null
            // when no matching image file exists. The code must match the dictionary key, because
            // the change event reports the code back to the handler.
            Idogarancia = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_IDO"),
                KszolgKod = "K_IDO",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_IDO")
            };
            AtfutasiIdo1 = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_IDO1"),
                KszolgKod = "K_IDO1",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_IDO1")
            };
            AlkalmiAtvevo = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_ALA"),
                KszolgKod = "K_ALA",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_ALA")
            };
            SajatKezbe = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_SKZ"),
                KszolgKod = "K_SKZ",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_SKZ")
            };
            Terjedelmes = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_TER"),
                KszolgKod = "K_TER",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_TER")
            };
            EgyediKezeles = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_EKE"),
                KszolgKod = "K_EKE",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_EKE")
            };
            Szombati = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_MSZ"),
                KszolgKod = "K_MSZ",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_MSZ")
            };
            Ejszakai = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_ESZ"),
                KszolgKod = "K_ESZ",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_ESZ")
            };
            Aruhazi = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_AAA"),
                KszolgKod = "K_AAA",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_AAA")
            };
            Teteles = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_AAT"),
                KszolgKod = "K_AAT",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_AAT")
            };
            Zsilipes = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_ZSK"),
                KszolgKod = "K_ZSK",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_ZSK")
            };
            Torekeny = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_TOR"),
                KszolgKod = "K_TOR",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_TOR")
            };
            Tertiveveny = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_TEV"),
                KszolgKod = "K_TEV",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_TEV")
            };
            DokMenedzsment = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_DOK"),
                KszolgKod = "K_DOK",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_DOK")
            };
            CimzettFizet = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_BER"),
                KszolgKod = "K_BER",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_BER")
            };
            Raklapcsere = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_RLC"),
                KszolgKod = "K_RLC",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_RLC")
            };
            PostaiLezaras = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_LEZ"),
                KszolgKod = "K_LEZ",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_LEZ")
            };
            ExtraKezeles = new ucKulonszolgaltatasBeallitas
            {
                Megnevezes = Lokalizacio.Instance.GetUIString("K_EXT"),
                KszolgKod = "K_EXT",
                Ikon = KulonszolgaltatasIkonBeolvasasa("K_EXT")
            };
            // The keys must match each panel's KszolgKod. The handler indexes "K_IDO" and "K_IDO1"
            // directly, so those two entries must stay present.
            _kulonszolgaltatasBeallitasItems = new Dictionary<string, ucKulonszolgaltatasBeallitas>
            {
                {"K_IDO", Idogarancia},
                {"K_IDO1", AtfutasiIdo1},
                {"K_ALA", AlkalmiAtvevo},
                {"K_SKZ", SajatKezbe},
                {"K_TER", Terjedelmes},
                {"K_EKE", EgyediKezeles},
                {"K_MSZ", Szombati},
                {"K_ESZ", Ejszakai},
                {"K_AAA", Aruhazi},
                {"K_AAT", Teteles},
                {"K_ZSK", Zsilipes},
                {"K_TOR", Torekeny},
                {"K_TEV", Tertiveveny},
                {"K_DOK", DokMenedzsment},
                {"K_BER", CimzettFizet},
                {"K_RLC", Raklapcsere},
                {"K_LEZ", PostaiLezaras},
                {"K_EXT", ExtraKezeles}
                };


            // All panels share one handler, which tells them apart by the service code carried in
            // the event arguments rather than by sender.
            Idogarancia.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            AtfutasiIdo1.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            AlkalmiAtvevo.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            SajatKezbe.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            Terjedelmes.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            EgyediKezeles.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            Szombati.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            Ejszakai.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            Aruhazi.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            Teteles.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            Zsilipes.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            Torekeny.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            Tertiveveny.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            DokMenedzsment.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            CimzettFizet.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            Raklapcsere.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            PostaiLezaras.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
            ExtraKezeles.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
        }


        private void KulonszolgaltatasBeallitasValtozott(object sender, ucKulonszolgaltatasBeallitas.KulonszolgaltatasValtozottEventArgs e)
        {
            if (!String.IsNullOrEmpty(e.KulonszolgaltasKod))
            {
                // Computes the opposite state used to keep K_IDO and K_IDO1 mutually exclusive.
                // Megjelenhet maps to Kivalasztott, and any other status, including Tiltott, maps
                // to Megjelenhet.
                var kulonszolgBeallitasStatus =  e.Status == KulonszolgBeallitasStatus.Megjelenhet ? KulonszolgBeallitasStatus.Kivalasztott : KulonszolgBeallitasStatus.Megjelenhet;
                if (e.KulonszolgaltasKod == "K_IDO")
                {
                    // When K_IDO changes, K_IDO1 takes the opposite status, and K_IDO is recorded
                    // with its own new status. Only K_IDO is written to the list.
                    _kulonszolgaltatasBeallitasItems["K_IDO1"].Status = kulonszolgBeallitasStatus;
                    KulonszolgbolString(e.KulonszolgaltasKod, e.Status);
                }
                else if (e.KulonszolgaltasKod == "K_IDO1")
                {
                    // When K_IDO1 changes, K_IDO takes the opposite status, and the list records
                    // K_IDO with that opposite status, never K_IDO1 itself. For example, K_IDO1
                    // becoming Megjelenhet stores "K_IDO;1".
                    _kulonszolgaltatasBeallitasItems["K_IDO"].Status = kulonszolgBeallitasStatus;
                    KulonszolgbolString("K_IDO", kulonszolgBeallitasStatus);
                }
                else
                {
                    // Every other service is recorded exactly as the panel reports it.
                    KulonszolgbolString(e.KulonszolgaltasKod, e.Status);
                }
            }
        }

        /// <summary>
        /// Különszolgáltatás kód;forma string feltöltése
        /// </summary>
        private void KulonszolgbolString(string kod, KulonszolgBeallitasStatus status)
        {
            // Removes any earlier entry for this code in either form, so a code has at most one
            // entry after the add below.
            if (BusinessObject.Alapbeallitas.Kulonszolgaltatasok.Contains(String.Format("{0};0", kod)) || BusinessObject.Alapbeallitas.Kulonszolgaltatasok.Contains(String.Format("{0};1", kod)))
            {
                BusinessObject.Alapbeallitas.Kulonszolgaltatasok.Remove(String.Format("{0};0", kod));
                BusinessObject.Alapbeallitas.Kulonszolgaltatasok.Remove(String.Format("{0};1", kod));
            }
            // Megjelenhet stores "kod;0" and Kivalasztott stores "kod;1", so "K_TOR" selected
            // becomes "K_TOR;1". Any other status, such as Tiltott, adds nothing, which leaves the
            // code absent from the list.
            switch (status)
            {
                case KulonszolgBeallitasStatus.Megjelenhet:
                    BusinessObject.Alapbeallitas.Kulonszolgaltatasok.Add(String.Format("{0};0", kod));
                    break;
                case KulonszolgBeallitasStatus.Kivalasztott:
                    BusinessObject.Alapbeallitas.Kulonszolgaltatasok.Add(String.Format("{0};1", kod));
                    break;
            }
        }

        private void SetKulonszolgaltatasok()
        {
            foreach (var item in _kulonszolgaltatasBeallitasItems.Values)
            {
                // Every panel starts as Tiltott, so any code without an entry in the list stays
                // disabled after the rebuild.
                item.Status = KulonszolgBeallitasStatus.Tiltott;
            }
            foreach (var item in BusinessObject.Alapbeallitas.Kulonszolgaltatasok)
            {
                try
                {
                    // Entries without a semicolon are skipped. With one, the text before it is the
                    // code and the text after it is the form. Only "1" means Kivalasztott; "0" or
                    // any other value means Megjelenhet.
                    if (!String.IsNullOrEmpty(item) && item.Contains(";"))
                    {
                        var kod = item.Split(';')[0];
                        var forma = item.Split(';')[1];

                        // If the same code appears more than once, the later entry wins. An
                        // unknown code throws on the dictionary lookup, and the empty catch skips
                        // that entry so the rest are still applied.
                        _kulonszolgaltatasBeallitasItems[kod].Status = forma == "1" ? KulonszolgBeallitasStatus.Kivalasztott : KulonszolgBeallitasStatus.Megjelenhet;
                        if (kod == "K_IDO")
                        {
                            // Restores the mutual exclusion from the stored K_IDO entry. "K_IDO;1"
                            // leaves K_IDO1 as Megjelenhet, and "K_IDO;0" leaves K_IDO1 as
                            // Kivalasztott.
                            _kulonszolgaltatasBeallitasItems["K_IDO1"].Status = forma == "1" ? KulonszolgBeallitasStatus.Megjelenhet: KulonszolgBeallitasStatus.Kivalasztott;
                        }
                    }
                }
                catch { }
            }
            Idogarancia.PanelValtozott += KulonszolgaltatasBeallitasValtozott;
        }

        private BitmapImage KulonszolgaltatasIkonBeolvasasa(String szolgaltatasKod)
        {
            BitmapImage bitmapImage = null;
            // Icons are looked up as install path, then Ikonok, then the service code with a .jpg
            // extension. For example, K_TOR resolves to "{install}/Ikonok/K_TOR.jpg".
            String path = String.Format(@"{0}/Ikonok/{1}.jpg", Cimiratkitolto.Model.Infrastructure.ApplicationInstallPath, szolgaltatasKod);

            // A missing file yields null instead of an exception, so a panel can have no icon.
            if (System.IO.File.Exists(path))
            {
                bitmapImage = new BitmapImage();
                bitmapImage.BeginInit();
                bitmapImage.UriSource = new Uri(String.Format("file:///{0}", path), UriKind.RelativeOrAbsolute);
                bitmapImage.EndInit();
            }
            return bitmapImage;
        }
    }
}
