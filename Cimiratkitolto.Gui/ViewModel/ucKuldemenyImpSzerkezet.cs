/*
 * Holds one editable column identifier for each of the 25 fields of a Kuldemeny import structure,
 * loads them from an ImpSzerkezet when constructed, and writes them back and saves that object
 * when the Rendben command runs. Every property setter upper-cases its value, rebuilds the
 * per-field uniqueness map mcolret through OszlopEllenorzes, reruns all validation rules and then
 * re-raises change notification for every field. Each rule reads its own entry in mcolret, so a
 * non-empty identifier that repeats another field's identifier becomes an error. The names of
 * failing fields are collected in colRendben, which decides IsRendben and so whether the command
 * can execute. Properties are tied to ImpSzerkezet keys only through the matching string pairs in
 * ULFeltolt and VMFeltolt.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// View model for editing the column identifiers of the import structure held in oUL; all state
    /// changes go through the property setters, which keep mcolret, colRendben and the bound view
    /// in step.
    /// </summary>
    class ucKuldemenyImpSzerkezet : ViewModelBase
    {
        /// <summary>
        /// Names of the properties whose current identifier failed the uniqueness rule. Each rule
        /// removes its own name before re-checking and adds it back only on failure, so a name
        /// appears at most once, and an empty list is what makes IsRendben true.
        /// </summary>
        readonly List<string> colRendben = new List<string>();
        /// <summary>
        /// Identifiers already claimed during the current OszlopEllenorzes call. That method
        /// replaces it with a new list at the start of each call, so values from an earlier check
        /// never affect the next one.
        /// </summary>
        List<string> colOszlopok = new List<string>();
        /// <summary>
        /// The structure object the properties are read from in VMFeltolt and written to in
        /// ULFeltolt. It is either created by the parameterless constructor or supplied by the
        /// caller.
        /// </summary>
        readonly ImpSzerkezet oUL;
        /// <summary>
        /// Column list built by OszlopListaFeltolt. The parameterless constructor passes it to the
        /// new ImpSzerkezet, so it has to be filled before that call.
        /// </summary>
        ObservableCollection<OszlopHelper> mOszlopLista;

        /// <summary>
        /// Returns the OszlopMegfeleltetes of oUL, read on every access rather than kept in this
        /// class.
        /// </summary>
        public Dictionary<string, string> GetOszlopMegfeleltetes
        {
            get
            {
                return oUL.OszlopMegfeleltetes;
            }
        }

        /// <summary>
        /// Backing fields of the identifier properties. After construction none of them is null,
        /// because VMFeltolt assigns every property through its setter, which stores either an
        /// empty string or an upper-cased value.
        /// </summary>
        string mNEV;
        string mIRSZAM;
        string mTELEPULES;
        string mCIM;
        string mTOMEG;
        string mALAPDIJ;
        string mENY;
        string mUV;
        string mKSZOLGOK;
        string mUGYF1;
        string mUGYF2;
        string mMEGJ;
        string mEMAIL;
        string mPARTNERKOD;
        string mTELSZAM;
        string mCIMKOZTNEV;
        string mCIMKOZTJELLEG;
        string mCIMKOZTHSZ;
        string mKEZBESITOHELY;
        string mMERETX;
        string mMERETY;
        string mMERETZ;
        string mMasolat;
        string mInverz;
        string mFixnap;

        /// <summary>
        /// Claims ertek as a column identifier. It returns false only when ertek is non-empty and
        /// already in colOszlopok; otherwise it records a non-empty value and returns true. Null or
        /// empty values are never recorded, so any number of unassigned fields pass together. The
        /// Contains check is case-sensitive, but the setters upper-case every value first, so "a"
        /// and "A" collide.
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
        /// Raises change notification for every identifier property and for IsRendben. A single
        /// edit can change another field's validity: if CIM was flagged as a duplicate of NEV and
        /// NEV is then changed, CIM becomes valid again, and its error display must be refreshed
        /// too.
        /// </summary>
        void OnPropertyChangedAll()
        {
            OnPropertyChanged(nameof(NEV));
            OnPropertyChanged(nameof(IRSZAM));
            OnPropertyChanged(nameof(TELEPULES));
            OnPropertyChanged(nameof(CIM));
            OnPropertyChanged(nameof(TOMEG));
            OnPropertyChanged(nameof(ALAPDIJ));
            OnPropertyChanged(nameof(ENY));
            OnPropertyChanged(nameof(UV));
            OnPropertyChanged(nameof(KSZOLGOK));
            OnPropertyChanged(nameof(UGYF1));
            OnPropertyChanged(nameof(UGYF2));
            OnPropertyChanged(nameof(EMAIL));
            OnPropertyChanged(nameof(TELSZAM));
            OnPropertyChanged(nameof(PARTNERKOD));
            OnPropertyChanged(nameof(CIMKOZTNEV));
            OnPropertyChanged(nameof(CIMKOZTJELLEG));
            OnPropertyChanged(nameof(CIMKOZTHSZ));
            OnPropertyChanged(nameof(MEGJ));
            OnPropertyChanged(nameof(KEZBESITOHELY));
            OnPropertyChanged(nameof(MERETX));
            OnPropertyChanged(nameof(MERETY));
            OnPropertyChanged(nameof(MERETZ));
            OnPropertyChanged(nameof(MASOLAT));
            OnPropertyChanged(nameof(INVERZ));
            OnPropertyChanged(nameof(FIXNAP));
            OnPropertyChanged(nameof(IsRendben));

        }


        /// <summary>
        /// True while no field name is listed in colRendben. RendbenCanExecute returns this value,
        /// so the command stays unavailable while any duplicate remains.
        /// </summary>
        public bool IsRendben
        {
            get
            {
                return (colRendben.Count == 0);
            }
            // The assigned value is ignored. Assigning either true or false only raises
            // notification so that bindings re-read the getter.
            set
            {
                OnPropertyChanged(nameof(IsRendben));
            }
        }



        /// <summary>
        /// Records one field in colret for pass iFutas. Pass 0 handles every field except sElso,
        /// and pass 1 handles only sElso. Because the two conditions exclude each other, each name
        /// reaches colret.Add exactly once per OszlopEllenorzes call, so Dictionary.Add never sees
        /// a repeated key.
        /// </summary>
        void AddRet(Dictionary<string, bool> colret, string Nev, string propErtek, string sElso, int iFutas)
        {
            bool bOszlopErtek;
            // In the first pass the edited field is skipped, so that every other field can claim
            // its value before it.
            if (iFutas == 0)
            {
                if (Nev != sElso)
                {
                    bOszlopErtek = OszlopErtekHozzaadasa(propErtek);
                    colret.Add(Nev, bOszlopErtek);

                }
            }
            else
            {
                // In the second pass only the edited field is checked, against everything claimed
                // in the first pass.
                if (Nev == sElso)
                {
                    bOszlopErtek = OszlopErtekHozzaadasa(propErtek);
                    colret.Add(Nev, bOszlopErtek);
                }
            }
        }

        /// <summary>
        /// Builds a new ImpSzerkezet of type Kuldemeny from the column list. OszlopListaFeltolt
        /// must run first so that mOszlopLista is not null when it is passed in.
        /// </summary>
        public ucKuldemenyImpSzerkezet() : base(false)
        {
            OszlopListaFeltolt();
            oUL = new ImpSzerkezet(ImpSzerkezet.ImportTipus.Kuldemeny, mOszlopLista, false);
            KuldemenyImpSzerkezetInitialize();
        }

        /// <summary>
        /// Works on an ImpSzerkezet supplied by the caller. The column list is still filled, and
        /// initialization then loads the properties from that object.
        /// </summary>
        public ucKuldemenyImpSzerkezet(ImpSzerkezet kuldimpszerkUL) : base(false)
        {
            OszlopListaFeltolt();
            this.oUL = kuldimpszerkUL;
            KuldemenyImpSzerkezetInitialize();
        }


        /// <summary>
        /// Returns, for each of the 25 fields, whether its identifier is unique. ElsoNev is the
        /// field just edited and is checked after all the others, so when two fields share a value,
        /// the edited one is marked false. Example: NEV holds "A" and the user sets CIM to "a",
        /// which is stored as "A". Pass 0 claims "A" for NEV and returns true, skipping CIM. Pass 1
        /// then finds "A" already taken and marks CIM false.
        /// </summary>
        Dictionary<string, bool> OszlopEllenorzes(string ElsoNev)
        {
            Dictionary<string, bool> colret = new Dictionary<string, bool>();
            // Starts with no claimed identifiers, so only the values present right now take part
            // in the check.
            colOszlopok = new List<string>();


            // Two passes. When i = 0, values are claimed for every field except ElsoNev, in the
            // order listed, so among those fields an earlier one wins over a later one with the
            // same value. When i = 1, ElsoNev alone is checked.
            for (int i = 0; i <= 1; i++)
            {
                // Each key string must equal nameof of its property, because the setters pass
                // nameof(...) as ElsoNev and the rules look up mcolret by the same literals.
                AddRet(colret, "NEV", NEV, ElsoNev, i);
                AddRet(colret, "IRSZAM", IRSZAM, ElsoNev, i);
                AddRet(colret, "TELEPULES", TELEPULES, ElsoNev, i);
                AddRet(colret, "CIM", CIM, ElsoNev, i);
                AddRet(colret, "TOMEG", TOMEG, ElsoNev, i);
                AddRet(colret, "ALAPDIJ", ALAPDIJ, ElsoNev, i);

                AddRet(colret, "ENY", ENY, ElsoNev, i);
                AddRet(colret, "UV", UV, ElsoNev, i);
                AddRet(colret, "KSZOLGOK", KSZOLGOK, ElsoNev, i);
                AddRet(colret, "UGYF1", UGYF1, ElsoNev, i);
                AddRet(colret, "UGYF2", UGYF2, ElsoNev, i);
                AddRet(colret, "EMAIL", EMAIL, ElsoNev, i);
                AddRet(colret, "TELSZAM", TELSZAM, ElsoNev, i);

                AddRet(colret, "PARTNERKOD", PARTNERKOD, ElsoNev, i);
                AddRet(colret, "CIMKOZTNEV", CIMKOZTNEV, ElsoNev, i);
                AddRet(colret, "CIMKOZTJELLEG", CIMKOZTJELLEG, ElsoNev, i);
                AddRet(colret, "CIMKOZTHSZ", CIMKOZTHSZ, ElsoNev, i);
                AddRet(colret, "MEGJ", MEGJ, ElsoNev, i);
                AddRet(colret, "KEZBESITOHELY", KEZBESITOHELY, ElsoNev, i);
                AddRet(colret, "MERETX", MERETX, ElsoNev, i);
                AddRet(colret, "MERETY", MERETY, ElsoNev, i);
                AddRet(colret, "MERETZ", MERETZ, ElsoNev, i);
                AddRet(colret, "MASOLAT", MASOLAT, ElsoNev, i);
                AddRet(colret, "INVERZ", INVERZ, ElsoNev, i);
                AddRet(colret, "FIXNAP", FIXNAP, ElsoNev, i);
            }
            return colret;
        }

        /// <summary>
        /// Loads the properties from oUL and then registers one uniqueness rule per field. Each
        /// loading assignment runs OszlopEllenorzes, so mcolret is already filled before the rules
        /// that read it are registered.
        /// </summary>
        private void KuldemenyImpSzerkezetInitialize()
        {
            // This only raises change notification, because the IsRendben setter does not store
            // the value.
            IsRendben = false;
            // Each assignment made here passes through a setter, so the loaded values are
            // upper-cased and checked just as if the user had typed them.
            VMFeltolt();

            #region Values


            // Each rule first removes its field from colRendben. Only for a non-empty value does
            // it then assert the uniqueness flag computed in mcolret, with the localized
            // VALIDEUNIQ message on failure. An empty field is therefore always valid and is left
            // out of colRendben.
            Validator.AddRule(() => NEV, () => {
                RuleResult errors = new RuleResult();
                // Removing first keeps colRendben free of stale entries when a field has been
                // cleared or its conflict has been resolved.
                colRendben.Remove("NEV");
                if (!string.IsNullOrEmpty(NEV))
                {
                    // mcolret must contain the key NEV at this point. OszlopEllenorzes adds all 25
                    // keys, and the setter rebuilds mcolret before calling ValidateAll.
                    errors = RuleResult.Assert(mcolret["NEV"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("NEV");
                }
                return errors;
            });

            // Same pattern as the NEV rule, keyed by IRSZAM; the key literal must match both the
            // mcolret entry and the colRendben entry.
            Validator.AddRule(() => IRSZAM, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("IRSZAM");
                if (!string.IsNullOrEmpty(IRSZAM))
                {
                    errors = RuleResult.Assert(mcolret["IRSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("IRSZAM");
                }
                return errors;
            });


            Validator.AddRule(() => TELEPULES, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("TELEPULES");
                if (!string.IsNullOrEmpty(TELEPULES))
                {
                    errors = RuleResult.Assert(mcolret["TELEPULES"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("TELEPULES");
                }
                return errors;
            });


            Validator.AddRule(() => CIM, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("CIM");
                if (!string.IsNullOrEmpty(CIM))
                {
                    errors = RuleResult.Assert(mcolret["CIM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("CIM");
                }
                return errors;
            });


            Validator.AddRule(() => TOMEG, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("TOMEG");
                if (!string.IsNullOrEmpty(TOMEG))
                {
                    errors = RuleResult.Assert(mcolret["TOMEG"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("TOMEG");
                }
                return errors;
            });


            Validator.AddRule(() => ALAPDIJ, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("ALAPDIJ");
                if (!string.IsNullOrEmpty(ALAPDIJ))
                {
                    errors = RuleResult.Assert(mcolret["ALAPDIJ"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("ALAPDIJ");
                }
                return errors;
            });


            Validator.AddRule(() => ENY, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("ENY");
                if (!string.IsNullOrEmpty(ENY))
                {
                    errors = RuleResult.Assert(mcolret["ENY"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("ENY");
                }
                return errors;
            });


            Validator.AddRule(() => UV, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("UV");
                if (!string.IsNullOrEmpty(UV))
                {
                    errors = RuleResult.Assert(mcolret["UV"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("UV");
                }
                return errors;
            });


            Validator.AddRule(() => KSZOLGOK, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("KSZOLGOK");
                if (!string.IsNullOrEmpty(KSZOLGOK))
                {
                    errors = RuleResult.Assert(mcolret["KSZOLGOK"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("KSZOLGOK");
                }
                return errors;
            });


            Validator.AddRule(() => UGYF1, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("UGYF1");
                if (!string.IsNullOrEmpty(UGYF1))
                {
                    errors = RuleResult.Assert(mcolret["UGYF1"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("UGYF1");
                }
                return errors;
            });


            Validator.AddRule(() => UGYF2, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("UGYF2");
                if (!string.IsNullOrEmpty(UGYF2))
                {
                    errors = RuleResult.Assert(mcolret["UGYF2"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("UGYF2");
                }
                return errors;
            });


            // MEGJ is registered before EMAIL here, although OszlopEllenorzes checks it later in
            // its list. The rule order does not matter, because each rule touches only its own
            // entries.
            Validator.AddRule(() => MEGJ, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("MEGJ");
                if (!string.IsNullOrEmpty(MEGJ))
                {
                    errors = RuleResult.Assert(mcolret["MEGJ"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("MEGJ");
                }
                return errors;
            });


            Validator.AddRule(() => EMAIL, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("EMAIL");
                if (!string.IsNullOrEmpty(EMAIL))
                {
                    errors = RuleResult.Assert(mcolret["EMAIL"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("EMAIL");
                }
                return errors;
            });


            Validator.AddRule(() => TELSZAM, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("TELSZAM");
                if (!string.IsNullOrEmpty(TELSZAM))
                {
                    errors = RuleResult.Assert(mcolret["TELSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("TELSZAM");
                }
                return errors;
            });


            Validator.AddRule(() => PARTNERKOD, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("PARTNERKOD");
                if (!string.IsNullOrEmpty(PARTNERKOD))
                {
                    errors = RuleResult.Assert(mcolret["PARTNERKOD"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("PARTNERKOD");
                }
                return errors;
            });


            Validator.AddRule(() => CIMKOZTNEV, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("CIMKOZTNEV");
                if (!string.IsNullOrEmpty(CIMKOZTNEV))
                {
                    errors = RuleResult.Assert(mcolret["CIMKOZTNEV"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("CIMKOZTNEV");
                }
                return errors;
            });


            Validator.AddRule(() => CIMKOZTJELLEG, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("CIMKOZTJELLEG");
                if (!string.IsNullOrEmpty(CIMKOZTJELLEG))
                {
                    errors = RuleResult.Assert(mcolret["CIMKOZTJELLEG"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("CIMKOZTJELLEG");
                }
                return errors;
            });


            Validator.AddRule(() => CIMKOZTHSZ, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("CIMKOZTHSZ");
                if (!string.IsNullOrEmpty(CIMKOZTHSZ))
                {
                    errors = RuleResult.Assert(mcolret["CIMKOZTHSZ"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("CIMKOZTHSZ");
                }
                return errors;
            });


            Validator.AddRule(() => MERETX, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("MERETX");
                if (!string.IsNullOrEmpty(MERETX))
                {
                    errors = RuleResult.Assert(mcolret["MERETX"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("MERETX");
                }
                return errors;
            });


            Validator.AddRule(() => MERETY, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("MERETY");
                if (!string.IsNullOrEmpty(MERETY))
                {
                    errors = RuleResult.Assert(mcolret["MERETY"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("MERETY");
                }
                return errors;
            });


            Validator.AddRule(() => MERETZ, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("MERETZ");
                if (!string.IsNullOrEmpty(MERETZ))
                {
                    errors = RuleResult.Assert(mcolret["MERETZ"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("MERETZ");
                }
                return errors;
            });

            // KEZBESITOHELY is registered after the MERET rules, although it comes before them
            // elsewhere. Each rule reads and writes only its own entry, so the registration order
            // does not change the result.
            Validator.AddRule(() => KEZBESITOHELY, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("KEZBESITOHELY");
                if (!string.IsNullOrEmpty(KEZBESITOHELY))
                {
                    errors = RuleResult.Assert(mcolret["KEZBESITOHELY"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("KEZBESITOHELY");
                }
                return errors;
            });


            Validator.AddRule(() => MASOLAT, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("MASOLAT");
                if (!string.IsNullOrEmpty(MASOLAT))
                {
                    errors = RuleResult.Assert(mcolret["MASOLAT"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("MASOLAT");
                }
                return errors;
            });


            Validator.AddRule(() => INVERZ, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("INVERZ");
                if (!string.IsNullOrEmpty(INVERZ))
                {
                    errors = RuleResult.Assert(mcolret["INVERZ"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("INVERZ");
                }
                return errors;
            });


            // This is the last of the 25 rules; together they cover every key that
            // OszlopEllenorzes produces.
            Validator.AddRule(() => FIXNAP, () => {
                RuleResult errors = new RuleResult();
                colRendben.Remove("FIXNAP");
                if (!string.IsNullOrEmpty(FIXNAP))
                {
                    errors = RuleResult.Assert(mcolret["FIXNAP"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                    if (!errors.IsValid) colRendben.Add("FIXNAP");
                }
                return errors;
            });

            #endregion //Values
        }

        /// <summary>
        /// Writes every property into oUL under its structure key. The key for each property must
        /// match the one VMFeltolt reads, for example erteknyilvanitas for ENY and arufizetes for
        /// UV; otherwise saved values would be loaded back into different fields.
        /// </summary>
        void ULFeltolt()
        {
            oUL.SetOszlopAzonosito("nev",NEV);
            oUL.SetOszlopAzonosito("iranyitoszam", IRSZAM);
            oUL.SetOszlopAzonosito("telepules", TELEPULES);
            oUL.SetOszlopAzonosito("cim", CIM);
            oUL.SetOszlopAzonosito("tomeg", TOMEG);
            oUL.SetOszlopAzonosito("alapdij", ALAPDIJ);
            oUL.SetOszlopAzonosito("erteknyilvanitas", ENY);
            oUL.SetOszlopAzonosito("arufizetes", UV);
            oUL.SetOszlopAzonosito("szolgaltatasok", KSZOLGOK);
            oUL.SetOszlopAzonosito("ugyfeladat1", UGYF1);
            oUL.SetOszlopAzonosito("ugyfeladat2", UGYF2);
            oUL.SetOszlopAzonosito("megjegyzes", MEGJ);
            oUL.SetOszlopAzonosito("email", EMAIL);
            oUL.SetOszlopAzonosito("telefon", TELSZAM);
            oUL.SetOszlopAzonosito("partnerkod", PARTNERKOD);
            oUL.SetOszlopAzonosito("cimzett_kozterulet_nev", CIMKOZTNEV);
            oUL.SetOszlopAzonosito("cimzett_kozterulet_jelleg", CIMKOZTJELLEG);
            oUL.SetOszlopAzonosito("cimzett_kozterulet_hsz", CIMKOZTHSZ);
            oUL.SetOszlopAzonosito("kezbesito_hely", KEZBESITOHELY);
            oUL.SetOszlopAzonosito("meretX", MERETX);
            oUL.SetOszlopAzonosito("meretY", MERETY);
            oUL.SetOszlopAzonosito("meretZ", MERETZ);
            oUL.SetOszlopAzonosito("masolatok_szama", MASOLAT);
            oUL.SetOszlopAzonosito("inverz_masolat", INVERZ);
            oUL.SetOszlopAzonosito("fix_kezbesitesi_nap", FIXNAP);


        }
        /// <summary>
        /// Reads every property from oUL under the same keys that ULFeltolt writes. Because each
        /// assignment goes through a setter, the uniqueness check, ValidateAll and the full
        /// notification run once per field while loading, which is 25 times.
        /// </summary>
        void VMFeltolt()
        {
            NEV= oUL.GetOszlopAzonosito("nev");
            IRSZAM= oUL.GetOszlopAzonosito("iranyitoszam");
            TELEPULES= oUL.GetOszlopAzonosito("telepules");
            CIM= oUL.GetOszlopAzonosito("cim");
            TOMEG= oUL.GetOszlopAzonosito("tomeg");
            ALAPDIJ= oUL.GetOszlopAzonosito("alapdij");
            ENY= oUL.GetOszlopAzonosito("erteknyilvanitas");
            UV= oUL.GetOszlopAzonosito("arufizetes");
            KSZOLGOK= oUL.GetOszlopAzonosito("szolgaltatasok");
            UGYF1= oUL.GetOszlopAzonosito("ugyfeladat1");
            UGYF2= oUL.GetOszlopAzonosito("ugyfeladat2");
            MEGJ= oUL.GetOszlopAzonosito("megjegyzes");
            EMAIL= oUL.GetOszlopAzonosito("email");
            TELSZAM= oUL.GetOszlopAzonosito("telefon");
            PARTNERKOD= oUL.GetOszlopAzonosito("partnerkod");
            CIMKOZTNEV= oUL.GetOszlopAzonosito("cimzett_kozterulet_nev");
            CIMKOZTJELLEG= oUL.GetOszlopAzonosito("cimzett_kozterulet_jelleg");
            CIMKOZTHSZ= oUL.GetOszlopAzonosito("cimzett_kozterulet_hsz");
            KEZBESITOHELY= oUL.GetOszlopAzonosito("kezbesito_hely");
            MERETX= oUL.GetOszlopAzonosito("meretX");
            MERETY= oUL.GetOszlopAzonosito("meretY");
            MERETZ= oUL.GetOszlopAzonosito("meretZ");
            MASOLAT= oUL.GetOszlopAzonosito("masolatok_szama");
            INVERZ= oUL.GetOszlopAzonosito("inverz_masolat");
            FIXNAP= oUL.GetOszlopAzonosito("fix_kezbesitesi_nap");

        }

        /// <summary>
        /// Copies the current property values into oUL before calling its Mentes, so the save works
        /// on the latest edits.
        /// </summary>
        void Mentes()
        {
            ULFeltolt();
            oUL.Mentes();
        }

        /// <summary>
        /// Creates a new collection and adds each column returned by
        /// GlobalStatic.GetKuldemenyOszlopokSzerkezet to it, in the order returned.
        /// </summary>
        void OszlopListaFeltolt()
        {
            mOszlopLista = new ObservableCollection<OszlopHelper>();
            foreach (var item in GlobalStatic.GetKuldemenyOszlopokSzerkezet())
            {
                mOszlopLista.Add(item);
            }
        }




        /// <summary>
        /// Identifier for the NEV field, stored under the nev key. The setter stores an empty
        /// string for null or empty input and the upper-cased value otherwise. It then raises its
        /// own notification, rebuilds mcolret with NEV checked last, reruns all rules and finally
        /// notifies every field. The other identifier properties below follow the same steps under
        /// their own names.
        /// </summary>
        public string NEV
        {
            get { return mNEV; }
            set
            {
                // The stored value is reset first, so null input ends up as an empty string rather
                // than null.
                mNEV = "";
                if (!string.IsNullOrEmpty(value))
                {
                    // ToUpper follows the current culture, and the uniqueness comparison works on
                    // this stored upper-case form.
                    mNEV = value.ToUpper();
                }

                OnPropertyChanged(nameof(NEV));
                // This must run before ValidateAll, because every rule reads mcolret. Running the
                // rules first would judge the fields by the previous edit's map.
                mcolret = OszlopEllenorzes(nameof(NEV));
                Validator.ValidateAll();
                // This runs after ValidateAll, so bindings read the updated error state of every
                // field and the new IsRendben.
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Stored under the iranyitoszam key, and set with the same steps as NEV.
        /// </summary>
        public string IRSZAM
        {
            get { return mIRSZAM; }
            set
            {
                mIRSZAM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mIRSZAM = value.ToUpper();
                }

                OnPropertyChanged(nameof(IRSZAM));
                mcolret = OszlopEllenorzes(nameof(IRSZAM));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Stored under the telepules key.
        /// </summary>
        public string TELEPULES
        {
            get { return mTELEPULES; }
            set
            {
                mTELEPULES = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mTELEPULES = value.ToUpper();
                }

                OnPropertyChanged(nameof(TELEPULES));
                mcolret = OszlopEllenorzes(nameof(TELEPULES));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        public string CIM
        {
            get { return mCIM; }
            set
            {
                mCIM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mCIM = value.ToUpper();
                }

                OnPropertyChanged(nameof(CIM));
                mcolret = OszlopEllenorzes(nameof(CIM));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Stored under the tomeg key.
        /// </summary>
        public string TOMEG
        {
            get { return mTOMEG; }
            set
            {
                mTOMEG = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mTOMEG = value.ToUpper();
                }

                OnPropertyChanged(nameof(TOMEG));
                mcolret = OszlopEllenorzes(nameof(TOMEG));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        public string ALAPDIJ
        {
            get { return mALAPDIJ; }
            set
            {
                mALAPDIJ = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mALAPDIJ = value.ToUpper();
                }

                OnPropertyChanged(nameof(ALAPDIJ));
                mcolret = OszlopEllenorzes(nameof(ALAPDIJ));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Stored under the erteknyilvanitas key by ULFeltolt and VMFeltolt.
        /// </summary>
        public string ENY
        {
            get { return mENY; }
            set
            {
                mENY = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mENY = value.ToUpper();
                }

                OnPropertyChanged(nameof(ENY));
                mcolret = OszlopEllenorzes(nameof(ENY));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Stored under the arufizetes key.
        /// </summary>
        public string UV
        {
            get { return mUV; }
            set
            {
                mUV = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mUV = value.ToUpper();
                }

                OnPropertyChanged(nameof(UV));
                mcolret = OszlopEllenorzes(nameof(UV));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Stored under the szolgaltatasok key.
        /// </summary>
        public string KSZOLGOK
        {
            get { return mKSZOLGOK; }
            set
            {
                mKSZOLGOK = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mKSZOLGOK = value.ToUpper();
                }

                OnPropertyChanged(nameof(KSZOLGOK));
                mcolret = OszlopEllenorzes(nameof(KSZOLGOK));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        public string UGYF1
        {
            get { return mUGYF1; }
            set
            {
                mUGYF1 = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mUGYF1 = value.ToUpper();
                }

                OnPropertyChanged(nameof(UGYF1));
                mcolret = OszlopEllenorzes(nameof(UGYF1));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        public string UGYF2
        {
            get { return mUGYF2; }
            set
            {
                mUGYF2 = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mUGYF2 = value.ToUpper();
                }

                OnPropertyChanged(nameof(UGYF2));
                mcolret = OszlopEllenorzes(nameof(UGYF2));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Stored under the megjegyzes key.
        /// </summary>
        public string MEGJ
        {
            get { return mMEGJ; }
            set
            {
                mMEGJ = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mMEGJ = value.ToUpper();
                }

                OnPropertyChanged(nameof(MEGJ));
                mcolret = OszlopEllenorzes(nameof(MEGJ));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        public string EMAIL
        {
            get { return mEMAIL; }
            set
            {
                mEMAIL = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mEMAIL = value.ToUpper();
                }

                OnPropertyChanged(nameof(EMAIL));
                mcolret = OszlopEllenorzes(nameof(EMAIL));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Stored under the telefon key.
        /// </summary>
        public string TELSZAM
        {
            get { return mTELSZAM; }
            set
            {
                mTELSZAM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mTELSZAM = value.ToUpper();
                }

                OnPropertyChanged(nameof(TELSZAM));
                mcolret = OszlopEllenorzes(nameof(TELSZAM));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        public string PARTNERKOD
        {
            get { return mPARTNERKOD; }
            set
            {
                mPARTNERKOD = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mPARTNERKOD = value.ToUpper();
                }

                OnPropertyChanged(nameof(PARTNERKOD));
                mcolret = OszlopEllenorzes(nameof(PARTNERKOD));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// CIMKOZTNEV, CIMKOZTJELLEG and CIMKOZTHSZ map to the cimzett_kozterulet_nev,
        /// cimzett_kozterulet_jelleg and cimzett_kozterulet_hsz keys.
        /// </summary>
        public string CIMKOZTNEV
        {
            get { return mCIMKOZTNEV; }
            set
            {
                mCIMKOZTNEV = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mCIMKOZTNEV = value.ToUpper();
                }

                OnPropertyChanged(nameof(CIMKOZTNEV));
                mcolret = OszlopEllenorzes(nameof(CIMKOZTNEV));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        public string CIMKOZTJELLEG
        {
            get { return mCIMKOZTJELLEG; }
            set
            {
                mCIMKOZTJELLEG = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mCIMKOZTJELLEG = value.ToUpper();
                }

                OnPropertyChanged(nameof(CIMKOZTJELLEG));
                mcolret = OszlopEllenorzes(nameof(CIMKOZTJELLEG));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        public string CIMKOZTHSZ
        {
            get { return mCIMKOZTHSZ; }
            set
            {
                mCIMKOZTHSZ = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mCIMKOZTHSZ = value.ToUpper();
                }

                OnPropertyChanged(nameof(CIMKOZTHSZ));
                mcolret = OszlopEllenorzes(nameof(CIMKOZTHSZ));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Stored under the kezbesito_hely key.
        /// </summary>
        public string KEZBESITOHELY
        {
            get { return mKEZBESITOHELY; }
            set
            {
                mKEZBESITOHELY = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mKEZBESITOHELY = value.ToUpper();
                }

                OnPropertyChanged(nameof(KEZBESITOHELY));
                mcolret = OszlopEllenorzes(nameof(KEZBESITOHELY));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// MERETX, MERETY and MERETZ map to the meretX, meretY and meretZ keys, which keep their
        /// mixed case.
        /// </summary>
        public string MERETX
        {
            get { return mMERETX; }
            set
            {
                mMERETX = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mMERETX = value.ToUpper();
                }

                OnPropertyChanged(nameof(MERETX));
                mcolret = OszlopEllenorzes(nameof(MERETX));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        public string MERETY
        {
            get { return mMERETY; }
            set
            {
                mMERETY = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mMERETY = value.ToUpper();
                }

                OnPropertyChanged(nameof(MERETY));
                mcolret = OszlopEllenorzes(nameof(MERETY));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        public string MERETZ
        {
            get { return mMERETZ; }
            set
            {
                mMERETZ = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mMERETZ = value.ToUpper();
                }

                OnPropertyChanged(nameof(MERETZ));
                mcolret = OszlopEllenorzes(nameof(MERETZ));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Backed by mMasolat and stored under the masolatok_szama key. The nameof value MASOLAT
        /// still matches the literal used in OszlopEllenorzes and in the rule.
        /// </summary>
        public string MASOLAT
        {
            get { return mMasolat; }
            set
            {
                mMasolat = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mMasolat = value.ToUpper();
                }

                OnPropertyChanged(nameof(MASOLAT));
                mcolret = OszlopEllenorzes(nameof(MASOLAT));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Backed by mInverz and stored under the inverz_masolat key.
        /// </summary>
        public string INVERZ
        {
            get { return mInverz; }
            set
            {
                mInverz = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mInverz = value.ToUpper();
                }

                OnPropertyChanged(nameof(INVERZ));
                mcolret = OszlopEllenorzes(nameof(INVERZ));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }

        /// <summary>
        /// Backed by mFixnap and stored under the fix_kezbesitesi_nap key.
        /// </summary>
        public string FIXNAP
        {
            get { return mFixnap; }
            set
            {
                mFixnap = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mFixnap = value.ToUpper();
                }

                OnPropertyChanged(nameof(FIXNAP));
                mcolret = OszlopEllenorzes(nameof(FIXNAP));
                Validator.ValidateAll();
                OnPropertyChangedAll();
            }
        }




        /// <summary>
        /// The latest uniqueness map from OszlopEllenorzes, keyed by property name. It is replaced
        /// on every property assignment and read by every validation rule.
        /// </summary>
        Dictionary<string, bool> mcolret;



        #region Commands

        RelayCommand rendbenCommand;
        /// <summary>
        /// Created on first access and reused after that. Its availability follows IsRendben
        /// through RendbenCanExecute.
        /// </summary>
        public RelayCommand RendbenCommand
        {
            get
            {
                if (rendbenCommand == null) rendbenCommand = new RelayCommand(RendbenExecute, RendbenCanExecute);
                return rendbenCommand;
            }
        }



        /// <summary>
        /// Saves before raising Rendben, so event handlers run only after ULFeltolt and oUL.Mentes
        /// have returned.
        /// </summary>
        void RendbenExecute()
        {
            Mentes();
           
            OnRendben();
        }


        /// <summary>
        /// Returns false while any field name is in colRendben.
        /// </summary>
        bool RendbenCanExecute()
        {
            return this.IsRendben;
        }

        #endregion Commands

        #region OpenWin

        /// <summary>
        /// Raised by RendbenExecute once Mentes has returned.
        /// </summary>
        public event EventHandler Rendben;
        protected void OnRendben()
        {
            // Does nothing when no handler is attached.
            if (Rendben != null)
            {
                Rendben(this, EventArgs.Empty);
            }
        }

        #endregion // OpenWin

    }
}
