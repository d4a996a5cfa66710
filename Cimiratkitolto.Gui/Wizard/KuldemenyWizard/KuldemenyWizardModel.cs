using System;
using System.Collections.Generic;
using System.ComponentModel;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Wizard.WizardControl;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using ZallaZa.DralaTo;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard
{
    /// <summary>
    /// Wizard business object for one domestic item (the twin of NemzetkoziKuldemenyWizardModel):
    /// holds the item, its list, the mode and the settings that InitWizard loads.
    /// </summary>
    public class KuldemenyWizardModel : INotifyPropertyChanged, IWizardBusinessObject
    {
        #region fields

        private CimiratNyomtatasBeallitas _CimiratBeallitasok;
        private Cimiratkitolto.Model.Alapbeallitasok _alapbeallitasok;
        private BeallitasokManager _beallitasokManager;
        private Feladojegyzek _feladojegyzek;
        private PartnerEntity _importPartner;
        private Kuldemeny _kuldemeny;
        private ucPartnerAdatokViewModel _partnerAdatokView;
        private List<KuldemenyEntity> _valaszthatoAlapszolgaltatasok;
        private bool _bImportProcess;
        private bool _IsPreferaltSzolgaltatasIgenybevetel = true;

        #endregion

        #region public properties

        public KuldemenyWizardMode VarazsloMod { get; set; }

        public Akcio ValasztottAkcio { get; set; }

        public SzallitmanyKepzes SzallitmanyKepzesiMod { get; set; }

        public ucPartnerAdatokViewModel PartnerViewModel
        {
            get { return _partnerAdatokView; }
            set { _partnerAdatokView = value; }
        }

        public PartnerEntity ImportPartner
        {
            get { return _importPartner; }
            set { _importPartner = value; }
        }

        public Feladojegyzek feladojegyzek
        {
            get { return _feladojegyzek; }
        }

        public Kuldemeny Kuldemeny
        {
            get { return _kuldemeny; }
            set { _kuldemeny = value; }
        }

        /// <summary>
        /// The base services the item can be posted with, each priced; read from the item on first
        /// use after InitWizard, and again after it is set to null.
        /// </summary>
        public List<KuldemenyEntity> ValaszthatoAlapszolgaltatasok
        {
            get
            {
                if (_valaszthatoAlapszolgaltatasok == null && _kuldemeny != null)
                {
                    _valaszthatoAlapszolgaltatasok = _kuldemeny.GetValasztahatoAlapszolgaltatasok();
                }
                return _valaszthatoAlapszolgaltatasok;
            }
            set { _valaszthatoAlapszolgaltatasok = value; }
        }

        /// <summary>
        /// True for a return item with a recipient email, or for a list with pickup that has a
        /// sender email; Kuldemeny and its Feladojegyzek must already be set.
        /// </summary>
        public bool CimiratEmailKuldesEngedlyezett
        {
            get
            {
                return (Kuldemeny.IsInverz && !string.IsNullOrEmpty(Kuldemeny.CimzettEmail)) ||
                       (Kuldemeny.Feladojegyzek.IsLehivasos && !string.IsNullOrEmpty(Kuldemeny.Feladojegyzek.FeladoEmail));
            }
        }

        /// <summary>
        /// Loaded once on first read and cached; Finish saves through the same manager.
        /// </summary>
        public Cimiratkitolto.Model.Alapbeallitasok Alapbeallitasok
        {
            get
            {
                if (_beallitasokManager == null)
                {
                    _beallitasokManager = new BeallitasokManager();
                }
                if (_alapbeallitasok == null)
                {
                    _alapbeallitasok = _beallitasokManager.GetAlapbeallitasok();
                }
                return _alapbeallitasok;
            }
        }

        public CimiratNyomtatasBeallitas CimiratBeallitasok
        {
            get
            {
                if (_CimiratBeallitasok == null)
                {
                    _CimiratBeallitasok = new BeallitasokManager().GetCimiratNyomtatasBeallitas();
                }
                return _CimiratBeallitasok;
            }
        }

        /// <summary>
        /// True only while the flag is still set and the mode is an extra parcel, a return item, or a
        /// correction with default extra-service import turned on; setting false turns it off.
        /// </summary>
        public bool KellIgenyelniApreferaltSzolgaltatasokat
        {
            get
            {
                return _IsPreferaltSzolgaltatasIgenybevetel &&
                       (VarazsloMod == KuldemenyWizardMode.TovabbiCsomag ||
                        VarazsloMod == KuldemenyWizardMode.PlusInverz ||
                        (VarazsloMod == KuldemenyWizardMode.Javitas && Alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport));
            }
            set { _IsPreferaltSzolgaltatasIgenybevetel = value; }
        }

        #endregion

        #region BusinessObject interface

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            var handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        /// <summary>
        /// Saves the settings only when automatic weight is on, so the last weight is kept for the
        /// next item.
        /// </summary>
        public void Finish()
        {
            if (Alapbeallitasok.AutomatikusTomeg)
            {
                _beallitasokManager.SavAlapbeallitasok(Alapbeallitasok);
            }
        }

        /// <summary>
        /// Undoes the item's changes; the list is reset only outside an import.
        /// </summary>
        public void Cancel()
        {
            _kuldemeny.Megsem();
            if (!_bImportProcess)
            {
                _feladojegyzek.Reset();
            }
        }

        public void Dispose()
        {
        }

        #endregion

        #region other public methods

        /// <summary>
        /// Must run before any other member that uses the item: it sets the list, mode and import
        /// data, builds the item and opens its fee calculation.
        /// </summary>
        public void InitWizard(Feladojegyzek jegyzek, KuldemenyWizardMode pType, KuldemenyEntity pEntity = null, PartnerEntity importPartner = null, bool bImportProcess = false)
        {
            KuldemenyEntity newPEntity = null;

            _feladojegyzek = jegyzek;
            VarazsloMod = pType;
            _importPartner = importPartner;
            _bImportProcess = bImportProcess;

            if (pType == KuldemenyWizardMode.Modositas || pType == KuldemenyWizardMode.Javitas)
            {
                // Modification and correction work on a clone, so cancelling leaves pEntity unchanged.
                newPEntity = (KuldemenyEntity)pEntity.Clone();
            }
            else if (pType == KuldemenyWizardMode.PlusInverz || pType == KuldemenyWizardMode.TovabbiCsomag ||
                     pType == KuldemenyWizardMode.TovabbiCsereCsomag)
            {
                // A further parcel or a return item starts from the recipient of pEntity.
                newPEntity = new KuldemenyEntity
                {
                    CimzettPartnerKod = pEntity.CimzettPartnerKod,
                    CimzettNev = pEntity.CimzettNev,
                    CimadatMegnevezes = pEntity.CimadatMegnevezes,
                    CimzettIrsz = pEntity.CimzettIrsz,
                    CimzettTelepules = pEntity.CimzettTelepules,
                    CimzettKozterulet = pEntity.CimzettKozterulet,
                    CimzettKozteruletJelleg = pEntity.CimzettKozteruletJelleg,
                    CimzettHazszam = pEntity.CimzettHazszam,
                    CimzettEmail = pEntity.CimzettEmail,
                    CimzettTelefon = pEntity.CimzettTelefon,
                    Megjegyzes = pEntity.Megjegyzes,
                    KezbHely = pType == KuldemenyWizardMode.PlusInverz ? "HA" : pEntity.KezbHely,
                    IsInverz = pType != KuldemenyWizardMode.TovabbiCsomag,
                    IsCsereInverz = pType == KuldemenyWizardMode.TovabbiCsereCsomag
                };
                if (pType == KuldemenyWizardMode.TovabbiCsomag)
                {
                    newPEntity.Ugyfeladat1 = pEntity.Ugyfeladat1;
                    newPEntity.Ugyfeladat2 = pEntity.Ugyfeladat2;
                }
            }

            Kuldemeny = Kuldemeny.GetUjKuldemeny(jegyzek, newPEntity);
            _kuldemeny.LoadDijszamitas(pType == KuldemenyWizardMode.Modositas, pEntity,
                pType == KuldemenyWizardMode.PlusInverz, pType == KuldemenyWizardMode.TovabbiCsereCsomag);

            // An empty weight is filled from the last saved weight only when automatic weight is
            // on and the item is not a return item.
            if (Kuldemeny.Tomeg == 0.0M && Alapbeallitasok.AutomatikusTomeg && !Kuldemeny.IsInverz && Alapbeallitasok.UtolsoTomeg > 0)
            {
                Kuldemeny.Tomeg = Convert.ToInt32(Alapbeallitasok.UtolsoTomeg);
            }
        }

        /// <summary>
        /// The fee calculation's error text, or an empty string (also when there is no item).
        /// </summary>
        public string Dijszamitas(bool CsakTomeggel = false)
        {
            if (Kuldemeny == null)
            {
                return string.Empty;
            }
            // In correction mode 1 is passed in, otherwise 0.
            var nDijszVal = VarazsloMod == KuldemenyWizardMode.Javitas ? 1 : 0;
            return Kuldemeny.Dijszamitas(ref nDijszVal, CsakTomeggel);
        }

        public List<string> GetValaszthatoSzolgaltatsok()
        {
            if (Kuldemeny == null)
            {
                return new List<string>();
            }
            var npDijszVal = VarazsloMod == KuldemenyWizardMode.Javitas ? 1 : 0;
            return Kuldemeny.GetValaszthatoSzolgaltatsok(ref npDijszVal);
        }

        /// <summary>
        /// A return item can only go to the delivery places the item allows for it.
        /// </summary>
        public void ValaszthatoSzallitasiModokSzukitese()
        {
            if (PartnerViewModel != null && Kuldemeny != null && Kuldemeny.IsInverz)
            {
                PartnerViewModel.SzukitValaszthatoSzallitasiModok(Kuldemeny.GetInverzLehetsegesKezbhelyek());
            }
        }

        /// <summary>
        /// Any error from the size lookup is replaced by the localized MERETHIBA message.
        /// </summary>
        public string GetMeretKordinta(int x, int y, int z)
        {
            try
            {
                return clsPBFGlobal.GetMeret(x, y, z);
            }
            catch
            {
                throw new Exception(Lokalizacio.Instance.GetUIString("MERETHIBA"));
            }
        }

        #endregion

        /// <summary>
        /// Asks the tile for the wizard: which mode, on which item, with which imported partner.
        /// </summary>
        public class KuldemenyWizardRequestArgs : EventArgs
        {
            public KuldemenyWizardMode Type { get; set; }
            public KuldemenyEntity Item { get; set; }
            public PartnerEntity ImportPartner { get; set; }
        }
    }
}
