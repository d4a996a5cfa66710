/*
 * Holds the state behind the NemzetkoziKuldemeny wizard, beside four plain pairs of an Id or code
 * and a display name. InitWizard must run first. It stores the NemzetkoziFeladojegyzek, the mode,
 * the import partner and the import flag, then builds the working NemzetkoziKuldemeny from the
 * given entity as the mode dictates. It also loads its Dijszamitas data, may prefill Tomeg from
 * Alapbeallitasok and loads the MeretBeallitas list. Dijszamitas, the service lists and
 * KulonszolgokTorlese then act on that object, with the mode choosing the value passed by ref.
 * Finish may save Alapbeallitasok, and Cancel calls Megsem and, outside an import, resets the
 * NemzetkoziFeladojegyzek.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics.Eventing.Reader;
using System.Linq;
using System.Windows.Shell;
using System.Windows.Threading;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Gui.Controls;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.ViewModel.Nemzetkozi;
using Cimiratkitolto.Gui.Wizard.WizardControl;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard.View;
using ClsStr1;
using ZallaZa.DralaTo;
using System.Windows;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard
{
    public class Valutanem
    {
        #region properties

        public string ValutanemCode { get; set; }
        public string ValutanemNev { get; set; }

        #endregion
    }

    public class KuldemenyKategoria
    {
        #region properties

        public int Id { get; set; }
        public string Megnevezes { get; set; }

        #endregion
    }

    public class KezbesithetetlensegRendelkezes
    {
        #region properties

        public int Id { get; set; }
        public string Megnevezes { get; set; }

        #endregion
    }

    public class KezbesithetetlensegRendelkezesSzallitasiMod
    {
        #region properties

        public int Id { get; set; }
        public string Megnevezes { get; set; }

        #endregion
    }
    
    /// <summary>
    /// Cancel and GetValasztahatoAlapszolgaltatasok use _kuldemeny, and Cancel also uses
    /// _feladojegyzek, without null checks, so both need InitWizard to have run first.
    /// </summary>
    public class NemzetkoziKuldemenyWizardModel : INotifyPropertyChanged, IWizardBusinessObject
    {
        #region fields

        private CimiratNyomtatasBeallitas _CimiratBeallitasok;
		private Cimiratkitolto.Model.Alapbeallitasok _alapbeallitasok;
        /// <summary>
        /// Created on the first read of Alapbeallitasok and then reused; Finish reaches it through
        /// that getter.
        /// </summary>
        private BeallitasokManager _beallitasokManager;
        private NemzetkoziFeladojegyzek _feladojegyzek;
        private NemzetkoziPartnerEntity _importPartner;
        private NemzetkoziKuldemeny _kuldemeny;
        /// <summary>
        /// Replaced on every InitWizard call with the list returned by GetMeretBeallitasok.
        /// </summary>
        public List<MeretBeallitas> _meretek;
        private ucNemzetkoziPartnerAdatokViewModel _partnerAdatokView;
        private bool _bImportProcess;

        #endregion

        #region constructor

        public NemzetkoziKuldemenyWizardModel()
        {
        }

        #endregion

        #region public properties

        public KuldemenyWizardMode VarazsloMod { get; set; }

        [SuppressMessage("ReSharper", "InconsistentNaming")]
        public ucNemzetkoziPartnerAdatokViewModel PartnerViewModel
        {
            get => _partnerAdatokView;
            set => _partnerAdatokView = value;
        }

        public NemzetkoziPartnerEntity ImportPartner
        {
            get => _importPartner;
            set => _importPartner = value;
        }

        /// <summary>
        /// Needs Kuldemeny and Kuldemeny.Feladojegyzek to be non-null. For example, an IsInverz
        /// Kuldemeny with an empty CimzettEmail still gives true if its IsLehivasos Feladojegyzek
        /// has a FeladoEmail.
        /// </summary>
        public bool CimiratEmailKuldesEngedlyezett
        {
            get
            {
                if ((Kuldemeny.IsInverz && !string.IsNullOrEmpty(Kuldemeny.CimzettEmail)) ||
                    (Kuldemeny.Feladojegyzek.IsLehivasos && !string.IsNullOrEmpty(Kuldemeny.Feladojegyzek.FeladoEmail)))
                {
                    return true;
                }

                return false;
            }
        }

        #endregion

        #region public methods

		/// <summary>
		/// Loads the settings once through a lazily created BeallitasokManager and caches them, so
		/// every caller and Finish share one instance; a null result is not cached, and the load is
		/// retried on the next read.
		/// </summary>
		public Cimiratkitolto.Model.Alapbeallitasok Alapbeallitasok
        {
			get
			{
				if (_beallitasokManager == null)
				{
					_beallitasokManager = new BeallitasokManager();
				}
				if (_beallitasokManager != null && _alapbeallitasok == null)
				{
					_alapbeallitasok = _beallitasokManager.GetAlapbeallitasok();
				}
				return _alapbeallitasok;
			}
		}

        /// <summary>
        /// Loaded once through a separate local BeallitasokManager rather than _beallitasokManager,
        /// then kept for the model's lifetime.
        /// </summary>
        public CimiratNyomtatasBeallitas CimiratBeallitasok
        {
            get
            {
                if (_CimiratBeallitasok == null)
                {
                    var beallitasokManager = new BeallitasokManager();
                    _CimiratBeallitasok = beallitasokManager.GetCimiratNyomtatasBeallitas();
                }
                return _CimiratBeallitasok;
            }
        }

        public Akcio ValasztottAkcio { get; set; }

        public string CimzettOrszagKod { get; set; }

        public sclsOrszag CimzettOrszag { get; set; }

        /// <summary>
        /// Searches ListsclsOrszagok, read inside a UnitOfWorkGlobalDb that is disposed right
        /// after; CimzettOrszag becomes null when no sOrszId matches. The parameter hides the
        /// CimzettOrszagKod property, which stays unchanged.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("ReSharper", "InconsistentNaming")]
        internal void SetCimzettOrszag(string CimzettOrszagKod)
        {
            using (var unitOfWork = new UnitOfWorkGlobalDb())
            {
                CimzettOrszag = unitOfWork.Alapadatok.ListsclsOrszagok()
                    .FirstOrDefault(o => o.sOrszId == CimzettOrszagKod);
            }
        }

		public List<clsAlapszolgValaszto> GetValasztahatoAlapszolgaltatasok([JetBrains.Annotations.NotNull] string orszagKod)
        {
	        if (orszagKod == null) throw new ArgumentNullException(nameof(orszagKod));
			return _kuldemeny.GetValasztahatoAlapszolgaltatasok(orszagKod);
        }

        private bool _IsPreferaltSzolgaltatasIgenybevetel = true;

        public NemzetkoziFeladojegyzek feladojegyzek => _feladojegyzek;

        public NemzetkoziKuldemeny Kuldemeny
        {
            get => _kuldemeny;
            set => _kuldemeny = value;
        }


        /// <summary>
        /// The setter only stores the flag. The getter also demands the mode TovabbiCsomag, Uj or
        /// PlusInverz, or Javitas with AlapertelmezettKulonszolgaltatasokImport set, so after
        /// setting true in Modositas mode the property still reads false.
        /// </summary>
        public bool KellIgenyelniApreferaltSzolgaltatasokat
        {
            get 
            {
                if (_IsPreferaltSzolgaltatasIgenybevetel)
                {
                    if (VarazsloMod == KuldemenyWizardMode.TovabbiCsomag ||
                        VarazsloMod == KuldemenyWizardMode.Uj ||
                        VarazsloMod == KuldemenyWizardMode.PlusInverz ||
                        ( VarazsloMod == KuldemenyWizardMode.Javitas && this.Alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport))
                    {
                        return true;
                    }
                }
                return false;
            }
            set => _IsPreferaltSzolgaltatasIgenybevetel = value;
        }

        #endregion

        #region BusinessObject interface

        public event PropertyChangedEventHandler PropertyChanged;

        // Create the OnPropertyChanged method to raise the event
        protected void OnPropertyChanged(string name)
        {
            // Copying the delegate first keeps a concurrent last unsubscribe from nulling it
            // between the check and the call.
            var handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        public void Finish()
        {
			// Reading Alapbeallitasok here creates _beallitasokManager if needed, so the save call
			// below has a manager; settings are written back only when AutomatikusTomeg is on.
			if (this.Alapbeallitasok.AutomatikusTomeg)
			{
				_beallitasokManager.SavAlapbeallitasok(this.Alapbeallitasok);
			}
		}

        public void Cancel()
        {
            _kuldemeny.Megsem();
            // In an import run the NemzetkoziFeladojegyzek is kept, so only the Kuldemeny is
            // rolled back.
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
        /// Ha nem lehet díjat számítani, akkor ha nem volt hiba, akkor üres string-gel tér vissza, 
        /// ha hiba történt akkor hibaüzenettel.
        /// </summary>
        /// <param name="csakTomeggel"> A GUI megnyitása közben csak tömeget pötyögtet be, javítás oldalon azonban automatizálni kell a dolgot
        /// </param>
        public String Dijszamitas(bool CsakTomeggel = false)
        {
            String hiba;
            // Mode value handed over by ref: 1 in Javitas mode, otherwise 0; whatever the call
            // writes back is not read here.
            var nDijszVal = 0;

            if (Kuldemeny != null)
            {
                if (VarazsloMod == KuldemenyWizardMode.Javitas)
                    nDijszVal = 1;
                try
                {
                    hiba = Kuldemeny.Dijszamitas(ref nDijszVal, CsakTomeggel);
                    // A non-blank message is returned at once, and a null or whitespace result is
                    // returned unchanged below; a null Kuldemeny yields an empty string.
                    if (!String.IsNullOrWhiteSpace(hiba))
                        return hiba;
                }
                catch (BriteviaURLException ex)
                {
                    // Raised again as a new BriteviaURLException that carries only the message and
                    // Category, so the original stack trace is not kept; any other exception
                    // propagates unchanged.
                    throw new BriteviaURLException(ex.Message, ex.Category);
                }
                catch
                {
                    throw;
                }
            }
            else
            {
                hiba = String.Empty;
            }
            return hiba;
        }

		/// <summary>
		/// Uses the same mode value as Dijszamitas (1 in Javitas mode, otherwise 0); with no
		/// Kuldemeny it returns an empty list.
		/// </summary>
		public List<string> GetValaszthatoSzolgaltatsok()
		{
            var npDijszVal = 0;
            if (Kuldemeny != null)
            {
                if (VarazsloMod == KuldemenyWizardMode.Javitas)
                    npDijszVal = 1;
                return Kuldemeny.GetValaszthatoSzolgaltatsok(ref npDijszVal);
            }
			return new List<string>();
		}

		/// <summary>
		/// pEntity must be non-null in Modositas, Javitas, PlusInverz and TovabbiCsomag modes,
		/// since it is cloned or copied there. It is also passed to LoadDijszamitas in every mode.
		/// </summary>
		public void InitWizard(NemzetkoziFeladojegyzek jegyzek, KuldemenyWizardMode pType, NemzetkoziKuldemenyEntity pEntity = null, NemzetkoziPartnerEntity importPartner = null, bool bImportProcess = false)
        {
			NemzetkoziKuldemenyEntity newPEntity = null;

			_feladojegyzek = jegyzek;
            VarazsloMod = pType;
            _importPartner = importPartner;
            _bImportProcess = bImportProcess;

            // Modositas and Javitas work on a Clone of pEntity; a mode outside the listed ones,
            // such as Uj, leaves newPEntity null for GetUjKuldemeny.
            if (pType == KuldemenyWizardMode.Modositas)
            {
                newPEntity = (NemzetkoziKuldemenyEntity)pEntity.Clone();
            }
            else if (pType == KuldemenyWizardMode.PlusInverz ||
				pType == KuldemenyWizardMode.TovabbiCsomag)
            {
                // Copies only the Cimadat and Cimzett fields, Megjegyzes, KezbHely, the
                // KuldemenyKategoria fields and the KezbesithetetlensegRendelkezes fields.
                // PlusInverz forces KezbHely "HA" and IsInverz true, and only TovabbiCsomag also
                // copies Ugyfeladat1 and Ugyfeladat2.
                newPEntity = new NemzetkoziKuldemenyEntity
                {
                    CimadatMegnevezes = pEntity.CimadatMegnevezes,
                    CimzettNev = pEntity.CimzettNev,
                    CimzettTelepules = pEntity.CimzettTelepules,
                    CimzettCim = pEntity.CimzettCim,
                    CimzettIrsz = pEntity.CimzettIrsz,
                    CimzettPartnerKod = pEntity.CimzettPartnerKod,
                    KezbHely = pType == KuldemenyWizardMode.PlusInverz ? "HA" : pEntity.KezbHely, 
					CimzettEmail = pEntity.CimzettEmail,
                    CimzettTelefon = pEntity.CimzettTelefon,
                    CimzettFax = pEntity.CimzettFax,
                    CimzettSzervezet = pEntity.CimzettSzervezet,
                    CimzettOrszag = pEntity.CimzettOrszag,
                    Megjegyzes = pEntity.Megjegyzes,
                    KuldemenyKategoria = pEntity.KuldemenyKategoria,
                    KuldemenyKategoriaMagyarazat = pEntity.KuldemenyKategoriaMagyarazat,
                    KezbesithetetlensegRendelkezes = pEntity.KezbesithetetlensegRendelkezes,
                    KezbesithetetlensegRendelkezesParameter = pEntity.KezbesithetetlensegRendelkezesParameter,
                    KezbesithetetlensegRendelkezesSzallitasiMod = pEntity.KezbesithetetlensegRendelkezesSzallitasiMod,
                    IsInverz = (pType == KuldemenyWizardMode.PlusInverz )
                };
                if (pType == KuldemenyWizardMode.TovabbiCsomag)
                {
                    newPEntity.Ugyfeladat1 = pEntity.Ugyfeladat1;
                    newPEntity.Ugyfeladat2 = pEntity.Ugyfeladat2;
                }
            }
            else if (pType == KuldemenyWizardMode.Javitas)
            {
                newPEntity = (NemzetkoziKuldemenyEntity)pEntity.Clone();
            } 

			Kuldemeny = NemzetkoziKuldemeny.GetUjKuldemeny(jegyzek, newPEntity);

            // LoadDijszamitas always receives the original pEntity, not the copy; its first flag
            // is true only in Modositas, and only PlusInverz passes true as the third.
            if (pType != KuldemenyWizardMode.PlusInverz)
            {
                _kuldemeny.LoadDijszamitas(pType == KuldemenyWizardMode.Modositas, pEntity,false);
            }
            else
            {
                _kuldemeny.LoadDijszamitas(false, pEntity, true);
            }

			// Tomeg is prefilled only when it is still 0, AutomatikusTomeg is on, the Kuldemeny is
			// not IsInverz and UtolsoTomeg is positive. A fractional UtolsoTomeg is rounded by
			// Convert.ToInt32 to the nearest whole number, with midpoints going to even: 2.5 gives
			// 2 and 3.5 gives 4.
			if (Kuldemeny.Tomeg == 0.0M && this.Alapbeallitasok.AutomatikusTomeg && !this.Kuldemeny.IsInverz)
			{
				if ( this.Alapbeallitasok.UtolsoTomeg > 0)
				{
					Kuldemeny.Tomeg = Convert.ToInt32(this.Alapbeallitasok.UtolsoTomeg);
				}
			}

			using (var bb = new BeallitasokManager())
			{
				_meretek = bb.GetMeretBeallitasok();
			}
		}

		/// <summary>
		/// Any failure of clsPBFGlobal.GetMeret is replaced by an Exception carrying the localized
		/// MERETHIBA text, dropping the original exception.
		/// </summary>
		public string GetMeretKordinta(int x, int y, int z)
		{
			string sValasz = "";
			try
			{
				sValasz = clsPBFGlobal.GetMeret(x, y, z);
			}
			catch
			{
				throw new Exception(Lokalizacio.Instance.GetUIString("MERETHIBA"));
			}
			return sValasz;
		}
		#endregion

		/// <summary>
		/// Does nothing before InitWizard has set a Kuldemeny; otherwise it empties its
		/// Kulonszolgaltatasok collection.
		/// </summary>
		public void KulonszolgokTorlese()
		{
			if (_kuldemeny == null)
			{
				return;
			}
			_kuldemeny.Kulonszolgaltatasok.Clear();
		}

        /// <summary>
        /// Ez csak a legvégén szükséges.
        /// </summary>
        public class NemzetkoziKuldemenyWizardRequestArgs : EventArgs
        {

            #region constructor

            public NemzetkoziKuldemenyWizardRequestArgs()
            {
            }

            #endregion

            #region properties

            public KuldemenyWizardMode Type { get; set; }
            public NemzetkoziKuldemenyEntity Item { get; set; }
            public NemzetkoziPartnerEntity ImportPartner { get; set; }

            /// <summary>
            /// Dialógusablakok üzeneteit a dialóguson kívülre szervezzük ki és ezzel átadjuk
            /// </summary>
            public Dictionary<string, string> InfoMessages { get; set; }
            #endregion
        }
    }

}
