/*
 * Lets the user assign a value to each field of an ImpSzerkezet of import type
 * NemzetkoziKuldemeny, checks that no two fields share a value, and saves the result. Construction
 * fills the column list, fixes the ImpSzerkezet in oUL, then loads every property from it through
 * VMFeltolt and registers one MvvmValidation rule per property. Every property setter uppercases
 * its value, rebuilds the shared mcolret map of which properties hold a value not already taken,
 * reruns all rules and re-raises change notifications. The rules keep failing property names in
 * colRendben, and IsRendben, which gates RendbenCommand, is true only while that list is empty.
 * Running the command writes the properties back with ULFeltolt, calls the ImpSzerkezet's own
 * Mentes and then raises the Rendben event.
 */
using System;
using Cimiratkitolto.Logic;
using System.Collections.Generic;
using MvvmValidation;
using System.Linq.Expressions;
using Cimiratkitolto.Logic.Common;
using System.Collections.ObjectModel;

namespace Cimiratkitolto.Gui.ViewModel
{
    #region
    /// <summary>
    /// kimenő küldemény worddokban a fájlból készített adatstruktúra VM-je
    /// </summary>
    class ucNemzetkoziKuldemenyImpSzerkezet : ViewModelBase
    {
        #region "base"
        /// <summary>
        /// Starts from a new ImpSzerkezet instead of one supplied by the caller, so the loaded
        /// properties are whatever that new object returns from GetOszlopAzonosito.
        /// </summary>
        public ucNemzetkoziKuldemenyImpSzerkezet() : base(false)
        {
            // Must run before the ImpSzerkezet is built on the next step, because mOszlopLista is
            // handed to its constructor and is null until this call fills it.
            OszlopListaFeltolt();

            oUL = new ImpSzerkezet(ImpSzerkezet.ImportTipus.NemzetkoziKuldemeny, mOszlopLista, false);

            // Reads the properties out of oUL and registers the rules, so it relies on oUL being
            // assigned and has to stay the last step.
            KuldemenyImpSzerkezetInitialize();
        }
        /// <summary>
        /// Works on the ImpSzerkezet the caller passes in, so ULFeltolt and Mentes later act on
        /// that same object.
        /// </summary>
        public ucNemzetkoziKuldemenyImpSzerkezet(ImpSzerkezet kuldimpszerkUL) : base(false)
        {
            OszlopListaFeltolt();

            // oUL is readonly, so the two constructors are the only places that can set it, and it
            // keeps this object for the view model's whole life.
            oUL = kuldimpszerkUL;

            KuldemenyImpSzerkezetInitialize();
        }

    
        /// <summary>
        /// The ImpSzerkezet read by VMFeltolt, written by ULFeltolt and saved by Mentes; every key
        /// passed to its Get and Set calls comes from those two methods.
        /// </summary>
        private readonly ImpSzerkezet oUL;
        /// <summary>
        /// Reads OszlopMegfeleltetes through oUL on each access instead of keeping a field of its
        /// own in this class.
        /// </summary>
        public Dictionary<string, string> GetOszlopMegfeleltetes { get => oUL.OszlopMegfeleltetes; }
        /// <summary>
        /// Names of properties whose last rule run failed; each rule removes its own name before
        /// checking and adds it back only on failure, so a name is never listed twice.
        /// </summary>
        private readonly List<string> colRendben = new List<string>();

        /// <summary>
        /// Derived from colRendben alone: an empty list means every rule passed on its last run.
        /// </summary>
        public bool IsRendben
        {
            get
            {
                return colRendben.Count == 0;
            }
            // The assigned value is ignored; assigning only raises the notification, so setting
            // false does not make the getter return false.
            set
            {
                OnPropertyChanged("IsRendben");
            }
        }
        #endregion


        #region "mezők és tulajdonságok"

        /// <summary>
        /// Backing field; null until the setter first runs, and never null afterwards because the
        /// setter stores "" for null or empty input.
        /// </summary>
        private string mSORSZAM;
        /// <summary>
        /// Value stored with SetOszlopAzonosito under the key "sorszam"; like every property below,
        /// it is read in VMFeltolt and written in ULFeltolt under the same key.
        /// </summary>
        public string SORSZAM
        {
            get
            {
                return mSORSZAM;
            }
            set
            {
                // Cleared first so that null or empty input leaves "" rather than the previous
                // value.
                mSORSZAM = "";
                if (!string.IsNullOrEmpty(value))
                {
                     // Uppercasing makes the duplicate check case-insensitive: with NEV already
                     // "A", typing "a" here stores "A" and is reported as a duplicate.
                     mSORSZAM = value.ToUpper();
                }
                OnPropertyChanged("SORSZAM");

                // Rebuilds the uniqueness map with this property checked after all others.
                // Example: NEV holds "A" and this setter stores "A": the first pass marks NEV
                // true, the second pass finds "A" taken and marks SORSZAM false, so only the
                // property just edited is flagged.
                mcolret = OszlopEllenorzes("SORSZAM");
                // Must follow the line above, since every rule reads mcolret; all rules run, not
                // only this property's, because one edit can create or clear a duplicate on
                // another property.
                Validator.ValidateAll();
                // Any rule may have changed colRendben, so the properties and IsRendben are
                // announced again for the bindings.
                OnPropertyChangedAll();
            }
        }

        private string mPARTNERKOD;
        /// <summary>
        /// Stored under the key "partnerkod"; checked second in OszlopEllenorzes, right after
        /// SORSZAM.
        /// </summary>
        public string PARTNERKOD
        {
            get
            {
                return mPARTNERKOD;
            }
            set
            {
                mPARTNERKOD = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mPARTNERKOD = value.ToUpper();
                }
                OnPropertyChanged("PARTNERKOD");

                mcolret = OszlopEllenorzes("PARTNERKOD");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mNEV;
        /// <summary>
        /// Stored under the key "nev".
        /// </summary>
        public string NEV
        {
            get
            {
                return mNEV;
            }
            set
            {
                mNEV = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mNEV = value.ToUpper();
                }
                OnPropertyChanged("NEV");

                mcolret = OszlopEllenorzes("NEV");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mSZERVEZET;
        /// <summary>
        /// Stored under the key "szervezet".
        /// </summary>
        public string SZERVEZET
        {
            get
            {
                return mSZERVEZET;
            }
            set
            {
                mSZERVEZET = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mSZERVEZET = value.ToUpper();
                }
                OnPropertyChanged("SZERVEZET");

                mcolret = OszlopEllenorzes("SZERVEZET");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mORSZAG;
        /// <summary>
        /// Stored under the key "orszag".
        /// </summary>
        public string ORSZAG
        {
            get
            {
                return mORSZAG;
            }
            set
            {
                mORSZAG = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mORSZAG = value.ToUpper();
                }
                OnPropertyChanged("ORSZAG");

                mcolret = OszlopEllenorzes("ORSZAG");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mCIM;
        /// <summary>
        /// Stored under the key "cimzett_cim", which differs from the property name, so renaming
        /// either side breaks the round trip between VMFeltolt and ULFeltolt.
        /// </summary>
        public string CIM
        {
            get
            {
                return mCIM;
            }
            set
            {
                mCIM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mCIM = value.ToUpper();
                }
                OnPropertyChanged("CIM");

                mcolret = OszlopEllenorzes("CIM");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mIRSZAM;
        /// <summary>
        /// Stored under the key "iranyitoszam".
        /// </summary>
        public string IRSZAM
        {
            get
            {
                return mIRSZAM;
            }
            set
            {
                mIRSZAM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mIRSZAM = value.ToUpper();
                }
                OnPropertyChanged("IRSZAM");

                mcolret = OszlopEllenorzes("IRSZAM");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mTELEPULES;
        /// <summary>
        /// Stored under the key "telepules".
        /// </summary>
        public string TELEPULES
        {
            get
            {
                return mTELEPULES;
            }
            set
            {
                mTELEPULES = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mTELEPULES = value.ToUpper();
                }
                OnPropertyChanged("TELEPULES");

                mcolret = OszlopEllenorzes("TELEPULES");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mEMAIL;
        /// <summary>
        /// Stored under the key "email"; it is uppercased on entry like every other property.
        /// </summary>
        public string EMAIL
        {
            get
            {
                return mEMAIL;
            }
            set
            {
                mEMAIL = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mEMAIL = value.ToUpper();
                }
                OnPropertyChanged("EMAIL");

                mcolret = OszlopEllenorzes("EMAIL");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mTELSZAM;
        /// <summary>
        /// Stored under the key "telefon".
        /// </summary>
        public string TELSZAM
        {
            get
            {
                return mTELSZAM;
            }
            set
            {
                mTELSZAM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mTELSZAM = value.ToUpper();
                }
                OnPropertyChanged("TELSZAM");

                mcolret = OszlopEllenorzes("TELSZAM");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mFAX;
        /// <summary>
        /// Stored under the key "fax".
        /// </summary>
        public string FAX
        {
            get
            {
                return mFAX;
            }
            set
            {
                mFAX = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mFAX = value.ToUpper();
                }
                OnPropertyChanged("FAX");

                mcolret = OszlopEllenorzes("FAX");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mUGYF1;
        /// <summary>
        /// Stored under the key "ugyfeladat1".
        /// </summary>
        public string UGYF1
        {
            get
            {
                return mUGYF1;
            }
            set
            {
                mUGYF1 = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mUGYF1 = value.ToUpper();
                }
                OnPropertyChanged("UGYF1");

                mcolret = OszlopEllenorzes("UGYF1");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mUGYF2;
        /// <summary>
        /// Stored under the key "ugyfeladat2"; it is checked against UGYF1 like any other pair, so
        /// both cannot name the same value.
        /// </summary>
        public string UGYF2
        {
            get
            {
                return mUGYF2;
            }
            set
            {
                mUGYF2 = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mUGYF2 = value.ToUpper();
                }
                OnPropertyChanged("UGYF2");

                mcolret = OszlopEllenorzes("UGYF2");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mKULDEMENYTIPUS;
        /// <summary>
        /// Stored under the key "kuldtip".
        /// </summary>
        public string KULDEMENYTIPUS
        {
            get
            {
                return mKULDEMENYTIPUS;
            }
            set
            {
                mKULDEMENYTIPUS = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mKULDEMENYTIPUS = value.ToUpper();
                }
                OnPropertyChanged("KULDEMENYTIPUS");

                mcolret = OszlopEllenorzes("KULDEMENYTIPUS");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mTOMEG;
        /// <summary>
        /// Stored under the key "tomeg"; the last property before the three
        /// KEZBESITHETETLENSEGRENDELKEZES ones in the check order.
        /// </summary>
        public string TOMEG
        {
            get
            {
                return mTOMEG;
            }
            set
            {
                mTOMEG = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mTOMEG = value.ToUpper();
                }
                OnPropertyChanged("TOMEG");

                mcolret = OszlopEllenorzes("TOMEG");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mARUTARTALOM;
        /// <summary>
        /// Stored under the key "aru_tartalom"; although declared here, it is checked after
        /// EXPORTENGEDELYSZAM in OszlopEllenorzes, and that order decides which of two equal values
        /// is flagged.
        /// </summary>
        public string ARUTARTALOM
        {
            get
            {
                return mARUTARTALOM;
            }
            set
            {
                mARUTARTALOM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mARUTARTALOM = value.ToUpper();
                }
                OnPropertyChanged("ARUTARTALOM");

                mcolret = OszlopEllenorzes("ARUTARTALOM");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }
        
        #region "Új üzenetek"
        /// <summary>
        /// Levél kézbesíthetetlenség miatt küldő részére küldendő értesítés
        /// </summary>
        private string mKEZBESITHETETLENSEGRENDELKEZES;

        /// <summary>
        /// Visszaküldés útmutatás kézbesíthetetlenség esetén
        /// </summary>
        public string KEZBESITHETETLENSEGRENDELKEZES
        {
            // Stored under the key "kezbesithetetlenseg_rendelkezes".
            get
            {
                return mKEZBESITHETETLENSEGRENDELKEZES;
            }
            set
            {
                mKEZBESITHETETLENSEGRENDELKEZES = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mKEZBESITHETETLENSEGRENDELKEZES = value.ToUpper();
                }
                OnPropertyChanged("KEZBESITHETETLENSEGRENDELKEZES");

                mcolret = OszlopEllenorzes("KEZBESITHETETLENSEGRENDELKEZES");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mKEZBESITHETETLENSEGRENDELKEZES_PARAMETER;
        /// <summary>
        /// Stored under the key "kezbesithetetlenseg_rendelkezes_parameter".
        /// </summary>
        public string KEZBESITHETETLENSEGRENDELKEZES_PARAMETER
        {
            get
            {
                return mKEZBESITHETETLENSEGRENDELKEZES_PARAMETER;
            }
            set
            {
                mKEZBESITHETETLENSEGRENDELKEZES_PARAMETER = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mKEZBESITHETETLENSEGRENDELKEZES_PARAMETER = value.ToUpper();
                }
                OnPropertyChanged("KEZBESITHETETLENSEGRENDELKEZES_PARAMETER");

                mcolret = OszlopEllenorzes("KEZBESITHETETLENSEGRENDELKEZES_PARAMETER");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mKEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD;

        /// <summary>
        /// Visszaküldés útmutatásra kézbesíthetetlenség esetén
        /// </summary>
        public string KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD
        {
            // Stored under the key "kezbesithetetlenseg_rendelkezes_szallmod", a shorter form than
            // the property name.
            get
            {
                return mKEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD;
            }
            set
            {
                mKEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mKEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD = value.ToUpper();
                }
                OnPropertyChanged("KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD");

                mcolret = OszlopEllenorzes("KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }
        #endregion

        private string mENY;
        /// <summary>
        /// Stored under the key "erteknyilvanitas".
        /// </summary>
        public string ENY
        {
            get
            {
                return mENY;
            }
            set
            {
                mENY = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mENY = value.ToUpper();
                }
                OnPropertyChanged("ENY");

                mcolret = OszlopEllenorzes("ENY");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mUV;
        /// <summary>
        /// Stored under the key "arufizetes".
        /// </summary>
        public string UV
        {
            get
            {
                return mUV;
            }
            set
            {
                mUV = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mUV = value.ToUpper();
                }
                OnPropertyChanged("UV");

                mcolret = OszlopEllenorzes("UV");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mKSZOLGOK;
        /// <summary>
        /// Stored under the key "kulonszolgaltatasok".
        /// </summary>
        public string KSZOLGOK
        {
            get
            {
                return mKSZOLGOK;
            }
            set
            {
                mKSZOLGOK = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mKSZOLGOK = value.ToUpper();
                }
                OnPropertyChanged("KSZOLGOK");

                mcolret = OszlopEllenorzes("KSZOLGOK");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mMEGJ;
        /// <summary>
        /// Stored under the key "megjegyzes".
        /// </summary>
        public string MEGJ
        {
            get
            {
                return mMEGJ;
            }
            set
            {
                mMEGJ = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mMEGJ = value.ToUpper();
                }
                OnPropertyChanged("MEGJ");

                mcolret = OszlopEllenorzes("MEGJ");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mMASOLATOKSZAMA;
        /// <summary>
        /// Stored under the key "masolatok_szama"; held as text, so "2" and "02" count as different
        /// values in the duplicate check.
        /// </summary>
        public string MASOLATOKSZAMA
        {
            get
            {
                return mMASOLATOKSZAMA;
            }
            set
            {
                mMASOLATOKSZAMA = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mMASOLATOKSZAMA = value.ToUpper();
                }
                OnPropertyChanged("MASOLATOKSZAMA");

                mcolret = OszlopEllenorzes("MASOLATOKSZAMA");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mVALUTAERTEK;
        /// <summary>
        /// Stored under the key "vam_ertek", which does not follow the property name.
        /// </summary>
        public string VALUTAERTEK
        {
            get
            {
                return mVALUTAERTEK;
            }
            set
            {
                mVALUTAERTEK = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mVALUTAERTEK = value.ToUpper();
                }
                OnPropertyChanged("VALUTAERTEK");

                mcolret = OszlopEllenorzes("VALUTAERTEK");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mVALUTANEM;
        /// <summary>
        /// Stored under the key "valutanem".
        /// </summary>
        public string VALUTANEM
        {
            get
            {
                return mVALUTANEM;
            }
            set
            {
                mVALUTANEM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mVALUTANEM = value.ToUpper();
                }
                OnPropertyChanged("VALUTANEM");

                mcolret = OszlopEllenorzes("VALUTANEM");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mEXPORTENGEDELYSZAM;
        /// <summary>
        /// Stored under the key "expengedelyszam".
        /// </summary>
        public string EXPORTENGEDELYSZAM
        {
            get
            {
                return mEXPORTENGEDELYSZAM;
            }
            set
            {
                mEXPORTENGEDELYSZAM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mEXPORTENGEDELYSZAM = value.ToUpper();
                }
                OnPropertyChanged("EXPORTENGEDELYSZAM");

                mcolret = OszlopEllenorzes("EXPORTENGEDELYSZAM");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }
        
        private string mEMSPRINTPACK;
        /// <summary>
        /// Stored under the key "print_pack".
        /// </summary>
        public string EMSPRINTPACK
        {
            get
            {
                return mEMSPRINTPACK;
            }
            set
            {
                mEMSPRINTPACK = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mEMSPRINTPACK = value.ToUpper();
                }
                OnPropertyChanged("EMSPRINTPACK");

                mcolret = OszlopEllenorzes("EMSPRINTPACK");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mVAMTETELARUNEV;
        /// <summary>
        /// Stored under the key "aru_nev"; this and the following VAMTETELARU properties map to
        /// keys beginning with "aru_", except VAMTETELARUVAMTARIFAKOD.
        /// </summary>
        public string VAMTETELARUNEV
        {
            get
            {
                return mVAMTETELARUNEV;
            }
            set
            {
                mVAMTETELARUNEV = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mVAMTETELARUNEV = value.ToUpper();
                }
                OnPropertyChanged("VAMTETELARUNEV");

                mcolret = OszlopEllenorzes("VAMTETELARUNEV");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mVAMTETELARUDB;
        /// <summary>
        /// Stored under the key "aru_db".
        /// </summary>
        public string VAMTETELARUDB
        {
            get
            {
                return mVAMTETELARUDB;
            }
            set
            {
                mVAMTETELARUDB = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mVAMTETELARUDB = value.ToUpper();
                }
                OnPropertyChanged("VAMTETELARUDB");

                mcolret = OszlopEllenorzes("VAMTETELARUDB");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mVAMTETELARUERTEK;
        /// <summary>
        /// Stored under the key "aru_ertek".
        /// </summary>
        public string VAMTETELARUERTEK
        {
            get
            {
                return mVAMTETELARUERTEK;
            }
            set
            {
                mVAMTETELARUERTEK = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mVAMTETELARUERTEK = value.ToUpper();
                }
                OnPropertyChanged("VAMTETELARUERTEK");

                mcolret = OszlopEllenorzes("VAMTETELARUERTEK");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mVAMTETELARUVAMTARIFAKOD;
        /// <summary>
        /// Stored under the key "vam_tarifakod".
        /// </summary>
        public string VAMTETELARUVAMTARIFAKOD
        {
            get
            {
                return mVAMTETELARUVAMTARIFAKOD;
            }
            set
            {
                mVAMTETELARUVAMTARIFAKOD = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mVAMTETELARUVAMTARIFAKOD = value.ToUpper();
                }
                OnPropertyChanged("VAMTETELARUVAMTARIFAKOD");

                mcolret = OszlopEllenorzes("VAMTETELARUVAMTARIFAKOD");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mVAMTETELARUORSZAG;
        /// <summary>
        /// Stored under the key "aru_orszag"; it is compared with ORSZAG as well, so both cannot
        /// hold the same value.
        /// </summary>
        public string VAMTETELARUORSZAG
        {
            get
            {
                return mVAMTETELARUORSZAG;
            }
            set
            {
                mVAMTETELARUORSZAG = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mVAMTETELARUORSZAG = value.ToUpper();
                }
                OnPropertyChanged("VAMTETELARUORSZAG");

                mcolret = OszlopEllenorzes("VAMTETELARUORSZAG");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mVAMTETELARUMENNYISEGIEGYSEG;
        /// <summary>
        /// Stored under the key "aru_mennyisegi_egyseg".
        /// </summary>
        public string VAMTETELARUMENNYISEGIEGYSEG
        {
            get
            {
                return mVAMTETELARUMENNYISEGIEGYSEG;
            }
            set
            {
                mVAMTETELARUMENNYISEGIEGYSEG = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mVAMTETELARUMENNYISEGIEGYSEG = value.ToUpper();
                }
                OnPropertyChanged("VAMTETELARUMENNYISEGIEGYSEG");

                mcolret = OszlopEllenorzes("VAMTETELARUMENNYISEGIEGYSEG");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

            private string mVAMTETELARUSULY;
        /// <summary>
        /// Stored under the key "aru_suly".
        /// </summary>
        public string VAMTETELARUSULY
        {
            get
            {
                return mVAMTETELARUSULY;
            }
            set
            {
                mVAMTETELARUSULY = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mVAMTETELARUSULY = value.ToUpper();
                }
                OnPropertyChanged("VAMTETELARUSULY");

                mcolret = OszlopEllenorzes("VAMTETELARUSULY");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mDOKUMENTUMENGEDELYSZAM;
        /// <summary>
        /// Stored under the key "dokumentum_azonositoszam".
        /// </summary>
        public string DOKUMENTUMENGEDELYSZAM
        {
            get
            {
                return mDOKUMENTUMENGEDELYSZAM;
            }
            set
            {
                mDOKUMENTUMENGEDELYSZAM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mDOKUMENTUMENGEDELYSZAM = value.ToUpper();
                }
                OnPropertyChanged("DOKUMENTUMENGEDELYSZAM");

                mcolret = OszlopEllenorzes("DOKUMENTUMENGEDELYSZAM");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mDOKUMENTUMNEV;
        /// <summary>
        /// Stored under the key "nyomtatvany_szam", not a key derived from its own name.
        /// </summary>
        public string DOKUMENTUMNEV
        {
            get
            {
                return mDOKUMENTUMNEV;
            }
            set
            {
                mDOKUMENTUMNEV = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mDOKUMENTUMNEV = value.ToUpper();
                }
                OnPropertyChanged("DOKUMENTUMNEV");

                mcolret = OszlopEllenorzes("DOKUMENTUMNEV");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        private string mDOKUMENTUMTIPUS;
        /// <summary>
        /// Stored under the key "dokumentum_tipus"; the last property in the check order, so it
        /// loses any tie in which it is not the property being edited.
        /// </summary>
        public string DOKUMENTUMTIPUS
        {
            get
            {
                return mDOKUMENTUMTIPUS;
            }
            set
            {
                mDOKUMENTUMTIPUS = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mDOKUMENTUMTIPUS = value.ToUpper();
                }
                OnPropertyChanged("DOKUMENTUMTIPUS");

                mcolret = OszlopEllenorzes("DOKUMENTUMTIPUS");
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Values met so far in the current OszlopEllenorzes run; replaced with an empty list at
        /// the start of each run.
        /// </summary>
        private List<string> colOszlopok = new List<string>();
        /// <summary>
        /// Column descriptions copied from GlobalStatic by OszlopListaFeltolt; only the
        /// parameterless constructor passes them to ImpSzerkezet.
        /// </summary>
        private ObservableCollection<OszlopHelper> mOszlopLista;

        /// <summary>
        /// Result of the last OszlopEllenorzes: property name mapped to whether its value was still
        /// free. Null until the first setter runs; the rules index it only when their property is
        /// non-empty.
        /// </summary>
        private Dictionary<string, bool> mcolret;

        #endregion

        #region "private műveletek"
        /// <summary>
        /// Returns true and records ertek when it has not been met yet, false when it has. Null or
        /// empty values are never recorded and always return true, so any number of properties can
        /// be left empty without being reported as duplicates.
        /// </summary>
        bool OszlopErtekHozzaadasa(string ertek)
        {
            bool ret = true;
            if (!string.IsNullOrEmpty(ertek))
            {
                if (colOszlopok.Contains(ertek))
                {
                    ret = false;
                }
                else
                {
                    colOszlopok.Add(ertek);
                }
            }
            return ret;
        }
        /// <summary>
        /// Re-announces the property values and finally IsRendben, whose getter depends on the
        /// colRendben list the rules have just changed.
        /// </summary>
        void OnPropertyChangedAll()
        {
            OnPropertyChanged("SORSZAM");
            OnPropertyChanged("PARTNERKOD");
            OnPropertyChanged("NEV");
            OnPropertyChanged("SZERVEZET");
            OnPropertyChanged("ORSZAG");
            OnPropertyChanged("CIM");
            OnPropertyChanged("IRSZAM");
            OnPropertyChanged("TELEPULES");
            OnPropertyChanged("EMAIL");
            OnPropertyChanged("TELSZAM");
            OnPropertyChanged("FAX");
            OnPropertyChanged("UGYF1");
            OnPropertyChanged("UGYF2");
            OnPropertyChanged("KULDEMENYTIPUS");
            OnPropertyChanged("TOMEG");
            OnPropertyChanged("ENY");
            OnPropertyChanged("UV");
            OnPropertyChanged("KSZOLGOK");
            OnPropertyChanged("MEGJ");
            OnPropertyChanged("MASOLATOKSZAMA");
            OnPropertyChanged("VALUTAERTEK");
            OnPropertyChanged("VALUTANEM");
            OnPropertyChanged("EXPORTENGEDELYSZAM");
            OnPropertyChanged("ARUTARTALOM");
            OnPropertyChanged("EMSPRINTPACK");
            OnPropertyChanged("VAMTETELARUNEV");
            OnPropertyChanged("VAMTETELARUDB");
            OnPropertyChanged("VAMTETELARUERTEK");
            OnPropertyChanged("VAMTETELARUVAMTARIFAKOD");
            OnPropertyChanged("VAMTETELARUORSZAG");
            OnPropertyChanged("VAMTETELARUSULY");
            OnPropertyChanged("DOKUMENTUMENGEDELYSZAM");
            OnPropertyChanged("DOKUMENTUMNEV");
            OnPropertyChanged("DOKUMENTUMTIPUS");
            OnPropertyChanged("IsRendben");
        }
        /// <summary>
        /// Adds the entry for property Nev only in its own pass: pass 0 takes every name except
        /// sElso, any later pass takes only sElso. Since OszlopEllenorzes passes each name once per
        /// pass, each name is added exactly once; a second Add of the same key would throw.
        /// </summary>
        private void AddRet(Dictionary<string, bool> colret, string Nev, string propErtek, string sElso, int iFutas)
        {
            bool bAdd;
            switch (iFutas)
            {
                case 0:
                    // In the first pass the edited property is left out so that it does not claim
                    // its value before the others.
                    if (Nev != sElso)
                    {
                        bAdd = OszlopErtekHozzaadasa(propErtek);
                        colret.Add(Nev, bAdd);
                    }
                    break;
                default:
                    // In the second pass only the edited property is added, after every other
                    // value has been recorded.
                    if (Nev == sElso)
                    {
                        bAdd = OszlopErtekHozzaadasa(propErtek);
                        colret.Add(Nev, bAdd);
                    }
                    break;
            }
        }

        /// <summary>
        /// Maps each property name to whether its value was still free when scanned in list order,
        /// with ElsoNev moved to the end. Example: NEV and CIM both hold "A" and IRSZAM is set to
        /// "A": pass 0 records NEV true and CIM false and skips IRSZAM; pass 1 finds "A" taken and
        /// records IRSZAM false.
        /// </summary>
        private Dictionary<string, bool> OszlopEllenorzes(string ElsoNev)
        {
            Dictionary<string, bool> colret = new Dictionary<string, bool>();
            // Starting empty keeps values seen in an earlier run from marking values in this one
            // as duplicates.
            colOszlopok = new List<string>();

            #region "kettesével utólag hozzáadva"
            // Two passes over the same call list: iFutas 0 skips ElsoNev, iFutas 1 handles only
            // ElsoNev, so the edited property is always compared against all the others.
            for (int iFutas = 0; iFutas <= 1; iFutas++)
            {
                AddRet(colret, "SORSZAM", SORSZAM, ElsoNev, iFutas);
                AddRet(colret, "PARTNERKOD", PARTNERKOD, ElsoNev, iFutas);
                AddRet(colret, "NEV", NEV, ElsoNev, iFutas);
                AddRet(colret, "SZERVEZET", SZERVEZET, ElsoNev, iFutas);
                AddRet(colret, "ORSZAG", ORSZAG, ElsoNev, iFutas);
                AddRet(colret, "CIM", CIM, ElsoNev, iFutas);
                AddRet(colret, "IRSZAM", IRSZAM, ElsoNev, iFutas);
                AddRet(colret, "TELEPULES", TELEPULES, ElsoNev, iFutas);
                AddRet(colret, "EMAIL", EMAIL, ElsoNev, iFutas);
                AddRet(colret, "TELSZAM", TELSZAM, ElsoNev, iFutas);
                AddRet(colret, "FAX", FAX, ElsoNev, iFutas);
                AddRet(colret, "UGYF1", UGYF1, ElsoNev, iFutas);
                AddRet(colret, "UGYF2", UGYF2, ElsoNev, iFutas);
                AddRet(colret, "KULDEMENYTIPUS", KULDEMENYTIPUS, ElsoNev, iFutas);
                AddRet(colret, "TOMEG", TOMEG, ElsoNev, iFutas);
                #region "Új üzenetek"
                // These three keep their place between TOMEG and ENY in the check order.
                AddRet(colret, "KEZBESITHETETLENSEGRENDELKEZES", KEZBESITHETETLENSEGRENDELKEZES, ElsoNev, iFutas);
                AddRet(colret, "KEZBESITHETETLENSEGRENDELKEZES_PARAMETER", KEZBESITHETETLENSEGRENDELKEZES_PARAMETER, ElsoNev, iFutas);
                AddRet(colret, "KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD", KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD, ElsoNev, iFutas);
                #endregion
                AddRet(colret, "ENY", ENY, ElsoNev, iFutas);
                AddRet(colret, "UV", UV, ElsoNev, iFutas);
                AddRet(colret, "KSZOLGOK", KSZOLGOK, ElsoNev, iFutas);
                AddRet(colret, "MEGJ", MEGJ, ElsoNev, iFutas);
                AddRet(colret, "MASOLATOKSZAMA", MASOLATOKSZAMA, ElsoNev, iFutas);
                AddRet(colret, "VALUTAERTEK", VALUTAERTEK, ElsoNev, iFutas);
                AddRet(colret, "VALUTANEM", VALUTANEM, ElsoNev, iFutas);
                AddRet(colret, "EXPORTENGEDELYSZAM", EXPORTENGEDELYSZAM, ElsoNev, iFutas);
                AddRet(colret, "ARUTARTALOM", ARUTARTALOM, ElsoNev, iFutas);
                AddRet(colret, "EMSPRINTPACK", EMSPRINTPACK, ElsoNev, iFutas);
                AddRet(colret, "VAMTETELARUNEV", VAMTETELARUNEV, ElsoNev, iFutas);
                AddRet(colret, "VAMTETELARUDB", VAMTETELARUDB, ElsoNev, iFutas);
                AddRet(colret, "VAMTETELARUERTEK", VAMTETELARUERTEK, ElsoNev, iFutas);
                AddRet(colret, "VAMTETELARUVAMTARIFAKOD", VAMTETELARUVAMTARIFAKOD, ElsoNev, iFutas);
                AddRet(colret, "VAMTETELARUORSZAG", VAMTETELARUORSZAG, ElsoNev, iFutas);
                AddRet(colret, "VAMTETELARUMENNYISEGIEGYSEG", VAMTETELARUMENNYISEGIEGYSEG, ElsoNev, iFutas);
                AddRet(colret, "VAMTETELARUSULY", VAMTETELARUSULY, ElsoNev, iFutas);
                AddRet(colret, "DOKUMENTUMENGEDELYSZAM", DOKUMENTUMENGEDELYSZAM, ElsoNev, iFutas);
                AddRet(colret, "DOKUMENTUMNEV", DOKUMENTUMNEV, ElsoNev, iFutas);
                AddRet(colret, "DOKUMENTUMTIPUS", DOKUMENTUMTIPUS, ElsoNev, iFutas);
            }
            #endregion

            // Holds a key for every listed property, which the rules depend on when they read
            // mcolret by name.
            return colret;
        }

        /// <summary>
        /// VM inicializálása
        /// </summary>
        private void KuldemenyImpSzerkezetInitialize()
        {
            // Only raises a notification for IsRendben; its value still comes from colRendben.
            IsRendben = false;

            // Runs every setter with the stored values before any rule below is registered, so
            // mcolret already describes the loaded values when the rules are added.
            VMFeltolt();

            #region "Validation"
            // Each rule below is bound to one property: it clears that name from colRendben,
            // passes an empty value unchecked, and otherwise fails with the VALIDEUNIQ message
            // when mcolret marked the value as taken.
            Validator.AddRule(() => SORSZAM,
            () =>
            {
                // Starts as a passing result, which is what an empty value returns.
                var result = new RuleResult();
                // Removed before the check so that a duplicate that has been resolved drops out of
                // colRendben and IsRendben can become true again.
                colRendben.Remove("SORSZAM");

                if (!string.IsNullOrEmpty(SORSZAM))
                {
                    // mcolret already has this key, because each setter rebuilds it for all
                    // property names before calling ValidateAll.
                    result = RuleResult.Assert(mcolret["SORSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        // Adding the name here makes IsRendben false and disables RendbenCommand
                        // until this rule passes again.
                        colRendben.Add("SORSZAM");
                    }
                }
                return result;
            });

            // Same check for PARTNERKOD; a failure here alone is enough to keep IsRendben false.
            Validator.AddRule(() => PARTNERKOD,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("PARTNERKOD");

                if (!string.IsNullOrEmpty(PARTNERKOD))
                {
                    result = RuleResult.Assert(mcolret["PARTNERKOD"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("PARTNERKOD");
                    }
                }
                return result;
            });

            // Which of two equal values fails depends on the last edit. Example: SORSZAM and NEV
            // hold "A" and CIM, edited last, also holds "A", so SORSZAM passes and NEV and CIM
            // fail. Clearing CIM then reruns the check with CIM last, and NEV still fails because
            // SORSZAM comes first in the list.
            Validator.AddRule(() => NEV,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("NEV");

                if (!string.IsNullOrEmpty(NEV))
                {
                    result = RuleResult.Assert(mcolret["NEV"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("NEV");
                    }
                }
                return result;
            });

            // Same check for SZERVEZET.
            Validator.AddRule(() => SZERVEZET,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("SZERVEZET");

                if (!string.IsNullOrEmpty(SZERVEZET))
                {
                    result = RuleResult.Assert(mcolret["SZERVEZET"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("SZERVEZET");
                    }
                }

                return result;
            });

            // Same check for ORSZAG; its value is also compared with VAMTETELARUORSZAG, as all
            // properties share one check.
            Validator.AddRule(() => ORSZAG,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("ORSZAG");

                if (!string.IsNullOrEmpty(ORSZAG))
                {
                    result = RuleResult.Assert(mcolret["ORSZAG"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("ORSZAG");

                    }
                }
                return result;
            });

            // Same check for CIM, read from mcolret under the property name, not under the storage
            // key "cimzett_cim".
            Validator.AddRule(() => CIM,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("CIM");

                if (!string.IsNullOrEmpty(CIM))
                {
                    result = RuleResult.Assert(mcolret["CIM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("CIM");
                    }
                }
                return result;
            });

            // Same check for IRSZAM.
            Validator.AddRule(() => IRSZAM,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("IRSZAM");

                if (!string.IsNullOrEmpty(IRSZAM))
                {
                    result = RuleResult.Assert(mcolret["IRSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("IRSZAM");
                    }
                }
                return result;
            });

            // Same check for TELEPULES.
            Validator.AddRule(() => TELEPULES,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("TELEPULES");

                if (!string.IsNullOrEmpty(TELEPULES))
                {
                    result = RuleResult.Assert(mcolret["TELEPULES"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("TELEPULES");
                    }
                }
                return result;
            });

            // Same check for EMAIL; the value is already uppercased when it is compared.
            Validator.AddRule(() => EMAIL,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("EMAIL");

                if (!string.IsNullOrEmpty(EMAIL))
                {
                    result = RuleResult.Assert(mcolret["EMAIL"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("EMAIL");
                    }
                }
                return result;
            });

            // Same check for TELSZAM.
            Validator.AddRule(() => TELSZAM,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("TELSZAM");

                if (!string.IsNullOrEmpty(TELSZAM))
                {
                    result = RuleResult.Assert(mcolret["TELSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("TELSZAM");
                    }
                }
                return result;
            });

            // Same check for FAX.
            Validator.AddRule(() => FAX,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("FAX");

                if (!string.IsNullOrEmpty(FAX))
                {
                    result = RuleResult.Assert(mcolret["FAX"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("FAX");
                    }
                }
                return result;
            });

            // Same check for UGYF1.
            Validator.AddRule(() => UGYF1,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("UGYF1");

                if (!string.IsNullOrEmpty(UGYF1))
                {
                    result = RuleResult.Assert(mcolret["UGYF1"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("UGYF1");
                    }
                }
                return result;
            });

            // Same check for UGYF2.
            Validator.AddRule(() => UGYF2,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("UGYF2");

                if (!string.IsNullOrEmpty(UGYF2))
                {
                    result = RuleResult.Assert(mcolret["UGYF2"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("UGYF2");
                    }
                }
                return result;
            });

            // Same check for KULDEMENYTIPUS.
            Validator.AddRule(() => KULDEMENYTIPUS,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("KULDEMENYTIPUS");

                if (!string.IsNullOrEmpty(KULDEMENYTIPUS))
                {
                    result = RuleResult.Assert(mcolret["KULDEMENYTIPUS"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("KULDEMENYTIPUS");
                    }
                }
                return result;
            });

            // Same check for TOMEG.
            Validator.AddRule(() => TOMEG,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("TOMEG");

                if (!string.IsNullOrEmpty(TOMEG))
                {
                    result = RuleResult.Assert(mcolret["TOMEG"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("TOMEG");
                    }
                }
                return result;
            });

            #region "Új mezők - leftover a régiből - validáció alkalmazása"

            // These three rules check the KEZBESITHETETLENSEGRENDELKEZES properties in the same
            // way as the rules above.
            Validator.AddRule(() => KEZBESITHETETLENSEGRENDELKEZES,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("KEZBESITHETETLENSEGRENDELKEZES");

                if (!string.IsNullOrEmpty(KEZBESITHETETLENSEGRENDELKEZES))
                {
                    result = RuleResult.Assert(mcolret["KEZBESITHETETLENSEGRENDELKEZES"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("KEZBESITHETETLENSEGRENDELKEZES");
                    }
                }
                return result;
            });

            Validator.AddRule(() => KEZBESITHETETLENSEGRENDELKEZES_PARAMETER,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("KEZBESITHETETLENSEGRENDELKEZES_PARAMETER");

                if (!string.IsNullOrEmpty(KEZBESITHETETLENSEGRENDELKEZES_PARAMETER))
                {
                    result = RuleResult.Assert(mcolret["KEZBESITHETETLENSEGRENDELKEZES_PARAMETER"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("KEZBESITHETETLENSEGRENDELKEZES_PARAMETER");
                    }
                }
                return result;
            });

            Validator.AddRule(() => KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD");

                if (!string.IsNullOrEmpty(KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD))
                {
                    result = RuleResult.Assert(mcolret["KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD");
                    }
                }
                return result;
            });

            // Same check for ENY.
            Validator.AddRule(() => ENY,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("ENY");

                if (!string.IsNullOrEmpty(ENY))
                {
                    result = RuleResult.Assert(mcolret["ENY"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("ENY");
                    }
                }
                return result;
            });

            // Same check for UV.
            Validator.AddRule(() => UV,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("UV");

                if (!string.IsNullOrEmpty(UV))
                {
                    result = RuleResult.Assert(mcolret["UV"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("UV");
                    }
                }
                return result;
            });

            // Same check for KSZOLGOK.
            Validator.AddRule(() => KSZOLGOK,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("KSZOLGOK");

                if (!string.IsNullOrEmpty(KSZOLGOK))
                {
                    result = RuleResult.Assert(mcolret["KSZOLGOK"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("KSZOLGOK");
                    }
                }
                return result;
            });

            // Same check for MEGJ.
            Validator.AddRule(() => MEGJ,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("MEGJ");

                if (!string.IsNullOrEmpty(MEGJ))
                {
                    result = RuleResult.Assert(mcolret["MEGJ"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("MEGJ");
                    }
                }
                return result;
            });

            // Same check for MASOLATOKSZAMA.
            Validator.AddRule(() => MASOLATOKSZAMA,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("MASOLATOKSZAMA");

                if (!string.IsNullOrEmpty(MASOLATOKSZAMA))
                {
                    result = RuleResult.Assert(mcolret["MASOLATOKSZAMA"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("MASOLATOKSZAMA");
                    }
                }
                return result;
            });

            // Same check for VALUTAERTEK.
            Validator.AddRule(() => VALUTAERTEK,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("VALUTAERTEK");

                if (!string.IsNullOrEmpty(VALUTAERTEK))
                {
                    result = RuleResult.Assert(mcolret["VALUTAERTEK"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("VALUTAERTEK");
                    }
                }
                return result;
            });

            // Same check for VALUTANEM.
            Validator.AddRule(() => VALUTANEM,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("VALUTANEM");

                if (!string.IsNullOrEmpty(VALUTANEM))
                {
                    result = RuleResult.Assert(mcolret["VALUTANEM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("VALUTANEM");
                    }
                }
                return result;
            });

            // Same check for EXPORTENGEDELYSZAM.
            Validator.AddRule(() => EXPORTENGEDELYSZAM,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("EXPORTENGEDELYSZAM");

                if (!string.IsNullOrEmpty(EXPORTENGEDELYSZAM))
                {
                    result = RuleResult.Assert(mcolret["EXPORTENGEDELYSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("EXPORTENGEDELYSZAM");
                    }
                }
                return result;
            });

            // Same check for ARUTARTALOM, whose mcolret entry is built at its later place in the
            // check order.
            Validator.AddRule(() => ARUTARTALOM,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("ARUTARTALOM");

                if (!string.IsNullOrEmpty(ARUTARTALOM))
                {
                    result = RuleResult.Assert(mcolret["ARUTARTALOM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("ARUTARTALOM");
                    }
                }
                return result;
            });

            // Same check for EMSPRINTPACK.
            Validator.AddRule(() => EMSPRINTPACK,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("EMSPRINTPACK");

                if (!string.IsNullOrEmpty(EMSPRINTPACK))
                {
                    result = RuleResult.Assert(mcolret["EMSPRINTPACK"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("EMSPRINTPACK");
                    }
                }
                return result;
            });

            // Same check for VAMTETELARUNEV.
            Validator.AddRule(() => VAMTETELARUNEV,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("VAMTETELARUNEV");

                if (!string.IsNullOrEmpty(VAMTETELARUNEV))
                {
                    result = RuleResult.Assert(mcolret["VAMTETELARUNEV"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("VAMTETELARUNEV");
                    }
                }
                return result;
            });

            // Same check for VAMTETELARUDB.
            Validator.AddRule(() => VAMTETELARUDB,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("VAMTETELARUDB");

                if (!string.IsNullOrEmpty(VAMTETELARUDB))
                {
                    result = RuleResult.Assert(mcolret["VAMTETELARUDB"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("VAMTETELARUDB");
                    }
                }
                return result;
            });

            // Same check for VAMTETELARUERTEK.
            Validator.AddRule(() => VAMTETELARUERTEK,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("VAMTETELARUERTEK");

                if (!string.IsNullOrEmpty(VAMTETELARUERTEK))
                {
                    result = RuleResult.Assert(mcolret["VAMTETELARUERTEK"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("VAMTETELARUERTEK");
                    }
                }
                return result;
            });

            // Same check for VAMTETELARUVAMTARIFAKOD.
            Validator.AddRule(() => VAMTETELARUVAMTARIFAKOD,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("VAMTETELARUVAMTARIFAKOD");

                if (!string.IsNullOrEmpty(VAMTETELARUVAMTARIFAKOD))
                {
                    result = RuleResult.Assert(mcolret["VAMTETELARUVAMTARIFAKOD"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("VAMTETELARUVAMTARIFAKOD");
                    }
                }
                return result;
            });

            // Same check for VAMTETELARUORSZAG.
            Validator.AddRule(() => VAMTETELARUORSZAG,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("VAMTETELARUORSZAG");

                if (!string.IsNullOrEmpty(VAMTETELARUORSZAG))
                {
                    result = RuleResult.Assert(mcolret["VAMTETELARUORSZAG"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("VAMTETELARUORSZAG");
                    }
                }
                return result;
            });

            // Same check for VAMTETELARUMENNYISEGIEGYSEG.
            Validator.AddRule(() => VAMTETELARUMENNYISEGIEGYSEG,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("VAMTETELARUMENNYISEGIEGYSEG");

                if (!string.IsNullOrEmpty(VAMTETELARUMENNYISEGIEGYSEG))
                {
                    result = RuleResult.Assert(mcolret["VAMTETELARUMENNYISEGIEGYSEG"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("VAMTETELARUMENNYISEGIEGYSEG");
                    }
                }
                return result;
            });

            // Same check for VAMTETELARUSULY.
            Validator.AddRule(() => VAMTETELARUSULY,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("VAMTETELARUSULY");

                if (!string.IsNullOrEmpty(VAMTETELARUSULY))
                {
                    result = RuleResult.Assert(mcolret["VAMTETELARUSULY"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("VAMTETELARUSULY");
                    }
                }
                return result;
            });

            // Same check for DOKUMENTUMENGEDELYSZAM.
            Validator.AddRule(() => DOKUMENTUMENGEDELYSZAM,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("DOKUMENTUMENGEDELYSZAM");

                if (!string.IsNullOrEmpty(DOKUMENTUMENGEDELYSZAM))
                {
                    result = RuleResult.Assert(mcolret["DOKUMENTUMENGEDELYSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("DOKUMENTUMENGEDELYSZAM");
                    }
                }
                return result;
            });

            // Same check for DOKUMENTUMNEV.
            Validator.AddRule(() => DOKUMENTUMNEV,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("DOKUMENTUMNEV");

                if (!string.IsNullOrEmpty(DOKUMENTUMNEV))
                {
                    result = RuleResult.Assert(mcolret["DOKUMENTUMNEV"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("DOKUMENTUMNEV");
                    }
                }
                return result;
            });

            // Same check for DOKUMENTUMTIPUS.
            Validator.AddRule(() => DOKUMENTUMTIPUS,
            () =>
            {
                var result = new RuleResult();
                colRendben.Remove("DOKUMENTUMTIPUS");

                if (!string.IsNullOrEmpty(DOKUMENTUMTIPUS))
                {
                    result = RuleResult.Assert(mcolret["DOKUMENTUMTIPUS"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!result.IsValid)
                    {
                        colRendben.Add("DOKUMENTUMTIPUS");
                    }
                }
                return result;
            });
            #endregion

            #endregion
        }

        /// <summary>
        /// UI-ból feltölti az UL-t
        /// </summary>
        private void ULFeltolt()
        {
            // Each key here must match the one VMFeltolt reads, or a value saved under one key
            // would come back empty on the next load.
            oUL.SetOszlopAzonosito("sorszam", SORSZAM);
            oUL.SetOszlopAzonosito("partnerkod", PARTNERKOD);
            oUL.SetOszlopAzonosito("nev", NEV);
            oUL.SetOszlopAzonosito("szervezet", SZERVEZET);
            oUL.SetOszlopAzonosito("orszag", ORSZAG);
            // CIM is written under "cimzett_cim".
            oUL.SetOszlopAzonosito("cimzett_cim", CIM);
            oUL.SetOszlopAzonosito("iranyitoszam", IRSZAM);
            oUL.SetOszlopAzonosito("telepules", TELEPULES);
            oUL.SetOszlopAzonosito("email", EMAIL);
            oUL.SetOszlopAzonosito("telefon", TELSZAM);
            oUL.SetOszlopAzonosito("fax", FAX);
            oUL.SetOszlopAzonosito("ugyfeladat1", UGYF1);
            oUL.SetOszlopAzonosito("ugyfeladat2", UGYF2);
            oUL.SetOszlopAzonosito("kuldtip", KULDEMENYTIPUS);
            oUL.SetOszlopAzonosito("tomeg", TOMEG);

            // The three KEZBESITHETETLENSEGRENDELKEZES values are written next, under the same
            // keys VMFeltolt reads them from.
            oUL.SetOszlopAzonosito("kezbesithetetlenseg_rendelkezes", KEZBESITHETETLENSEGRENDELKEZES);
            oUL.SetOszlopAzonosito("kezbesithetetlenseg_rendelkezes_parameter", KEZBESITHETETLENSEGRENDELKEZES_PARAMETER);
            oUL.SetOszlopAzonosito("kezbesithetetlenseg_rendelkezes_szallmod", KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD);

            oUL.SetOszlopAzonosito("erteknyilvanitas", ENY);
            oUL.SetOszlopAzonosito("arufizetes", UV);
            oUL.SetOszlopAzonosito("kulonszolgaltatasok", KSZOLGOK);
            oUL.SetOszlopAzonosito("megjegyzes", MEGJ);
            oUL.SetOszlopAzonosito("masolatok_szama", MASOLATOKSZAMA);
            oUL.SetOszlopAzonosito("vam_ertek", VALUTAERTEK);
            oUL.SetOszlopAzonosito("valutanem", VALUTANEM);
            oUL.SetOszlopAzonosito("expengedelyszam", EXPORTENGEDELYSZAM);
            oUL.SetOszlopAzonosito("aru_tartalom", ARUTARTALOM);
            oUL.SetOszlopAzonosito("print_pack", EMSPRINTPACK);
            oUL.SetOszlopAzonosito("aru_nev", VAMTETELARUNEV);
            oUL.SetOszlopAzonosito("aru_db", VAMTETELARUDB);
            oUL.SetOszlopAzonosito("aru_ertek", VAMTETELARUERTEK);
            oUL.SetOszlopAzonosito("vam_tarifakod", VAMTETELARUVAMTARIFAKOD);
            oUL.SetOszlopAzonosito("aru_orszag", VAMTETELARUORSZAG);
            oUL.SetOszlopAzonosito("aru_mennyisegi_egyseg", VAMTETELARUMENNYISEGIEGYSEG);
            oUL.SetOszlopAzonosito("aru_suly", VAMTETELARUSULY);
            oUL.SetOszlopAzonosito("dokumentum_azonositoszam", DOKUMENTUMENGEDELYSZAM);
            // DOKUMENTUMNEV is written under "nyomtatvany_szam".
            oUL.SetOszlopAzonosito("nyomtatvany_szam", DOKUMENTUMNEV);
            oUL.SetOszlopAzonosito("dokumentum_tipus", DOKUMENTUMTIPUS);
        }
        /// <summary>
        /// ULból feltölti a UI-t
        /// </summary>
        private void VMFeltolt()
        {
            // Each assignment goes through the full setter, so every loaded value is uppercased
            // and triggers its own OszlopEllenorzes and ValidateAll; the map left at the end is
            // the one built for DOKUMENTUMTIPUS, the last assignment.
            SORSZAM = oUL.GetOszlopAzonosito("sorszam");
            PARTNERKOD = oUL.GetOszlopAzonosito("partnerkod");
            NEV = oUL.GetOszlopAzonosito("nev");
            SZERVEZET = oUL.GetOszlopAzonosito("szervezet");
            ORSZAG = oUL.GetOszlopAzonosito("orszag");
            CIM = oUL.GetOszlopAzonosito("cimzett_cim");
            IRSZAM = oUL.GetOszlopAzonosito("iranyitoszam");
            TELEPULES = oUL.GetOszlopAzonosito("telepules");
            EMAIL = oUL.GetOszlopAzonosito("email");
            TELSZAM = oUL.GetOszlopAzonosito("telefon");
            FAX = oUL.GetOszlopAzonosito("fax");
            UGYF1 = oUL.GetOszlopAzonosito("ugyfeladat1");
            UGYF2 = oUL.GetOszlopAzonosito("ugyfeladat2");
            KULDEMENYTIPUS = oUL.GetOszlopAzonosito("kuldtip");
            TOMEG = oUL.GetOszlopAzonosito("tomeg");

            // Read at this point so that the values are loaded in the same order as ULFeltolt
            // writes them.
            KEZBESITHETETLENSEGRENDELKEZES = oUL.GetOszlopAzonosito("kezbesithetetlenseg_rendelkezes");
            KEZBESITHETETLENSEGRENDELKEZES_PARAMETER = oUL.GetOszlopAzonosito("kezbesithetetlenseg_rendelkezes_parameter");
            KEZBESITHETETLENSEGRENDELKEZES_SZALLITASIMOD = oUL.GetOszlopAzonosito("kezbesithetetlenseg_rendelkezes_szallmod");

            ENY = oUL.GetOszlopAzonosito("erteknyilvanitas");
            UV = oUL.GetOszlopAzonosito("arufizetes");
            KSZOLGOK = oUL.GetOszlopAzonosito("kulonszolgaltatasok");
            MEGJ = oUL.GetOszlopAzonosito("megjegyzes");
            MASOLATOKSZAMA = oUL.GetOszlopAzonosito("masolatok_szama");
            VALUTAERTEK = oUL.GetOszlopAzonosito("vam_ertek");
            VALUTANEM = oUL.GetOszlopAzonosito("valutanem");
            EXPORTENGEDELYSZAM = oUL.GetOszlopAzonosito("expengedelyszam");
            ARUTARTALOM = oUL.GetOszlopAzonosito("aru_tartalom");
            EMSPRINTPACK = oUL.GetOszlopAzonosito("print_pack");
            VAMTETELARUNEV = oUL.GetOszlopAzonosito("aru_nev");
            VAMTETELARUDB = oUL.GetOszlopAzonosito("aru_db");
            VAMTETELARUERTEK = oUL.GetOszlopAzonosito("aru_ertek");
            VAMTETELARUVAMTARIFAKOD = oUL.GetOszlopAzonosito("vam_tarifakod");
            VAMTETELARUORSZAG = oUL.GetOszlopAzonosito("aru_orszag");
            VAMTETELARUMENNYISEGIEGYSEG = oUL.GetOszlopAzonosito("aru_mennyisegi_egyseg");
            VAMTETELARUSULY = oUL.GetOszlopAzonosito("aru_suly");
            DOKUMENTUMENGEDELYSZAM = oUL.GetOszlopAzonosito("dokumentum_azonositoszam");
            DOKUMENTUMNEV = oUL.GetOszlopAzonosito("nyomtatvany_szam");
            DOKUMENTUMTIPUS = oUL.GetOszlopAzonosito("dokumentum_tipus");
        }

        /// <summary>
        /// mentés
        /// </summary>
        private void Mentes()
        {
            // Copies the current properties into oUL before its Mentes runs, so that save uses the
            // values on screen.
            ULFeltolt();
            oUL.Mentes();
        }

        void OszlopListaFeltolt()
        {
            // A new collection is built on each call rather than cleared, so an ImpSzerkezet given
            // the earlier collection keeps it unchanged.
            mOszlopLista = new ObservableCollection<OszlopHelper>();

            // Copies each OszlopHelper from GlobalStatic in the order GlobalStatic returns them.
            foreach (OszlopHelper a in GlobalStatic.GetNemzetkoziKuldemenyOszlopokSzerkezet())
            {
                mOszlopLista.Add(a);
            }
        }


        #endregion

        #region "Commandok"
        private RelayCommand rendbenCommand;
        /// <summary>
        /// Created on first access and reused afterwards, so every binding gets the same command
        /// object.
        /// </summary>
        public RelayCommand RendbenCommand
        {
            get
            {
                if (rendbenCommand == null)
                    rendbenCommand = new RelayCommand(RendbenExecute, RendbenCanExecute);
                return rendbenCommand;
            }
        }

        private void RendbenExecute()
        {
            // Saves before raising Rendben, so a subscriber to the event runs only after ULFeltolt
            // and oUL.Mentes have finished.
            Mentes();
            OnRendben();
        }
        private bool RendbenCanExecute()
        {
            // Enabled only while no rule has failed, that is while colRendben is empty.
            return IsRendben;
        }
        /// <summary>
        /// eseménykezelő a "Rendben" gombra
        /// </summary>
        public event EventHandler Rendben;
        /// <summary>
        /// Raises Rendben with this view model as sender and empty event arguments; the null check
        /// skips the call when nothing has subscribed.
        /// </summary>
        protected void OnRendben()
        {
            if (Rendben != null) // ha valaki feliratkozott a Rendben eseményre
            {
                Rendben(this, EventArgs.Empty);
            }
        }
        #endregion
    }
    #endregion
}
