/*
 * Wraps the entity of one international shipment. Most properties pass straight through to it, the
 * display properties swap sender and recipient for inverse shipments, and the amount setters keep
 * the services set and the services string in step. Two observable lists mirror customs-item and
 * document edits into the entity. LoadDijszamitas creates the wizard that Dijszamitas, Megsem and
 * Mentes use, and Mentes then takes over the entity the wizard produced. The row methods write to
 * and read from tables that share column names, and the static checks return messages that their
 * import overloads append to ImportHibauzenet.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.ServiceModel;
using System.Text;
using System.Text.RegularExpressions;
using ClsStr1;
using ClsStr1.POB;
using ZallaZa.DralaTo;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Cimiratkitolto.Logic.Nemzetkozi;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Logic
{

    /// <summary>
    /// Only four property names ever raise PropertyChanged here: TertivevenyStatusz,
    /// CimiratStatusz, ImportStatusz and ImportHibauzenet. Every other property reads through to
    /// the entity without notifying, so a view bound to them shows new values only when it reads
    /// them again.
    /// </summary>
    public class NemzetkoziKuldemeny : INotifyPropertyChanged
    {
        /// <summary>
        /// The CollectionChanged handler is attached in the constructor to the collection created
        /// there. Because the setter is public, a collection assigned later has no handler, and its
        /// edits no longer reach the entity's Vamadatok list. The same holds for
        /// NemzetkoziKuldemenyDokumentumok below.
        /// </summary>
        public ObservableCollection<NemzetkoziKuldemenyVamadat> NemzetkoziKuldemenyVamadatok { get; set; }
        public ObservableCollection<NemzetkoziKuldemenyDokumentum> NemzetkoziKuldemenyDokumentumok { get; set; }
        /// <summary>
        /// The manifest given at construction or through the Feladojegyzek setter. Its Kuldemenyek
        /// list is searched to pair inverse shipments, and its sender fields fill the swapped
        /// display texts. Its Megallapodas supplies the cash-on-delivery currency, and its
        /// NemzetkoziJegyzek creates the wizard and holds the entity the wizard produced last.
        /// </summary>
        protected NemzetkoziFeladojegyzek _feladojegyzek;
        /// <summary>
        /// Null until LoadDijszamitas assigns it; a later LoadDijszamitas call replaces it with a
        /// new wizard.
        /// </summary>
        protected clsNemzetkoziVarazslo _briteviaVarazslo;
        /// <summary>
        /// Set to true by LoadDijszamitas and never set back to false in this class, so after the
        /// first load the gated methods always call the current wizard.
        /// </summary>
        protected bool _isBriteviaLoaded;
        /// <summary>
        /// Cache for KapcsolodoInverz. The flag below tells a looked-up null apart from a lookup
        /// that has not happened yet. Neither is reset when the entity or the manifest's list
        /// changes.
        /// </summary>
        private NemzetkoziKuldemeny _kapcsolodoInverz;

        private bool _kapcsolodoInverzChecked;
        /// <summary>
        /// The backing entity, which nearly every property reads or writes directly.
        /// SetUjKuldemenyEntitas replaces it, and so does Mentes after a successful close.
        /// Dijszamitas also hands it to the wizard by reference, so a reference taken earlier from
        /// GetEntity may no longer be the held entity after those calls.
        /// </summary>
        protected NemzetkoziKuldemenyEntity _kuldemenyEntity;
        private List<string> _kulonszolgaltatasok;

        /// <summary>
        /// Messages keyed by name, added by the import validators when they overwrite a value
        /// instead of rejecting it: "VamInfoMessage" from VamertekEllenorzes and "TomegInfoMessage"
        /// from TomegEllenorzes. Each key is added only once, and nothing here ever clears the
        /// dictionary.
        /// </summary>
        public Dictionary<string, string> InfoMessages = new Dictionary<string, string>();
        /// <summary>
        /// Collects import error messages separated by "; ". The static import checks and the two
        /// Ellenorzese methods near the end of the class append to it.
        /// </summary>
        private string mImportHibauzenet;

        /// <summary>
        /// Holds "FALSE" once any import check has failed. Only the ImportStatusz setter writes it,
        /// and that setter raises PropertyChanged on every assignment, even when the value is
        /// unchanged.
        /// </summary>
        private string mImportStatusz;

        private static readonly string[] NEMKELLCIMZETTCIM = new string[3] { "PM", "PP", "CS" };



        /// <summary>
        /// Private, so GetUjKuldemeny is the only way in. A null entity starts a blank shipment
        /// with zero amounts and empty strings. A supplied entity is used as it is, including any
        /// customs items and documents it already holds.
        /// </summary>
        private NemzetkoziKuldemeny(NemzetkoziFeladojegyzek pJegyzek, NemzetkoziKuldemenyEntity entity)
        {
            if (entity == null)
            {
                _kuldemenyEntity = new NemzetkoziKuldemenyEntity
                {
                    Suly                           = 0.0m,
                    EnyOsszeg                      = 0.0m,
                    UvOsszeg                       = 0.0m,
                    UtanvetelValutanem             = "",
                    EUtDij                         = 0,
                    EUtDijSzazalek                 = 0,
                    KuldemenyKategoria             = 0,
                    KuldemenyKategoriaMagyarazat   = "",
                    KezbesithetetlensegRendelkezes = 0,
                    KezbesithetetlensegRendelkezesParameter = "",
                    KezbesithetetlensegRendelkezesSzallitasiMod = 0
                };
            }
            else
            {
                _kuldemenyEntity = entity;
            }

            _feladojegyzek        = pJegyzek;
            _kulonszolgaltatasok  = new List<string>();
            NemzetkoziKuldemenyVamadatok = new ObservableCollection<NemzetkoziKuldemenyVamadat>();
            // The customs list is filled before the handler is attached on the next line. If the
            // order were swapped, each wrapper added here would raise Add and push its entity into
            // the entity's Vamadatok list a second time.
            VamadatListaFeltoltese();

            NemzetkoziKuldemenyVamadatok.CollectionChanged += Vamadatok_CollectionChanged;

            NemzetkoziKuldemenyDokumentumok = new ObservableCollection<NemzetkoziKuldemenyDokumentum>();
            // Documents follow the same order: the list is filled first and hooked afterwards, so
            // the loaded documents are not appended to the entity's Dokumentumok list again.
            DokumentumokListaFeltoltese();
            NemzetkoziKuldemenyDokumentumok.CollectionChanged += Dokumentumok_CollectionChanged;
        }



        /// <summary>
        /// Wraps each document entity in a NemzetkoziKuldemenyDokumentum and adds it to the
        /// observable list. A null entity list leaves the observable list empty.
        /// </summary>
        private void DokumentumokListaFeltoltese()
        {
            if (_kuldemenyEntity != null && _kuldemenyEntity.Dokumentumok != null)
            {
                foreach (NemzetkoziKuldemenyDokumentumEntity entity in _kuldemenyEntity.Dokumentumok)
                {
                    NemzetkoziKuldemenyDokumentum newDokumentum = new NemzetkoziKuldemenyDokumentum(entity);
                    NemzetkoziKuldemenyDokumentumok.Add(newDokumentum);
                }
            }
        }

        /// <summary>
        /// Mirrors edits of NemzetkoziKuldemenyDokumentumok into the entity's Dokumentumok list.
        /// Each added wrapper contributes its own Entity object, and objects of any other type in
        /// the event are skipped. The handler writes into whatever entity _kuldemenyEntity holds
        /// when the event fires; after Mentes that is the wizard's entity.
        /// </summary>
        private void Dokumentumok_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (_kuldemenyEntity != null && _kuldemenyEntity.Vamadatok != null)
            {
                // The shown code supports only Add, Remove and Reset; Replace and Move throw, so
                // list editing must not use index assignment or Move. The guard checks Vamadatok,
                // not Dokumentumok.
                switch (e.Action)
                {
                    case NotifyCollectionChangedAction.Add:
                        foreach (object added in e.NewItems)
                        {
                            NemzetkoziKuldemenyDokumentum newDokumentum = added as NemzetkoziKuldemenyDokumentum;
                            if (newDokumentum != null)
                            {
                                _kuldemenyEntity.Dokumentumok.Add(newDokumentum.Entity);
                            }
                        }

                        break;
                    case NotifyCollectionChangedAction.Remove:
                        foreach (object removed in e.OldItems)
                        {
                            NemzetkoziKuldemenyDokumentum removedDokumentum = removed as NemzetkoziKuldemenyDokumentum;
                            if (removedDokumentum != null)
                            {
                                // Works on a snapshot copy; every entity equal to the removed one
                                // triggers a Remove.
                                foreach (NemzetkoziKuldemenyDokumentumEntity entity in _kuldemenyEntity.Dokumentumok.ToList())
                                {
                                    if (entity.Equals(removedDokumentum.Entity))
                                    {
                                        _kuldemenyEntity.Dokumentumok.Remove(removedDokumentum.Entity);
                                    }
                                }
                            }
                        }

                        break;
                    case NotifyCollectionChangedAction.Replace:
                        throw new ActionNotSupportedException();
                    case NotifyCollectionChangedAction.Move:
                        throw new ActionNotSupportedException();
                    case NotifyCollectionChangedAction.Reset:
                        // Clear on the observable list raises Reset, so clearing the document grid
                        // also empties the entity's document list.
                        _kuldemenyEntity.Dokumentumok.Clear();
                        break;
                    default:
                        throw new ArgumentOutOfRangeException();
                }
            }
        }

        /// <summary>
        /// Wraps each customs-item entity in a NemzetkoziKuldemenyVamadat. Nothing is added when
        /// the entity's list is null.
        /// </summary>
        private void VamadatListaFeltoltese()
        {
            if (_kuldemenyEntity != null && _kuldemenyEntity.Vamadatok != null)
            {
                foreach (NemzetkoziKuldemenyVamadatEntity entity in _kuldemenyEntity.Vamadatok)
                {
                    NemzetkoziKuldemenyVamadat newVamadat = new NemzetkoziKuldemenyVamadat(entity);
                    NemzetkoziKuldemenyVamadatok.Add(newVamadat);
                }
            }
        }

        /// <summary>
        /// Mirrors edits of NemzetkoziKuldemenyVamadatok into the entity's Vamadatok list. Add and
        /// Remove carry the wrapper's Entity object, and Reset, raised by Clear, empties the
        /// entity's list. Replace (from index assignment) and Move throw
        /// ActionNotSupportedException, so edit this list only with Add, Remove and Clear.
        /// </summary>
        private void Vamadatok_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (_kuldemenyEntity != null && _kuldemenyEntity.Vamadatok != null)
            {
                switch (e.Action)
                {
                    case NotifyCollectionChangedAction.Add:
                        foreach (object added in e.NewItems)
                        {
                            NemzetkoziKuldemenyVamadat newVamadat = added as NemzetkoziKuldemenyVamadat;
                            if (newVamadat != null)
                            {
                                _kuldemenyEntity.Vamadatok.Add(newVamadat.Entity);
                            }
                        }

                        break;
                    case NotifyCollectionChangedAction.Remove:
                        foreach (object removed in e.OldItems)
                        {
                            NemzetkoziKuldemenyVamadat removedVamadat = removed as NemzetkoziKuldemenyVamadat;
                            if (removedVamadat != null)
                            {
                                // As with documents, the loop walks a copy, so calling Remove
                                // inside it does not break the enumeration. Each entity equal to
                                // the removed one triggers one Remove of the removed item's
                                // entity.
                                foreach (NemzetkoziKuldemenyVamadatEntity entity in _kuldemenyEntity.Vamadatok.ToList())
                                {
                                    if (entity.Equals(removedVamadat.Entity))
                                    {
                                        _kuldemenyEntity.Vamadatok.Remove(removedVamadat.Entity);
                                    }
                                }
                            }
                        }

                        break;
                    case NotifyCollectionChangedAction.Replace:
                        throw new ActionNotSupportedException();
                    case NotifyCollectionChangedAction.Move:
                        throw new ActionNotSupportedException();
                    case NotifyCollectionChangedAction.Reset:
                        _kuldemenyEntity.Vamadatok.Clear();
                        break;
                    default:
                        throw new ArgumentOutOfRangeException();
                }
            }
        }

        /// <summary>
        /// Tests the entity's comma-separated Szolgaltatasok string, not the Kulonszolgaltatasok
        /// set. It therefore reflects the services as last written to the string, and changes made
        /// only to the set appear here once the string is rebuilt, as in Mentes.
        /// </summary>
        public bool IsCimzettFizet
        {
            get { return _kuldemenyEntity.Szolgaltatasok.Contains("K_BER"); }
        }

        public bool IsExtra
        {
            get { return _kuldemenyEntity.IsExtra; }
        }

        public NemzetkoziFeladojegyzek Feladojegyzek
        {
            get { return _feladojegyzek; }
            set { _feladojegyzek = value; }
        }

        /// <summary>
        /// Returns an empty string instead of null, so callers can use the result without a null
        /// check.
        /// </summary>
        public string Szolgaltatasok
        {
            get
            {
                string szolg = "";
                if (!string.IsNullOrEmpty(_kuldemenyEntity.Szolgaltatasok))
                {
                    szolg = _kuldemenyEntity.Szolgaltatasok;
                }

                return szolg;
            }
        }

        /// <summary>
        /// SzolgaltatasokText, TobbletSzolgaltatasok and Kulonszolgstring all return the same
        /// display text from GetSzolgaltatasokDisplayStr, for example "TEV, UVT".
        /// </summary>
        public string SzolgaltatasokText
        {
            get { return GetSzolgaltatasokDisplayStr(); }
        }

        /// <summary>
        /// The live set of the entity. The Utanvetel, Ertek and IsInverz setters and
        /// KulonszolgTorles change it in place. GetKulonszolgString and Mentes flatten it back into
        /// the comma-separated string.
        /// </summary>
        public HashSet<string> Kulonszolgaltatasok
        {
            get { return _kuldemenyEntity.Kulonszolgaltatasok; }
            set { _kuldemenyEntity.Kulonszolgaltatasok = value; }
        }

        public string TobbletSzolgaltatasok
        {
            get { return GetSzolgaltatasokDisplayStr(); }
        }

        /// <summary>
        /// A null identifier comes back as an empty string. RagszamRovid and the export ragszam
        /// column read it through this getter.
        /// </summary>
        public string Azonosito
        {
            get
            {
                if (string.IsNullOrEmpty(_kuldemenyEntity.Azonosito))
                {
                    return string.Empty;
                }

                return _kuldemenyEntity.Azonosito;
            }
            set { _kuldemenyEntity.Azonosito = value; }
        }

        public virtual long Id
        {
            get { return _kuldemenyEntity.Id; }
        }

        public virtual string Tipus
        {
            get { return _kuldemenyEntity.Tipus; }
            set { _kuldemenyEntity.Tipus = value; }
        }

        public virtual bool IsInverz
        {
            get { return _kuldemenyEntity.IsInverz; }
            // Switching to inverse wipes all extra services except K_INV and zeroes cash on
            // delivery, declared value and weight. The Utanvetel and Ertek setters also strip
            // K_UVT and K_ENY from the services string.
            set
            {
                _kuldemenyEntity.IsInverz = value;
                if (value)
                {
                    // After these two lines the set holds exactly K_INV. The Utanvetel and Ertek
                    // assignments below then only strip K_UVT and K_ENY from the services string,
                    // because the set no longer contains them. Any other codes stay in the string
                    // until it is rebuilt from the set.
                    Kulonszolgaltatasok.Clear();
                    Kulonszolgaltatasok.Add("K_INV");

                    Utanvetel = 0;
                    Ertek     = 0;
                    Tomeg     = 0;
                }
                else
                {
                    // K_INV is removed from the entity set and then through the property; both
                    // read the same entity set, so the second call does nothing.
                    _kuldemenyEntity.Kulonszolgaltatasok.Remove("K_INV");
                    Kulonszolgaltatasok.Remove("K_INV");
                }
            }
        }

        /// <summary>
        /// The tests run in a fixed order. An inverse shipment is always Inverz, even on a manifest
        /// with IsLehivasos. A normal shipment on such a manifest is Lehivasos without any inverse
        /// lookup. Only otherwise does HasInverz, through the cached KapcsolodoInverz, choose
        /// between the two normal kinds.
        /// </summary>
        public KuldemenyIrany Irany
        {
            get
            {
                if (IsInverz)
                {
                    return KuldemenyIrany.Inverz;
                }
                if (Feladojegyzek.IsLehivasos)
                {
                    return KuldemenyIrany.Lehivasos;
                }
                return HasInverz ? KuldemenyIrany.NormalInverzzel : KuldemenyIrany.NormalInverzNelkul;
            }
        }

        /// <summary>
        /// Only the length is checked. Null or empty passes, ten characters pass, and an
        /// eleven-character value such as "12345678901" returns the length message.
        /// </summary>
        public static string ExportEngedelySzamEllenorzes(string exportEngedelyszam)
        {
            if (string.IsNullOrEmpty(exportEngedelyszam))
            {
                return "";
            }

            if (exportEngedelyszam.Length > 10)
            {
                return ErrorMessageProvider.GetErrorMessages().ExportEngedelySzamaMaximum10KarakterLehet;
            }

            return "";
        }

        /// <summary>
        /// Recipient partner code. FillEntityfromImportDataRow_WCIK always sets it to an empty
        /// string.
        /// </summary>
        public string Partnerkod
        {
            get { return _kuldemenyEntity.CimzettPartnerKod; }
            set { _kuldemenyEntity.CimzettPartnerKod = value; }
        }

        /// <summary>
        /// The recipient address and contact properties from here down are read-only. SetCimadat
        /// and the import methods write the underlying entity fields.
        /// </summary>
        public string CimzettTelepules
        {
            get { return _kuldemenyEntity.CimzettTelepules; }
        }

        public string CimzettCim
        {
            get { return _kuldemenyEntity.CimzettCim; }
        }

        public string CimzettIranyitoszam
        {
            get { return _kuldemenyEntity.CimzettIrsz; }
        }

        /// <summary>
        /// Reads the same entity field as Megjegyzes. SetCimadat fills it from the chosen address's
        /// Megjegyzes.
        /// </summary>
        public string CimzettCimadatMegjegyzes
        {
            get { return _kuldemenyEntity.Megjegyzes; }
        }

        public string CimzettEmail
        {
            get { return _kuldemenyEntity.CimzettEmail; }
        }

        public string CimzettTelefon
        {
            get { return _kuldemenyEntity.CimzettTelefon; }
        }

        /// <summary>
        /// The entity stores the status as an int, and the property casts it both ways.
        /// PropertyChanged fires only when the stored number actually changes.
        /// </summary>
        public TertivevenyNyomtatasiStatus TertivevenyStatusz
        {
            get { return (TertivevenyNyomtatasiStatus)_kuldemenyEntity.TertivevenyStatusz; }
            set
            {
                if (_kuldemenyEntity.TertivevenyStatusz != (int)value)
                {
                    _kuldemenyEntity.TertivevenyStatusz = (int)value;
                    OnPropertyChanged("TertivevenyStatusz");
                }
            }
        }

        /// <summary>
        /// Same value as CimzettTelefon. ToString and the export telefon column read it under this
        /// name.
        /// </summary>
        public string Telefonszam
        {
            get { return _kuldemenyEntity.CimzettTelefon; }
        }

        public string DijTipus
        {
            get { return _kuldemenyEntity.DijTipus; }
            set { _kuldemenyEntity.DijTipus = value; }
        }

        /// <summary>
        /// Same pattern as TertivevenyStatusz: the value is cast to and from the stored int, and a
        /// notification is raised only on a real change.
        /// </summary>
        public CimiratNyomtatasiStatus CimiratStatusz
        {
            get { return (CimiratNyomtatasiStatus)_kuldemenyEntity.CimiratNyomtatasiStatusz; }
            set
            {
                if (_kuldemenyEntity.CimiratNyomtatasiStatusz != (int)value)
                {
                    _kuldemenyEntity.CimiratNyomtatasiStatusz = (int)value;
                    OnPropertyChanged("CimiratStatusz");
                }
            }
        }

        public CimiratEmailStatus EmailStatusz
        {
            get { return (CimiratEmailStatus)_kuldemenyEntity.CimiratEmailStatusz; }
            set
            {
                if (_kuldemenyEntity.CimiratEmailStatusz != (int)value)
                {
                    _kuldemenyEntity.CimiratEmailStatusz = (int)value;
                    // The e-mail status raises the change for CimiratStatusz, so a binding to
                    // EmailStatusz does not refresh.
                    OnPropertyChanged("CimiratStatusz");
                }
            }
        }

        /// <summary>
        /// Maps the base-service code to the short type name written to the export kuldtip column;
        /// for example, A_125_HAR gives MPLES. An unlisted code gives an empty string, and
        /// FillExportDataRow then writes an empty print_pack cell.
        /// </summary>
        public string KuldemenyTipusMegnevezes
        {
            get
            {
                if (_kuldemenyEntity == null)
                {
                    return "";
                }

                switch (_kuldemenyEntity.Alapszolgaltatas)
                {
                    case "A_122_ECS":
                        return "ECS";
                    case "A_123_EUP":
                        return "EUP";
                    case "A_13_EMS":
                        return "EMS";
                    case "A_121_CSG":
                        return "CSG";
                    case "A_125_HAR":
                        return "MPLES";
                    case "A_125_HAI":
                        return "INVMPLES";
                    default:
                        return "";
                }
            }
        }

        /// <summary>
        /// Returns fixed code strings, not display text. A positive e-mail status outside 1–4, such
        /// as 5, returns an empty string rather than falling back to the print status.
        /// </summary>
        public string KuldemenyStatusText
        {
            get
            {
                // Any e-mail status hides the print status in the status text.
                if (_kuldemenyEntity.CimiratEmailStatusz > 0)
                {
                    switch (_kuldemenyEntity.CimiratEmailStatusz)
                    {
                        case 1:
                            return "CIMIRAT_EMAIL_KULDESRE_JELOLVE";
                        case 2:
                            return "CIMIRAT_EMAIL_KULDES_FOLYAMATBAN";
                        case 3:
                            return "CIMIRAT_EMAIL_ELKULDVE";
                        case 4:
                            return "CIMIRAT_EMAIL_HIBAS";
                        default:
                            return "";
                    }
                }

                switch (_kuldemenyEntity.CimiratNyomtatasiStatusz)
                {
                    case 0:
                        return "CIMIRAT_NINCS_NYOMTATVA";
                    case 1:
                        return "CIMIRAT_NYOMTATVA";
                    case 2:
                        return "CIMIRAT_UJRA_NYOMTATANDO";
                    default:
                        return "";
                }
            }
        }

        /// <summary>
        /// The K_TEV test is a substring test on the services string. Without a match the result is
        /// empty, whatever TertivevenyStatusz holds.
        /// </summary>
        public string TertivevenyStatusText
        {
            get
            {
                if (!string.IsNullOrEmpty(_kuldemenyEntity.Szolgaltatasok) && _kuldemenyEntity.Szolgaltatasok.Contains("K_TEV"))
                {
                    switch (_kuldemenyEntity.TertivevenyStatusz)
                    {
                        case 0:
                            return "TV_NINCS_NYOMTATVA";
                        case 1:
                            return "TV_NYOMTATVA";
                        case 2:
                            return "TV_UJRA_NYOMTATANDO";
                        default:
                            return "";
                    }
                }

                return "";
            }
        }

        public string CimzettNev
        {
            get { return _kuldemenyEntity.CimzettNev; }
        }

        /// <summary>
        /// Two shipments in one manifest with the same Ragszam form an inverse pair; InverzApa and
        /// KapcsolodoInverz match on this value.
        /// </summary>
        public int Ragszam
        {
            get { return _kuldemenyEntity.Ragszam; }
        }

        public string RagszamRovid
        {
            get
            {
                if (!string.IsNullOrEmpty(Azonosito))
                {
                    // Assumes any non-empty identifier has at least 13 characters; a shorter one
                    // throws.
                    return Azonosito.Substring(0, 13);
                }

                return "";
            }
        }

        /// <summary>
        /// Unlike Utanvetel and Ertek, setting the weight does not touch the service codes.
        /// </summary>
        public decimal Tomeg
        {
            get { return _kuldemenyEntity.Suly; }
            set { _kuldemenyEntity.Suly = value; }
        }

        public decimal Utanvetel
        {
            get { return _kuldemenyEntity.UvOsszeg; }
            // A positive amount adds K_UVT to both the set and the comma string, and zero or a
            // negative amount removes it from both, so the amount and the service flag stay in
            // step.
            set
            {
                _kuldemenyEntity.UvOsszeg = value;
                if (_kuldemenyEntity.UvOsszeg > 0)
                {
                    Kulonszolgaltatasok.Add("K_UVT");
                    _kuldemenyEntity.Szolgaltatasok = appendKszolg(_kuldemenyEntity.Szolgaltatasok, "K_UVT");
                }
                else
                {
                    Kulonszolgaltatasok.Remove("K_UVT");
                    _kuldemenyEntity.Szolgaltatasok = removeKszolg(_kuldemenyEntity.Szolgaltatasok, "K_UVT");
                }
            }
        }

        /// <summary>
        /// SetCimadat, SetKuldemenyTipus and both imports derive this from the recipient country
        /// through the agreement lookup, so a value set here may be overwritten by those calls.
        /// </summary>
        public string UtanvetelValutanem
        {
            get { return _kuldemenyEntity.UtanvetelValutanem; }
            set { _kuldemenyEntity.UtanvetelValutanem = value; }
        }

        /// <summary>
        /// Shows the raised total when cash on delivery is raised by the fee, and the plain amount
        /// otherwise. For example, UvOsszeg 10000 with the flag off gives "10000". The number is
        /// formatted in the current culture.
        /// </summary>
        public string UtanvetelDisplayText
        {
            get
            {
                return (IsFizDijalNoveltUv ? FizDijjalNoveltUv : Utanvetel).ToString();
            }
        }

        /// <summary>
        /// With zero or negative cash on delivery the option is never enabled, even if the flag is
        /// still set on the entity.
        /// </summary>
        public bool IsFizDijalNoveltUvEnabled
        {
            get
            {
                if (Utanvetel <= 0)
                {
                    return false;
                }

                if (IsFizDijalNoveltUv)
                {
                    return true;
                }

                // The raised-by-fee option can be turned on only before the wizard is loaded, but
                // once on it stays editable.
                return !_isBriteviaLoaded;
            }
        }

        /// <summary>
        /// Raises no change notification. While it is true, GetSzolgaltatasokDisplayStr adds UVSZ
        /// to the services text, and an imported UVSZ item switches it on.
        /// </summary>
        public bool IsFizDijalNoveltUv
        {
            get { return _kuldemenyEntity.IsFizDijalNoveltUv; }
            set { _kuldemenyEntity.IsFizDijalNoveltUv = value; }
        }

        public decimal Ertek
        {
            get { return _kuldemenyEntity.EnyOsszeg; }
            // Same pairing as cash on delivery: a positive declared value turns on K_ENY in both
            // places, anything else removes it.
            set
            {
                _kuldemenyEntity.EnyOsszeg = value;
                if (_kuldemenyEntity.EnyOsszeg > 0)
                {
                    Kulonszolgaltatasok.Add("K_ENY");
                    _kuldemenyEntity.Szolgaltatasok = appendKszolg(_kuldemenyEntity.Szolgaltatasok, "K_ENY");
                }
                else
                {
                    Kulonszolgaltatasok.Remove("K_ENY");
                    _kuldemenyEntity.Szolgaltatasok = removeKszolg(_kuldemenyEntity.Szolgaltatasok, "K_ENY");
                }
            }
        }

        /// <summary>
        /// FizDij and AlapDij are read-only here, and nothing in this class writes them.
        /// KulonszolgDij is derived from the two.
        /// </summary>
        public decimal FizDij
        {
            get { return _kuldemenyEntity.FizDij; }
        }

        public decimal AlapDij
        {
            get { return _kuldemenyEntity.AlapDij; }
        }

        public decimal KulonszolgDij
        {
            // The extra-service fee is the charged fee minus the base fee.
            get { return _kuldemenyEntity.FizDij - _kuldemenyEntity.AlapDij; }
        }

        public string CimzettSzervezet
        {
            get { return _kuldemenyEntity.CimzettSzervezet; }
            set { _kuldemenyEntity.CimzettSzervezet = value; }
        }

        public string CimzettOrszag
        {
            get { return _kuldemenyEntity.CimzettOrszag; }
            set { _kuldemenyEntity.CimzettOrszag = value; }
        }

        /// <summary>
        /// Same entity field as CimzettCim, but writable; CimzettCim itself has only a getter.
        /// </summary>
        public string CimzettCimNemzetkozi
        {
            get { return _kuldemenyEntity.CimzettCim; }
            set { _kuldemenyEntity.CimzettCim = value; }
        }

        public string CimzettFax
        {
            get { return _kuldemenyEntity.CimzettFax; }
            set { _kuldemenyEntity.CimzettFax = value; }
        }

        /// <summary>
        /// A currency separate from UtanvetelValutanem. ValutanemEllenorzes checks this one, the
        /// export writes it to the valutanem column, and the Schengen import branches may clear it.
        /// </summary>
        public string Valutanem
        {
            get { return _kuldemenyEntity.Valutanem; }
            set { _kuldemenyEntity.Valutanem = value; }
        }

        /// <summary>
        /// VamertekEllenorzes compares this value with the sum of the customs items' AruErtek; on
        /// import it overwrites this value with that sum.
        /// </summary>
        public decimal Vamertek
        {
            get { return _kuldemenyEntity.Vamertek; }
            set { _kuldemenyEntity.Vamertek = value; }
        }

        /// <summary>
        /// Only EMS shipments show a value. EMSPrintPakk 1 gives PRINT, and every other number, 0
        /// included, gives PACK.
        /// </summary>
        public string PrintPackText
        {
            get
            {
                if (_kuldemenyEntity.Alapszolgaltatas != "A_13_EMS")
                {
                    return "";
                }

                if (_kuldemenyEntity.EMSPrintPakk == 1)
                {
                    return "PRINT";
                }

                return "PACK";
            }
        }

        /// <summary>
        /// Exported only for EMS and read back from the print_pack column by both imports, where an
        /// empty or unparseable cell becomes 0.
        /// </summary>
        public int EMSPrintPakk
        {
            get { return _kuldemenyEntity.EMSPrintPakk; }
            set { _kuldemenyEntity.EMSPrintPakk = value; }
        }

        public int Potlapszam
        {
            get { return _kuldemenyEntity.Potlapszam; }
            set { _kuldemenyEntity.Potlapszam = value; }
        }

        public string ExportEngedelyszam
        {
            get { return _kuldemenyEntity.ExportEngedelyszam; }
            set { _kuldemenyEntity.ExportEngedelyszam = value; }
        }

        /// <summary>
        /// Lists the documents in Id order. Each entry is the type code followed directly, with no
        /// separator, by the name from NemzetkoziKuldemenyDokumentum.GetMegnevezes. Entries are
        /// joined by commas without spaces.
        /// </summary>
        public string KiseroOkiratokNevei
        {
            get
            {
                return string.Join(",",
                    _kuldemenyEntity.Dokumentumok
                                    .OrderBy(d => d.Id)
                                    .Select(d => d.DokumentumTipus + NemzetkoziKuldemenyDokumentum.GetMegnevezes(d.DokumentumTipus)));
            }
        }

        /// <summary>
        /// Localized names for the six category codes that the checks accept. Any other value, 0
        /// included, gives an empty string.
        /// </summary>
        public string KuldemenyKategoriaMegnevezes
        {
            get
            {
                switch (_kuldemenyEntity.KuldemenyKategoria)
                {
                    case 999:
                        return Lokalizacio.Instance.GetUIString("KULDEMENY_KATEGORIA_EGYEB");
                    case 31:
                        return Lokalizacio.Instance.GetUIString("KULDEMENY_KATEGORIA_AJANDEK");
                    case 91:
                        return Lokalizacio.Instance.GetUIString("KULDEMENY_KATEGORIA_DOKUMENTUM");
                    case 32:
                        return Lokalizacio.Instance.GetUIString("KULDEMENY_KATEGORIA_KERESKEDELMIMINTA");
                    case 21:
                        return Lokalizacio.Instance.GetUIString("KULDEMENY_KATEGORIA_VISSZARU");
                    case 11:
                        return Lokalizacio.Instance.GetUIString("KULDEMENY_KATEGORIA_ELADOTTARU");
                    default:
                        return "";
                }
            }
        }

        /// <summary>
        /// Whether an instruction applies is decided from Tipus through
        /// KezbesithetetlensegRendelkezesErtelmezett. Code 0 breaks out of the switch and, like any
        /// unlisted code, yields an empty string.
        /// </summary>
        public string KezbesithetetlensegRendelkezesMegnevezes
        {
            get
            {
                if (KezbesithetetlensegRendelkezesErtelmezett)
                {
                    switch (_kuldemenyEntity.KezbesithetetlensegRendelkezes)
                    {
                        case 0:
                            break;
                        case 1:
                            return Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_KULDJEK_VISSZA_A_FELADONAK_X_NAP_UTAN");
                        case 2:
                            return Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_KULDJEK_A_CIMZETTNEK_AZ_ALABBI_CIMRE");
                        case 3:
                            return Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_AZONNAL_KULDJEK_VISSZA_A_FELADONAK");
                        case 4:
                            return Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_KEZELJEK_UGY_MINT_AMIROL_LEMONDTAK");
                        default:
                            return "";
                    }
                }
                return "";
            }
        }

        /// <summary>
        /// A shipping-mode name exists only for instructions 1 to 3; for example, instruction 2
        /// with mode 1 gives the LEGI text. Instructions 0 and 4 break out of the switch and give
        /// an empty string.
        /// </summary>
        public string KezbesithetetlensegRendelkezesSzallitasiModMegnevezes
        {
            get
            {
                if (KezbesithetetlensegRendelkezesErtelmezett)
                {
                    switch (_kuldemenyEntity.KezbesithetetlensegRendelkezes)
                    {
                        case 0:
                            break;
                        case 1:
                        case 2:
                        case 3:
                            switch (_kuldemenyEntity.KezbesithetetlensegRendelkezesSzallitasiMod)
                            {
                                case 0:
                                    return Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD_FELULETI");
                                case 1:
                                    return Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD_LEGI");
                                default:
                                    return "";
                            }
                        case 4:
                            break;
                        default:
                            return "";
                    }
                }
                return "";
            }
        }

        /// <summary>
        /// Uses the same Id order as KiseroOkiratokNevei, so the nth number belongs to the nth
        /// document name.
        /// </summary>
        public string KiseroOkiratokEngedelySzamai
        {
            get
            {
                return string.Join(",", _kuldemenyEntity.Dokumentumok
                                    .OrderBy(d => d.Id)
                                    .Select(d => d.DokumentumAzonositoSzam).ToArray());
            }
        }

        /// <summary>
        /// Unlike KapcsolodoInverz, this search runs on every read and is not cached.
        /// </summary>
        public NemzetkoziKuldemeny InverzApa
        {
            // The parent is the non-inverse shipment in the same list that has the same tracking
            // number; no match gives null.
            get { return Feladojegyzek.Kuldemenyek.Where(kuldemeny => kuldemeny != this && kuldemeny.GetEntity().Ragszam == Ragszam && !kuldemeny.GetEntity().IsInverz).FirstOrDefault(); }
        }

        public NemzetkoziKuldemeny KapcsolodoInverz
        {
            get
            {
                // The linked inverse shipment is looked up once and cached, including a null
                // result. It is not refreshed if an inverse is added to the list later.
                if (!_kapcsolodoInverzChecked)
                {
                    _kapcsolodoInverz = Feladojegyzek.Kuldemenyek.Where(kuldemeny => kuldemeny != this && kuldemeny.GetEntity().Ragszam == Ragszam && kuldemeny.GetEntity().IsInverz).FirstOrDefault();
                    _kapcsolodoInverzChecked = true;
                }

                return _kapcsolodoInverz;
            }
        }

        /// <summary>
        /// Goes through the cached KapcsolodoInverz, so the answer stays as first found even if the
        /// pair changes later.
        /// </summary>
        public bool HasInverz
        {
            get { return KapcsolodoInverz != null; }
        }

        /// <summary>
        /// An entity with Id 0 counts as not yet stored. The merge in Mentes likewise treats
        /// customs items and documents with Id 0 as new.
        /// </summary>
        public bool IsUjKuldemeny
        {
            get { return _kuldemenyEntity.Id == 0; }
        }

        public string Alapszolgaltatas
        {
            get { return _kuldemenyEntity.Alapszolgaltatas; }
            set { _kuldemenyEntity.Alapszolgaltatas = value; }
        }

        public string CimadatMegnevezes
        {
            get { return _kuldemenyEntity.CimadatMegnevezes; }
            set { _kuldemenyEntity.CimadatMegnevezes = value; }
        }

        /// <summary>
        /// The result uses the invariant culture, so a fraction is written with a dot. The result
        /// is an empty string whenever the fee-raised flag is off.
        /// </summary>
        public string SzallitasiDijGridre
        {
            get
            {
                if (IsFizDijalNoveltUv)
                {
                    // Shown shipping fee = total with fee minus cash on delivery minus EUt fee;
                    // for example 12000 − 10000 − 500 = 1500.
                    decimal szallitasidijgridre = _kuldemenyEntity.SzallitasiDij - _kuldemenyEntity.UvOsszeg;
                    szallitasidijgridre -= (decimal)_kuldemenyEntity.EUtDij;
                    return szallitasidijgridre.ToString(CultureInfo.InvariantCulture);
                }
                return "";
            }
        }

        /// <summary>
        /// When cash on delivery is raised by the fee, SzallitasiDij holds the raised total that
        /// the recipient pays.
        /// </summary>
        public decimal FizDijjalNoveltUv
        {
            get
            {
                if (IsFizDijalNoveltUv)
                {
                    return _kuldemenyEntity.SzallitasiDij;
                }

                return 0;
            }
        }

        /// <summary>
        /// The cash-on-delivery total: with the flag on it is the raised SzallitasiDij, for example
        /// 12000, and with the flag off the plain UvOsszeg, for example 10000. FizDijjalNoveltUv
        /// above gives 0 instead when the flag is off.
        /// </summary>
        public decimal TotalUv
        {
            get
            {
                if (IsFizDijalNoveltUv)
                {
                    return _kuldemenyEntity.SzallitasiDij;
                }

                return _kuldemenyEntity.UvOsszeg;
            }
        }

        /// <summary>
        /// SetUjKuldemenyEntitas carries this value over to the new entity. The export sorszam
        /// column uses the row index passed in, not this value.
        /// </summary>
        public int Sorszam
        {
            get { return _kuldemenyEntity.Sorszam; }
            set { _kuldemenyEntity.Sorszam = value; }
        }

        /// <summary>
        /// Held only on this object, not in the entity, so they are empty on any new wrapper built
        /// from the same entity. ToString includes them.
        /// </summary>
        public string KezeloAdat1 { get; set; }
        public string KezeloAdat2 { get; set; }

        /// <summary>
        /// Both import properties raise PropertyChanged on every set, even when the value does not
        /// change.
        /// </summary>
        public string ImportStatusz
        {
            get { return mImportStatusz; }
            set
            {
                mImportStatusz = value;
                OnPropertyChanged("ImportStatusz");
            }
        }

        public string ImportHibauzenet
        {
            get { return mImportHibauzenet; }
            set
            {
                mImportHibauzenet = value;
                OnPropertyChanged("ImportHibauzenet");
            }
        }

        public string UgyfelAdat1
        {
            get { return _kuldemenyEntity.Ugyfeladat1; }
            set { _kuldemenyEntity.Ugyfeladat1 = value; }
        }

        public string UgyfelAdat2
        {
            get { return _kuldemenyEntity.Ugyfeladat2; }
            set { _kuldemenyEntity.Ugyfeladat2 = value; }
        }

        public string Megjegyzes
        {
            get { return _kuldemenyEntity.Megjegyzes; }
            set { _kuldemenyEntity.Megjegyzes = value; }
        }

        public int KuldemenyKategoria
        {
            get { return _kuldemenyEntity.KuldemenyKategoria; }
            set { _kuldemenyEntity.KuldemenyKategoria = value; }
        }

        public int KezbesithetetlensegRendelkezes
        {
            get { return _kuldemenyEntity.KezbesithetetlensegRendelkezes; }
            set { _kuldemenyEntity.KezbesithetetlensegRendelkezes = value; }
        }

        public string KuldemenyKategoriaMagyarazat
        {
            get { return _kuldemenyEntity.KuldemenyKategoriaMagyarazat; }
            set { _kuldemenyEntity.KuldemenyKategoriaMagyarazat = value; }
        }

        public string KezbesithetetlensegRendelkezesParameter
        {
            get { return _kuldemenyEntity.KezbesithetetlensegRendelkezesParameter; }
            set { _kuldemenyEntity.KezbesithetetlensegRendelkezesParameter = value; }
        }

        public int KezbesithetetlensegRendelkezesSzallitasiMod
        {
            get { return _kuldemenyEntity.KezbesithetetlensegRendelkezesSzallitasiMod; }
            set { _kuldemenyEntity.KezbesithetetlensegRendelkezesSzallitasiMod = value; }
        }

        public string KezbHely
        {
            get { return _kuldemenyEntity.KezbHely; }
            set { _kuldemenyEntity.KezbHely = value; }
        }

        /// <summary>
        /// Joins postcode, town and street with single spaces without skipping empty parts, so a
        /// shipment with no street gives a trailing space, as in "1234 Town ".
        /// </summary>
        public string CimzettTeljesCim
        {
            get
            {
                StringBuilder cim = new StringBuilder();
                cim.Append(CimzettIranyitoszam);
                cim.Append(" ");
                cim.Append(CimzettTelepules);
                cim.Append(" ");
                cim.Append(CimzettCim);
                return cim.ToString();
            }
        }

        /// <summary>
        /// Removing spaces turns the display text "TEV, UVT, UVSZ" into "TEV,UVT,UVSZ". The import
        /// converter accepts codes without the K_ prefix and maps UVSZ and CN_EM back to flags, so
        /// exported services can be read in again.
        /// </summary>
        public string GetSzolgaltatasokExportStr
        {
            get
            {
                string szolgaltatasok = GetSzolgaltatasokDisplayStr();
                if (!string.IsNullOrEmpty(szolgaltatasok))
                {
                    szolgaltatasok = szolgaltatasok.Replace(" ", "");
                }
                return szolgaltatasok;
            }
        }

        public string Kulonszolgstring
        {
            get { return GetSzolgaltatasokDisplayStr(); }
        }

        /// <summary>
        /// Inverse shipments show no partner code, because the recipient shown for them is the
        /// manifest's sender.
        /// </summary>
        public string CimzettPartnerkodDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? string.Empty : _kuldemenyEntity.CimzettPartnerKod; }
        }

        public string CimzettNevDisplayText
        {
            // For an inverse shipment the sender and recipient swap: the manifest's sender is
            // shown as the recipient, and the stored recipient as the sender.
            get { return _kuldemenyEntity.IsInverz ? Feladojegyzek.FeladoNev : _kuldemenyEntity.CimzettNev; }
        }

        /// <summary>
        /// Each recipient display text below takes the manifest's sender data when the shipment is
        /// inverse. The sender display texts further down take the stored recipient data in the
        /// same case.
        /// </summary>
        public string CimzettCimDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? Feladojegyzek.FeladoTeljesCime : CimzettTeljesCim; }
        }

        public string CimzettEmailDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? Feladojegyzek.FeladoEmail : CimzettEmail; }
        }

        public string CimzettTelefonDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? Feladojegyzek.FeladoTelefonszam : CimzettTelefon; }
        }

        public string CimzettFaxDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? Feladojegyzek.FeladoFax : CimzettFax; }
        }

        public string FeladoNevDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? _kuldemenyEntity.CimzettNev : Feladojegyzek.FeladoNev; }
        }

        public string FeladoCegMegnevezesDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? _kuldemenyEntity.CimadatMegnevezes : Feladojegyzek.FeladoCegMegnevezes; }
        }

        public string FeladoCimDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? CimzettTeljesCim : Feladojegyzek.FeladoTeljesCime; }
        }

        /// <summary>
        /// FeladoIranyitoszam and FeladoHelyseg read the entity's own Feladojegyzek object, not
        /// _feladojegyzek, so they depend on that navigation being set. The imports set it together
        /// with FeladojegyzekId.
        /// </summary>
        public string FeladoIranyitoszam
        {
            get { return _kuldemenyEntity.Feladojegyzek.FeladoIranyitoszam; }
        }

        public string FeladoHelyseg
        {
            get { return _kuldemenyEntity.Feladojegyzek.FeladoTelepules; }
        }

        public string FeladoEmailDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? CimzettEmail : Feladojegyzek.FeladoEmail; }
        }

        public string FeladoTelefonDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? CimzettTelefon : Feladojegyzek.FeladoTelefonszam; }
        }

        public string FeladoFaxDisplayText
        {
            get { return _kuldemenyEntity.IsInverz ? CimzettFax : Feladojegyzek.FeladoFax; }
        }

        /// <summary>
        /// Always returns false.
        /// </summary>
        public bool IsFNKEnabled
        {
            get { return false; }
        }

        /// <summary>
        /// The only way to create a shipment. Pass an existing entity to wrap stored data, or null
        /// for a blank shipment. Either way, LoadDijszamitas must run before pricing or closing has
        /// any effect.
        /// </summary>
        public static NemzetkoziKuldemeny GetUjKuldemeny(NemzetkoziFeladojegyzek feladojegyzek, NemzetkoziKuldemenyEntity kuldemenyEntity = null)
        {
            return new NemzetkoziKuldemeny(feladojegyzek, kuldemenyEntity);
        }

        /// <summary>
        /// The observable customs and document lists are not rebuilt here, and the KapcsolodoInverz
        /// cache is kept, so both still reflect the previous entity.
        /// </summary>
        public void SetUjKuldemenyEntitas(NemzetkoziKuldemenyEntity pEntity)
        {
            // The row number comes from the old entity, so replacing the entity keeps the
            // shipment's position in the list.
            pEntity.Sorszam = _kuldemenyEntity.Sorszam;
            _kuldemenyEntity = pEntity;
            // The services set is flattened into the comma-separated string, then the set is set
            // to null. The property that reads it is expected to rebuild the set from the string
            // on the next read.
            _kuldemenyEntity.Szolgaltatasok = string.Join(",", _kuldemenyEntity.Kulonszolgaltatasok);
            _kuldemenyEntity.Kulonszolgaltatasok = null;
        }

        /// <summary>
        /// Chooses how the wizard starts. Without modification and with plusInverz it opens a new
        /// inverse shipment; without modification and without plusInverz it opens a new ordinary
        /// shipment; with modification it opens the given entity and ignores plusInverz. A null
        /// kuldemenyEntity means the held entity, and the Ragszam of whichever entity is used seeds
        /// the inverse case.
        /// </summary>
        public void LoadDijszamitas(bool isModositas, NemzetkoziKuldemenyEntity kuldemenyEntity = null, bool plusInverz = false)
        {
            if (kuldemenyEntity == null)
            {
                kuldemenyEntity = _kuldemenyEntity;
            }

            if (!isModositas)
            {
                if (plusInverz)
                {
                    // A new inverse shipment is opened with the parent's tracking number, which
                    // ties the pair together; see InverzApa and KapcsolodoInverz.
                    _briteviaVarazslo = _feladojegyzek.NemzetkoziJegyzek.UjInverzKuldemeny(kuldemenyEntity.Ragszam);
                }
                else
                {
                    _briteviaVarazslo = _feladojegyzek.NemzetkoziJegyzek.UjKuldemeny();
                }
            }
            else
            {
                _briteviaVarazslo = _feladojegyzek.NemzetkoziJegyzek.KuldemenyModositas(kuldemenyEntity);
            }

            // _isBriteviaLoaded gates every wizard call. Dijszamitas, Megsem and the service lookups
            // silently do nothing or return empty until this has run.
            _isBriteviaLoaded = true;
        }

        /// <summary>
        /// Appends one code to a comma list unless it is already there. For example, "K_TEV" plus
        /// "K_UVT" gives "K_TEV,K_UVT", an empty list plus "K_UVT" gives "K_UVT", and an empty code
        /// returns the list unchanged.
        /// </summary>
        private string appendKszolg(string mihez, string mit)
        {
            if (string.IsNullOrEmpty(mit))
            {
                return mihez;
            }

            if (string.IsNullOrEmpty(mihez))
            {
                return mit;
            }

            // Substring test, so a code already contained in a longer code counts as present and
            // is not appended.
            if (mihez.Contains(mit))
            {
                return mihez;
            }

            return string.Format("{0},{1}", mihez, mit);
        }

        /// <summary>
        /// A null or empty list gives string.Empty, never null, so the Utanvetel and Ertek setters
        /// always store a string.
        /// </summary>
        private string removeKszolg(string mihez, string mit)
        {
            if (string.IsNullOrEmpty(mihez))
            {
                return string.Empty;
            }

            // Removes every occurrence of the code, then collapses the double comma it leaves and
            // trims commas at the ends. For example "K_UVT,K_ENY,K_TEV" minus K_ENY becomes
            // "K_UVT,K_TEV".
            return mihez.Replace(mit, "").Replace(",,", ",").Trim(',');
        }

        /// <summary>
        /// Removes every extra service not named in kiveveEzeket. The codes are gathered first
        /// because the set cannot change while it is being iterated.
        /// </summary>
        public void KulonszolgTorles(HashSet<string> kiveveEzeket)
        {
            HashSet<string> kitorlendok = new HashSet<string>();
            foreach (string kulonszolg in Kulonszolgaltatasok)
            {
                if (!kiveveEzeket.Contains(kulonszolg))
                {
                    kitorlendok.Add(kulonszolg);
                }
            }

            // Only the set changes here. The comma-separated Szolgaltatasok string keeps the
            // removed codes until it is rebuilt from the set, as Mentes does before closing.
            foreach (string ksz in kitorlendok)
            {
                Kulonszolgaltatasok.Remove(ksz);
            }
        }

        /// <summary>
        /// Returns the wizard's message from the last pass that ran, or an empty string when there
        /// is nothing to report or LoadDijszamitas has not run. The entity goes to the wizard by
        /// reference, so the wizard may change its fields or replace the entity object itself;
        /// iImport is passed through the same way.
        /// </summary>
        public string Dijszamitas(ref int iImport, bool csakTomeggel = false)
        {
            if (_isBriteviaLoaded)
            {
                string res = string.Empty;
                // An inverse shipment is always priced with zero weight and skips the clamped
                // first pass.
                if (_kuldemenyEntity.IsInverz)
                {
                    _kuldemenyEntity.Suly = 0;
                }
                else
                {
                    // DTS esetén az BRITEVIA miatt nem tudom 0-ra vállni
                    decimal erteknyilvanitasBackup = _kuldemenyEntity.EnyOsszeg;
                    decimal tomegBackup = _kuldemenyEntity.Suly;
                    decimal upBackup = _kuldemenyEntity.UvOsszeg;

                    // Only positive amounts are clamped; a zero stays zero so the service is not
                    // switched on.
                    if (_kuldemenyEntity.EnyOsszeg > 0)
                    {
                        _kuldemenyEntity.EnyOsszeg = 1;
                    }
                    if (_kuldemenyEntity.UvOsszeg > 0)
                    {
                        _kuldemenyEntity.UvOsszeg = 1;
                    }
                    _kuldemenyEntity.Suly = 1;
                    // The fee calculation runs once with weight 1 and with declared value and cash
                    // on delivery clamped to 1 when set, then the real amounts are restored. A
                    // zero weight or amount here would make the pricing library drop the related
                    // services, so the first pass only keeps them selected.
                    res = _briteviaVarazslo.SetKuldemenyAdatok(ref _kuldemenyEntity, ref iImport);
                    _kuldemenyEntity.EnyOsszeg = erteknyilvanitasBackup;
                    _kuldemenyEntity.UvOsszeg = upBackup;
                    _kuldemenyEntity.Suly = tomegBackup;
                }

                // The second, real pass runs when a weight-only run is not requested, when a
                // weight-only run has a positive weight, or for an inverse shipment. If
                // csakTomeggel is set and the weight is 0, res keeps the first pass's result.
                if (!csakTomeggel || (csakTomeggel && _kuldemenyEntity.Suly > 0) || (_kuldemenyEntity.IsInverz))
                {
                    // For example, with csakTomeggel true and weight 0 only the clamped pass runs,
                    // while with weight 2 both passes run and the second result is returned.
                    res = _briteviaVarazslo.SetKuldemenyAdatok(ref _kuldemenyEntity, ref iImport);
                }

                if (!string.IsNullOrEmpty(res))
                {
                    return res;
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Fills the recipient from a partner and the chosen delivery mode. The address fields come
        /// from KivalasztottCim. When it is null they become null, while the country and the
        /// cash-on-delivery currency keep their earlier values.
        /// </summary>
        public void SetCimadat(NemzetkoziPartner pPartner, string pKezbMod)
        {
            _kuldemenyEntity.CimzettTelefon = pPartner.Telefonszam;

            // Pre-notice (EEloj) is turned off when the partner e-mail is missing, longer than 60
            // characters or does not match the pattern. The address is still copied below as
            // given.
            if (string.IsNullOrEmpty(pPartner.Email) || pPartner.Email.Length > 60 || !new Regex(@"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$").IsMatch(pPartner.Email))
            {
                if (_kuldemenyEntity.EEloj == 1)
                {
                    _kuldemenyEntity.EEloj = 0;
                }
            }

            _kuldemenyEntity.CimzettTelefon = pPartner.Telefonszam;
            _kuldemenyEntity.CimzettEmail = pPartner.Email;
            _kuldemenyEntity.CimzettPartnerKod = pPartner.PartnerKod;
            _kuldemenyEntity.Ugyfeladat1 = pPartner.Ugyfeladat1;
            _kuldemenyEntity.Ugyfeladat2 = pPartner.Ugyfeladat2;
            _kuldemenyEntity.CimzettIrsz = pPartner.KivalasztottCim?.Irsz;
            _kuldemenyEntity.CimzettNev = pPartner.Nev;
            _kuldemenyEntity.CimzettTelepules = pPartner.KivalasztottCim?.Telepules;
            _kuldemenyEntity.CimzettCim = pPartner.KivalasztottCim?.Cim;
            _kuldemenyEntity.Megjegyzes = pPartner.KivalasztottCim?.Megjegyzes;
            _kuldemenyEntity.KezbHely = pKezbMod;
            _kuldemenyEntity.CimzettSzervezet = pPartner.SzervezetNev;
            _kuldemenyEntity.CimzettFax = pPartner.Fax;

            // This guards the country and currency lookup. The address fields and the Megnevezes
            // line below read KivalasztottCim through null-conditional access.
            if (pPartner.KivalasztottCim != null)
            {
                _kuldemenyEntity.CimzettOrszag = pPartner.KivalasztottCim.OrszagKod;
                // The cash-on-delivery currency is derived from the country and the shipment type,
                // so a change of address can change the currency.
                UtanvetelValutanem = Feladojegyzek.Megallapodas.GetUtanvetelValutanemByOrszag(_kuldemenyEntity.CimzettOrszag, _kuldemenyEntity.Tipus);
            }
            _kuldemenyEntity.CimadatMegnevezes = pPartner.KivalasztottCim?.Megnevezes;
        }

        /// <summary>
        /// Builds a new partner from the entity's recipient fields, with the delivery place as the
        /// address's KezbesitesiMod. It is the counterpart of SetCimadat, which takes the delivery
        /// mode as a separate argument.
        /// </summary>
        public NemzetkoziPartner GetPartner()
        {
            NemzetkoziPartner partner = new NemzetkoziPartner(null)
            {
                Nev = _kuldemenyEntity.CimzettNev,
                PartnerKod = _kuldemenyEntity.CimzettPartnerKod,
                Telefonszam = _kuldemenyEntity.CimzettTelefon,
                Fax = _kuldemenyEntity.CimzettFax,
                SzervezetNev = _kuldemenyEntity.CimzettSzervezet,
                Email = _kuldemenyEntity.CimzettEmail,
                Ugyfeladat1 = _kuldemenyEntity.Ugyfeladat1,
                Ugyfeladat2 = _kuldemenyEntity.Ugyfeladat2,
                KivalasztottCim = new NemzetkoziCimekEntity
                {
                    Irsz = _kuldemenyEntity.CimzettIrsz,
                    Telepules = _kuldemenyEntity.CimzettTelepules,
                    Cim = _kuldemenyEntity.CimzettCim,
                    Megnevezes = _kuldemenyEntity.CimadatMegnevezes,
                    KezbesitesiMod = _kuldemenyEntity.KezbHely,
                    Megjegyzes = _kuldemenyEntity.Megjegyzes,
                    OrszagKod = _kuldemenyEntity.CimzettOrszag
                }
            };
            return partner;
        }

        /// <summary>
        /// Returns an empty set, not null, before LoadDijszamitas.
        /// </summary>
        public HashSet<string> GetIgenybevettAlapertelmezettKSzolgok()
        {
            if (_isBriteviaLoaded)
            {
                return _briteviaVarazslo.GetIgenybevettAlapertelmezettKSzolgok(_kuldemenyEntity);
            }

            return new HashSet<string>();
        }

        /// <summary>
        /// Has no _isBriteviaLoaded check, so LoadDijszamitas must have run first; otherwise the
        /// call fails on the null wizard.
        /// </summary>
        public List<string> GetValaszthatoSzolgaltatsok(ref int iImport)
        {
            return _briteviaVarazslo.ValaszthatoKulonszolgok(ref iImport);
        }

        /// <summary>
        /// Inverse shipments offer only the delivery place "HA", the same value both imports store.
        /// </summary>
        public List<string> GetInverzLehetsegesKezbhelyek()
        {
            return new List<string> { "HA" };
        }

        /// <summary>
        /// Saves through the wizard and returns its error text, empty on success. The steps are:
        /// flatten the services set into the string, hand the edited customs items and documents to
        /// the wizard, close with Lezar, and take over the wizard's entity only on success. Without
        /// a loaded wizard only the services string is rebuilt, and the empty result looks the same
        /// as a successful save.
        /// </summary>
        public string Mentes(List<NemzetkoziKuldemenyVamadat> Vamadatok, List<NemzetkoziKuldemenyDokumentum> Dokumentumok, int masolat = 0, bool isUvMasol = false, bool isImport = false)
        {
            string res = string.Empty;

            // When the set is null the stored services string is kept as it is.
            if (Kulonszolgaltatasok != null)
            {
                // The services string is rebuilt from the services set before saving, with the
                // codes in their stored comma-separated form.
                _kuldemenyEntity.Szolgaltatasok = GetKulonszolgString();
            }

            if (_isBriteviaLoaded)
            {
                if (Vamadatok != null)
                {
                    // A null list clears the wizard's modified customs items rather than leaving
                    // the last save's list in place; documents below follow the same rule.
                    _briteviaVarazslo.ModositottVamadatok = new List<clsNemzetkoziVamadat>();
                    // Copies nine fields of each model item, Id and KuldemenyId included, into a
                    // new clsNemzetkoziVamadat, keeping the list order.
                    _briteviaVarazslo.ModositottVamadatok.AddRange(Vamadatok.Select(V => new clsNemzetkoziVamadat
                    {
                        aru_ertek = V.AruErtek,
                        aru_megnevzes = V.AruMegnevezes,
                        aru_mennyiseg = V.AruMennyiseg,
                        aru_mennyisegiegyseg = V.AruMennyisegEgysege,
                        aru_nettotomegmennyisegiegyseg = V.NettoTomegMennyisegiEgyseg,
                        aru_orszag = V.SzarmazasiOrszag,
                        id = V.Id,
                        kuld_id = V.KuldemenyId,
                        vam_tarifakod = V.VamTarifakod
                    })
                        );
                }
                else
                {
                    _briteviaVarazslo.ModositottVamadatok = null;
                }

                if (Dokumentumok != null)
                {
                    _briteviaVarazslo.ModositottDokumentumok = new List<clsNemzetkoziDokumentum>();
                    // Documents are copied the same way, five fields each.
                    _briteviaVarazslo.ModositottDokumentumok.AddRange(Dokumentumok.Select(D => new clsNemzetkoziDokumentum
                    {
                        id = D.Id,
                        kuld_id = D.KuldemenyId,
                        dokumentum_azonosito_szam = D.DokumentumAzonositoSzam,
                        dokumentum_tipus = D.DokumentumTipus,
                        nyomtatvanyszam = D.NyomtatvanySzam
                    })
                        );
                }
                else
                {
                    _briteviaVarazslo.ModositottDokumentumok = null;
                }


                // masolat, isUvMasol and isImport go to Lezar unchanged. A non-empty result means
                // the close failed, and the held entity then stays as it was.
                res = _briteviaVarazslo.Lezar(masolat, isUvMasol, isImport);
                if (string.IsNullOrEmpty(res))
                {
                    // After a successful close, the entity the wizard produced last replaces the
                    // model entity, so the model's customs items and documents are merged into it
                    // first.
                    NemzetkoziKuldemenyEntity kezeltkuldemeny = _feladojegyzek.NemzetkoziJegyzek.oUtoljaraVarazsoltEntitas;
                    // On import the wizard's entity is taken over as it is, without merging the
                    // model's items into it.
                    if (!isImport)
                    {
                        /*!IsImport esetén a varázsló az ENTITÁSOKRA NEM a modell entitásokat csinálja, hanem olyant amelyik neki kell
                         * Vamadatból is pont ugyanaz mást nem ír vissza mint amit a wcf betöltött. De most az britevia userinterface részében a wcf modelt manipuláltuk.
                         * Itt AZ BRITEVIA állományaiban lévő dolgokat megpróbáljuk beírni az sqlbe-hogy itt sem DTS hiba jöjjön. pl. KValaszto,Szolgaltato;SelectedSzolgaltato
                         * vamadatból viszont periodikusan kell lessünk, hogy van e új kuldemeny vamadat, vagy sem (hozzáadás esetén).
                         * Erre jobb helyet nem bizonyult alkalmasnak, mint a Save commandhez tartozó functionbe. itt memóriavizsgálattal lehet ellenőrizni, hogy van e olyan
                         * amit nem úgy fogadott el az BRITEVIA miniUL wrapper objektumma, ahogy annak valójában lennie kéne és pótolni azt.
                         */
                        foreach (var vam in _kuldemenyEntity.Vamadatok)
                        {
                            // Each model item is re-parented to the wizard's entity. Items with Id
                            // 0 that the comparer does not find in the wizard's list are added to
                            // it, so items newly entered in the model are not lost.
                            vam.Kuldemeny = kezeltkuldemeny;
                            if (vam.Id == 0 && !kezeltkuldemeny.Vamadatok.Contains(vam, NemzetkoziKuldemenyVamadatEntity.NemzetkoziKuldemenyVamadatEntityComparer))
                            {
                                kezeltkuldemeny.Vamadatok.Add(vam);
                            }
                        }
                        // ToList takes a snapshot, so items can be removed from the collection
                        // while it is being walked.
                        foreach (NemzetkoziKuldemenyVamadatEntity vamadatEntity in kezeltkuldemeny.Vamadatok.ToList())
                        {
                            // Items in the wizard's list whose Id matches no model item are
                            // dropped, so deletions carry over. For example, model Ids {5, 0} and
                            // wizard Ids {5, 7} become {5, 7, 0} after the adding loop and {5, 0}
                            // after this one.
                            if (_kuldemenyEntity.Vamadatok.All(i => i.Id != vamadatEntity.Id))
                            {
                                kezeltkuldemeny.Vamadatok.Remove(vamadatEntity);
                            }
                        }
                        foreach (var dok in _kuldemenyEntity.Dokumentumok)
                        {
                            dok.Kuldemeny = kezeltkuldemeny;
                            if (dok.Id == 0 && !kezeltkuldemeny.Dokumentumok.Contains(dok, NemzetkoziKuldemenyDokumentumEntity.NemzetkoziKuldemenyDokumentumEntityComparer))
                            {
                                kezeltkuldemeny.Dokumentumok.Add(dok);
                            }
                        }
                        // The same add-then-prune steps, applied to documents.
                        foreach (NemzetkoziKuldemenyDokumentumEntity kuldemenyDokumentumEntity in kezeltkuldemeny.Dokumentumok.ToList())
                        {
                            if (_kuldemenyEntity.Dokumentumok.All(i => i.Id != kuldemenyDokumentumEntity.Id))
                            {
                                kezeltkuldemeny.Dokumentumok.Remove(kuldemenyDokumentumEntity);
                            }
                        }
                    }
                    // From here on the properties and the CollectionChanged handlers work on the
                    // wizard's entity, while the observable lists keep the wrappers they already
                    // had.
                    _kuldemenyEntity = kezeltkuldemeny;
                }
            }

            return res;
        }

        /// <summary>
        /// Equality compares string hash codes, so two different shipments could in rare cases
        /// compare equal.
        /// </summary>
        public int MyGetHashCode()
        {
            return ToString().GetHashCode();
        }

        /// <summary>
        /// Compares ToString hashes, so a difference in any listed property, such as Tomeg or
        /// KezeloAdat1, normally makes two shipments unequal. obj must not be null.
        /// </summary>
        public bool MyEquals(NemzetkoziKuldemeny obj)
        {
            return MyGetHashCode() == obj.MyGetHashCode();
        }

        /// <summary>
        /// Index {7} (EmailStatusz) is skipped in the format, so the e-mail status does not affect
        /// MyGetHashCode or MyEquals.
        /// </summary>
        public override string ToString()
        {
            // Building the text reads Irany, which needs the manifest for a non-inverse shipment
            // and may trigger the KapcsolodoInverz lookup. The decimals are formatted in the
            // current culture.
            return
                string.Format(
                    "{0}#{1}#{2}#{3}#{4}#{5}#{6}#{8}#{9}#{10}#{11}#{12}#{13}#{14}#{15}#{16}#{17}#{18}#{19}#{20}#{21}#{22}#{23}#{24}#{25}#{26}#{27}#{28}#{29}#{30}#{31}#{32}#{33}#{34}#{35}",
                    Azonosito,
                    AlapDij,
                    Alapszolgaltatas,
                    CimadatMegnevezes,
                    CimiratStatusz,
                    CimzettCim,
                    DijTipus,
                    EmailStatusz,
                    Ertek,
                    FizDij,
                    Id,
                    Irany,
                    IsCimzettFizet,
                    IsExtra,
                    IsFizDijalNoveltUv,
                    IsInverz,
                    KezbHely,
                    KezeloAdat1,
                    KezeloAdat2,
                    KulonszolgDij,
                    Megjegyzes,
                    Partnerkod,
                    Szolgaltatasok,
                    Telefonszam,
                    TertivevenyStatusz,
                    Tipus,
                    TobbletSzolgaltatasok,
                    Tomeg,
                    UgyfelAdat1,
                    UgyfelAdat2,
                    Utanvetel,
                    KuldemenyKategoria,
                    KuldemenyKategoriaMagyarazat,
                    KezbesithetetlensegRendelkezes,
                    KezbesithetetlensegRendelkezesParameter,
                    KezbesithetetlensegRendelkezesSzallitasiMod);
        }

        /// <summary>
        /// Cancels the wizard's work. Before LoadDijszamitas it does nothing.
        /// </summary>
        public void Megsem()
        {
            if (_isBriteviaLoaded)
            {
                _briteviaVarazslo.Megsem();
            }
        }

        /// <summary>
        /// Returns null, not an empty list, before LoadDijszamitas, so callers must check for null.
        /// </summary>
        public List<clsAlapszolgValaszto> GetValasztahatoAlapszolgaltatasok(string sOrszId)
        {
            if (_isBriteviaLoaded)
            {
                return _briteviaVarazslo.OrszaghozErtelmezettAlapszolgaltatasok(sOrszId);
            }
            return null;
        }

        /// <summary>
        /// Returns the held entity; after Mentes or SetUjKuldemenyEntitas this can be a different
        /// object than before.
        /// </summary>
        public NemzetkoziKuldemenyEntity GetEntity()
        {
            return _kuldemenyEntity;
        }

        /// <summary>
        /// Joins the services set with commas and no spaces, in the set's enumeration order, for
        /// example "K_TEV,K_UVT".
        /// </summary>
        public string GetKulonszolgString()
        {
            var kulonszolgString = string.Join(",", _kuldemenyEntity.Kulonszolgaltatasok);
            return kulonszolgString;
        }

        /// <summary>
        /// Builds the services text shown in the grid. For example, the set {K_TEV, K_ORZ, K_UVT}
        /// with e-mail status 0 and the fee-raised flag on gives "TEV, UVT, UVSZ": K_ORZ is hidden,
        /// the K_ prefixes are stripped, and UVSZ comes last.
        /// </summary>
        public string GetSzolgaltatasokDisplayStr()
        {
            string reszletek = string.Empty;
            string temp = string.Empty;

            string sSzolg = GetKulonszolgString();
            if (!string.IsNullOrEmpty(sSzolg))
            {
                foreach (string item in sSzolg.Split(','))
                {
                    // These codes are left out of the display. The test is a substring test on the
                    // joined list, so any item that is a part of it is also hidden.
                    if (!"K_ORZ,K_EFF,K_EFC,K_IDA".Contains(item))
                    {
                        // Strips the two-character "K_" prefix, so "K_TEV" shows as "TEV".
                        temp    = item.Substring(2);
                        reszletek = string.IsNullOrEmpty(reszletek) ? temp : reszletek + ", " + temp;
                    }
                }
            }

            if (EmailStatusz > 0)
            {
                // CN_EM and UVSZ are pseudo-services shown when an e-mail is due and when cash on
                // delivery is raised by the fee. Import turns them back into flags in
                // KonvertImportKulonszolgToKulonSzolg.
                reszletek = string.IsNullOrEmpty(reszletek) ? "CN_EM" : reszletek + ", CN_EM";
            }

            if (IsFizDijalNoveltUv)
            {
                if (reszletek != "") reszletek += ", ";
                reszletek += "UVSZ";
            }
            return reszletek;
        }

        /// <summary>
        /// The upper-cased item is tested, but the original text is stored. An item such as "kh:PM"
        /// is filed under both "KH" and ":", because each key is tried in turn.
        /// </summary>
        private void HozzaadHaVan(ref Dictionary<string, string> colksz, string item, string kulcs)
        {
            // Only the first item that matches a key is kept; later duplicates are ignored.
            if (item.ToUpper().Contains(kulcs) && !colksz.ContainsKey(kulcs))
            {
                colksz.Add(kulcs, item);
            }
        }

        /// <summary>
        /// Converts a user-typed comma list into K_ codes. Aliases are mapped first: UV→UVT,
        /// POR→BER, TV→TEV, SK→SKZ. Unknown or empty items are dropped and set autoJavitas. ORZ,
        /// KH, SZK, UVSZ, CN_EM, IA_ and anything with ':' are not services and go to a side table
        /// instead.
        /// </summary>
        private string KonvertImportKulonszolgToKulonSzolg(string szolgaltatasok,ref bool autoJavitas)
        {
            string kulonszolg = string.Empty;
            Dictionary<string, string> ColKulonSzolg = new Dictionary<string, string>();
            if (!string.IsNullOrEmpty(szolgaltatasok))
            {
                string ksz;
                // Traced example: "tv,,uv,XYZ,KH:PM". tv and uv become K_TEV and K_UVT, the empty
                // item and XYZ set autoJavitas, and KH:PM goes to the side table. The result is
                // "K_TEV,K_UVT", and KezbHely becomes "PM".
                foreach (string sitem in szolgaltatasok.Split(','))
                {
                    if (string.IsNullOrWhiteSpace(sitem))
                    {
                        autoJavitas = true;
                        continue;
                    }

                    ksz = sitem;
                    // An alias must match the whole item, ignoring case: "uv" becomes "UVT", but
                    // "uvx" stays as typed.
                    switch (ksz.ToUpper())
                    {
                        case "UV":
                            ksz = "UVT";
                            break;
                        case "POR":
                            ksz = "BER";
                            break;
                        case "TV":
                            ksz = "TEV";
                            break;
                        case "SK":
                            ksz = "SKZ";
                            break;
                    }

                    if (!ksz.ToUpper().Contains("ORZ") && 
                        !ksz.ToUpper().Contains("KH") && 
                        !ksz.ToUpper().Contains("SZK") && 
                        !ksz.ToUpper().Contains("UVSZ") && 
                        !ksz.ToUpper().Contains("CN_EM") &&
                        !ksz.ToUpper().Contains("IA_") && // *** feladojegyzek
                        !ksz.ToUpper().Contains(":")) // *** hibakimenet + autojavitas
                    {
                        // Substring test against the allowed list, so a fragment such as "LA" or
                        // "R,L" would also pass and come out as "K_LA". Each kept code is
                        // upper-cased and prefixed with "K_"; for example "tv,uv" gives
                        // "K_TEV,K_UVT".
                        if ("ALA,BER,DU,SZO,ENY,ESZ,IDO,MSZ,SKZ,TER,TEV,TOR,UVT,ZSK,EKE,AAT,AAA,DOK,TEP,RLC,PSZ,LEH,INV,FNK,EXT,KNY,HUL,POT,VER,VNY,LEZ".Contains(ksz.ToUpper()))
                        {
                            // VNY is dropped for a Schengen destination and counted as an
                            // automatic correction, not an error.
                            if (CimzettOrszagShengeni && ksz.ToUpper() == "VNY")
                            {
                                autoJavitas = true;
                                continue;
                            }

                            kulonszolg = string.IsNullOrEmpty(kulonszolg) ? "K_" + ksz.ToUpper() : kulonszolg + "," + "K_" + ksz.ToUpper();
                        }
                        else
                        {
                            autoJavitas = true;//nincs ergo figyelmeztetes
                        }
                    }
                    else
                    {
                        HozzaadHaVan(ref ColKulonSzolg, ksz, "ORZ");
                        HozzaadHaVan(ref ColKulonSzolg, ksz, "KH");
                        HozzaadHaVan(ref ColKulonSzolg, ksz, "SZK");
                        HozzaadHaVan(ref ColKulonSzolg, ksz, "UVSZ");
                        HozzaadHaVan(ref ColKulonSzolg, ksz, "CN_EM");
                        HozzaadHaVan(ref ColKulonSzolg, ksz, ":");
                        HozzaadHaVan(ref ColKulonSzolg, ksz, "IA_");
                    }
                }

                if (ColKulonSzolg.ContainsKey("KH"))
                {
                    // The delivery place is the part after the first three characters of the KH
                    // item; for example "KH:PM" gives "PM".
                    KezbHely = ColKulonSzolg["KH"].Substring(3);
                }

                // These side items only switch flags on. A row without UVSZ or CN_EM leaves
                // IsFizDijalNoveltUv and EmailStatusz as they were. Setting EmailStatusz may raise
                // PropertyChanged for CimiratStatusz.
                if (ColKulonSzolg.ContainsKey("UVSZ"))
                {
                    IsFizDijalNoveltUv = true;
                }

                if (ColKulonSzolg.ContainsKey("CN_EM"))
                {
                    EmailStatusz = CimiratEmailStatus.Jelolve;
                }
            }
            return kulonszolg;
        }

        private decimal stringTodecimal(string szam)
        {
            decimal rez;
            rez = 0;
            if (!string.IsNullOrEmpty(szam))
            {
                if (!decimal.TryParse(szam, out rez))
                {
                    rez = 0;
                }
            }

            return rez;
        }

        /// <summary>
        /// Returns 0 when IsDouble rejects the text; otherwise returns the value from GetDouble.
        /// </summary>
        private double stringTodouble(string szam)
        {
            if (!szam.IsDouble())
            {
                return 0;
            }

            return szam.GetDouble();
        }

        /// <summary>
        /// Parses in the current culture: "12" gives 12, while "1.5", "abc" and the empty string
        /// give 0.
        /// </summary>
        private int stringToint(string szam)
        {
            int rez = 0;
            if (!string.IsNullOrEmpty(szam))
            {
                if (!int.TryParse(szam, out rez))
                {
                    rez = 0;
                }
            }

            return rez;
        }

        /// <summary>
        /// Writes one shipment into an export row with the same column names the importers read
        /// back. Category 999 is written as "999,explanation" and print/pack only for EMS.
        /// </summary>
        public void FillExportDataRow(ref DataRow dr, int iInd)
        {
            // The row's table must already have every column named here; the DataRow indexer
            // throws ArgumentException for an unknown column name. sorszam is the position the
            // caller passes in, not the Sorszam property.
            dr["sorszam"]                = iInd.ToString();
            dr["partnerkod"]             = Partnerkod;
            dr["nev"]                    = CimzettNev;
            dr["szervezet"]              = CimzettSzervezet;
            dr["orszag"]                 = CimzettOrszag;
            dr["cimzett_cim"]            = CimzettCim;
            dr["iranyitoszam"]           = CimzettIranyitoszam;
            dr["telepules"]              = CimzettTelepules;
            dr["email"]                  = CimzettEmail;
            dr["telefon"]                = Telefonszam;
            dr["fax"]                    = CimzettFax;
            dr["ugyfeladat1"]            = UgyfelAdat1;
            dr["ugyfeladat2"]            = UgyfelAdat2;
            dr["kuldtip"]                = KuldemenyTipusMegnevezes;
            // Amounts are written with the default decimal ToString of the current culture, and
            // the imports read them back through stringTodouble.
            dr["tomeg"]                  = Tomeg.ToString();
            dr["alapdij"]                = AlapDij.ToString();
            dr["erteknyilvanitas"]       = Ertek.ToString();
            dr["arufizetes"]             = Utanvetel.ToString();
            // Services are written without the K_ prefix and include the UVSZ and CN_EM
            // pseudo-codes, which the import converter turns back into flags.
            dr["kulonszolgaltatasok"]    = GetSzolgaltatasokExportStr;
            // Service fees are always exported as 0, and the copy count is left empty.
            dr["szolgaltatasok_dij"]     = 0;
            dr["ragszam"]                = Azonosito;
            dr["jegyzeknev"]             = Feladojegyzek.Nev;
            dr["megjegyzes"]             = Megjegyzes;
            // The three undeliverability fields are written as raw numbers and text, matching the
            // stringToint reads in FillEntityfromImportDataRow.
            dr["kezbesithetetlenseg_rendelkezes"] = KezbesithetetlensegRendelkezes;
            dr["kezbesithetetlenseg_rendelkezes_parameter"] = KezbesithetetlensegRendelkezesParameter;
            dr["kezbesithetetlenseg_rendelkezes_szallmod"] = KezbesithetetlensegRendelkezesSzallitasiMod;
            dr["masolatok_szama"]        = "";
            dr["vam_ertek"]              = Vamertek.ToString();
            dr["valutanem"]              = Valutanem;
            dr["expengedelyszam"]        = ExportEngedelyszam;

            string Kuldemenykategoria = "";
            switch (KuldemenyKategoria)
            {
                case 999:
                    Kuldemenykategoria = "999," + KuldemenyKategoriaMagyarazat;
                    break;
                case 31:
                    Kuldemenykategoria = "31";
                    break;
                case 91:
                    Kuldemenykategoria = "91";
                    break;
                case 32:
                    Kuldemenykategoria = "32";
                    break;
                case 21:
                    Kuldemenykategoria = "21";
                    break;
                case 11:
                    Kuldemenykategoria = "11";
                    break;
                // Any other category, 0 included, leaves the aru_tartalom cell empty.
                default:
                    break;
            }
            dr["aru_tartalom"] = Kuldemenykategoria;

            // Tests the short type name, so only A_13_EMS exports a print_pack value.
            if (KuldemenyTipusMegnevezes == "EMS")
            {
                dr["print_pack"] = EMSPrintPakk.ToString();
            }
            else
            {
                dr["print_pack"] = "";
            }
        }

        /// <summary>
        /// For example, "ab\tcd" comes back as "abcd" with javitva set to true. Text without
        /// control characters is returned equal and leaves the flag alone.
        /// </summary>
        public static string RemoveControlChars(string sIn,ref bool javitva)
        {
            // Strips every control character; javitva is only ever set to true here, so several
            // calls collect a single "something was fixed" flag.
            string res = new string(sIn.Where(c => !char.IsControl(c)).ToArray());
            if (res!= sIn)
            {
                javitva = true;
            }
            return res;
        }

        /// <summary>
        /// Reads one row in the layout that FillExportDataRow writes. autojavitas is reset to false
        /// first, then raised by any cleanup or dropped value, so afterwards it tells whether this
        /// row needed automatic corrections. DBNull cells become empty strings through ToString.
        /// </summary>
        public void FillEntityfromImportDataRow(DataRow dr, ref bool autojavitas)
        {
            autojavitas = false;
            _kuldemenyEntity.CimzettPartnerKod = RemoveControlChars(dr["partnerkod"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettNev = RemoveControlChars(dr["nev"].ToString(),ref autojavitas);
            _kuldemenyEntity.CimzettSzervezet = RemoveControlChars(dr["szervezet"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettOrszag = RemoveControlChars(dr["orszag"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettCim = RemoveControlChars(dr["cimzett_cim"].ToString(), ref autojavitas); // Cim
            _kuldemenyEntity.CimzettIrsz = RemoveControlChars(dr["iranyitoszam"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettTelepules = RemoveControlChars(dr["telepules"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettEmail = RemoveControlChars(dr["email"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettTelefon = RemoveControlChars(dr["telefon"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettFax = RemoveControlChars(dr["fax"].ToString(), ref autojavitas);
            _kuldemenyEntity.Ugyfeladat1 = RemoveControlChars(dr["ugyfeladat1"].ToString(), ref autojavitas);
            _kuldemenyEntity.Ugyfeladat2 = RemoveControlChars(dr["ugyfeladat2"].ToString(), ref autojavitas);
            _kuldemenyEntity.Alapszolgaltatas = "";
            // Unknown type codes leave the base service empty. The export name INVMPLES has no
            // import mapping.
            switch (RemoveControlChars(dr["kuldtip"].ToString(), ref autojavitas))
            {
                case "EUP":
                    _kuldemenyEntity.Alapszolgaltatas = "A_123_EUP";
                    break;
                case "EMS":
                    _kuldemenyEntity.Alapszolgaltatas = "A_13_EMS";
                    break;
                case "CSG":
                    _kuldemenyEntity.Alapszolgaltatas = "A_121_CSG";
                    break;
                case "ECS":
                    _kuldemenyEntity.Alapszolgaltatas = "A_122_ECS";
                    break;
                case "MPLES":
                    _kuldemenyEntity.Alapszolgaltatas = "A_125_HAR";
                    break;
            }

            // Numbers go through double and then decimal; text that does not parse, and empty
            // cells, become 0.
            _kuldemenyEntity.Suly = Convert.ToDecimal(stringTodouble(dr["tomeg"].ToString()));
            _kuldemenyEntity.EnyOsszeg = Convert.ToDecimal(stringTodouble(dr["erteknyilvanitas"].ToString()));
            // Spaces are removed first, so thousands groups written as "12 500" still parse.
            _kuldemenyEntity.UvOsszeg = Convert.ToDecimal(stringTodouble(dr["arufizetes"].ToString().Replace(" ", "")));
            // The currency lookup receives the imported country and the base-service code set just
            // above.
            _kuldemenyEntity.UtanvetelValutanem = Feladojegyzek.Megallapodas.GetUtanvetelValutanemByOrszag(_kuldemenyEntity.CimzettOrszag, _kuldemenyEntity.Alapszolgaltatas);
            // Kulonszolgaltatasok is set to null before and after the services string is written,
            // and then read once, so the set is rebuilt from the newly converted string and not
            // from stale values.
            _kuldemenyEntity.Kulonszolgaltatasok = null;
            _kuldemenyEntity.Szolgaltatasok = KonvertImportKulonszolgToKulonSzolg(dr["kulonszolgaltatasok"].ToString().Replace(" ", ""), ref autojavitas);
            _kuldemenyEntity.Kulonszolgaltatasok = null;
            // The discard read exists only for the rebuild side effect of the getter.
            _ = _kuldemenyEntity.Kulonszolgaltatasok;

            _kuldemenyEntity.Megjegyzes = RemoveControlChars(dr["megjegyzes"].ToString().Trim(), ref autojavitas);

            // The cell is trimmed before the Schengen test, so a cell of only spaces counts as
            // empty and is not reported as a correction.
            string aru_tartalom = RemoveControlChars(dr["aru_tartalom"].ToString().Trim(), ref autojavitas);

            // A Schengen destination takes no content category; a supplied value is dropped and
            // counted as an automatic correction.
            if (CimzettOrszagShengeni && !string.IsNullOrEmpty(aru_tartalom))
            {
                _kuldemenyEntity.KuldemenyKategoria = 0;
                autojavitas = true; // nem hibaértékű, csak javítás
            }
            else
            {
                if (!string.IsNullOrEmpty(aru_tartalom))
                {
                    int iKategoria;
                    // Only the part before the first comma is the code. "999,Books" stores 999
                    // with the explanation "Books"; other unknown codes leave the category
                    // unchanged.
                    if (int.TryParse(aru_tartalom.Split(',')[0], out iKategoria))
                    {
                        switch (iKategoria)
                        {
                            case 91:
                                _kuldemenyEntity.KuldemenyKategoria = 91;
                                break;
                            case 31:
                                _kuldemenyEntity.KuldemenyKategoria = 31;
                                break;
                            case 32:
                                _kuldemenyEntity.KuldemenyKategoria = 32;
                                break;
                            case 21:
                                _kuldemenyEntity.KuldemenyKategoria = 21;
                                break;
                            case 11:
                                _kuldemenyEntity.KuldemenyKategoria = 11;
                                break;
                            case 999:
                                _kuldemenyEntity.KuldemenyKategoria = 999;
                                if (aru_tartalom.Contains(","))
                                {
                                    _kuldemenyEntity.KuldemenyKategoriaMagyarazat = aru_tartalom.Split(',')[1];
                                }

                                break;
                        }
                    }
                }
            }

            // stringToint turns an empty or non-numeric cell into 0, the no-instruction value.
            _kuldemenyEntity.KezbesithetetlensegRendelkezes = stringToint(dr["kezbesithetetlenseg_rendelkezes"].ToString());
            _kuldemenyEntity.KezbesithetetlensegRendelkezesParameter = RemoveControlChars(dr["kezbesithetetlenseg_rendelkezes_parameter"].ToString(),ref autojavitas);
            _kuldemenyEntity.KezbesithetetlensegRendelkezesSzallitasiMod = stringToint(dr["kezbesithetetlenseg_rendelkezes_szallmod"].ToString());
            // Read like the weight: through double, and 0 when the cell is not a number.
            _kuldemenyEntity.Vamertek = Convert.ToDecimal(stringTodouble(dr["vam_ertek"].ToString()));
            _kuldemenyEntity.Valutanem = RemoveControlChars(dr["valutanem"].ToString().Trim(), ref autojavitas);

            if (CimzettOrszagShengeni)
            {
                // These tests read the entity values, not the row. Valutanem was just filled from
                // the row, and ExportEngedelyszam holds whatever the entity had before, so a new
                // entity clears both fields here.
                if (string.IsNullOrWhiteSpace(_kuldemenyEntity.ExportEngedelyszam) || string.IsNullOrWhiteSpace(_kuldemenyEntity.Valutanem))
                {
                    _kuldemenyEntity.ExportEngedelyszam = string.Empty;
                    _kuldemenyEntity.Valutanem = string.Empty;
                    autojavitas = true; // nem hibaértékű, csak javítás
                }
                else
                {
                    _kuldemenyEntity.ExportEngedelyszam = RemoveControlChars(dr["expengedelyszam"].ToString().Trim(), ref autojavitas);
                    _kuldemenyEntity.Valutanem = RemoveControlChars(dr["valutanem"].ToString().Trim(), ref autojavitas);
                }
            }
            else
            {
                _kuldemenyEntity.ExportEngedelyszam = RemoveControlChars(dr["expengedelyszam"].ToString().Trim(), ref autojavitas);
                _kuldemenyEntity.Valutanem = RemoveControlChars(dr["valutanem"].ToString().Trim(), ref autojavitas);
            }

            // An empty or non-numeric print_pack cell becomes 0, which PrintPackText shows as PACK
            // for EMS.
            _kuldemenyEntity.EMSPrintPakk = stringToint(dr["print_pack"].ToString());

            // Every imported row is bound to this manifest and gets home delivery ("HA").
            _kuldemenyEntity.Feladojegyzek = Feladojegyzek.Entity;
            _kuldemenyEntity.FeladojegyzekId = Feladojegyzek.Id;
            _kuldemenyEntity.KezbHely = "HA";
        }

        /// <summary>
        /// Reads the other row layout. Unlike FillEntityfromImportDataRow, it blanks the partner
        /// code, builds the street from three columns, and maps both MES and HAR to A_125_HAR. It
        /// also resets the category first and matches it on the exact cell text, and it resets the
        /// three undeliverability fields instead of reading them.
        /// </summary>
        public void FillEntityfromImportDataRow_WCIK(DataRow dr, ref bool autojavitas)
        {
            autojavitas = false;
            // szövegesként kell kezelni WCIK-ból exportlált importvisszatöltésnél:
            _kuldemenyEntity.CimzettPartnerKod = "";
            _kuldemenyEntity.CimzettNev = RemoveControlChars(dr["nev"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettSzervezet = RemoveControlChars(dr["szervezet"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettOrszag = RemoveControlChars(dr["orszag"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettIrsz = RemoveControlChars(dr["iranyitoszam"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettTelepules = RemoveControlChars(dr["telepules"].ToString(), ref autojavitas);
            string kozterulet = RemoveControlChars(dr["kozterulet"].ToString(), ref autojavitas).Trim();
            string kozteruletjelleg = RemoveControlChars(dr["kozterulet_jelleg"].ToString(), ref autojavitas).Trim();
            string hazszam = RemoveControlChars(dr["hazszam"].ToString(), ref autojavitas).Trim();
            // Street, street type and house number are joined with single spaces, skipping empty
            // parts; for example "Fő" + "utca" + "" gives "Fő utca".
            string cim = "";
            if (!string.IsNullOrEmpty(kozterulet))
            {
                cim = kozterulet;
            }
            if (!string.IsNullOrEmpty(kozteruletjelleg))
            {
                if (!string.IsNullOrEmpty(cim))
                {
                    cim += " ";
                }
                cim += kozteruletjelleg;
            }
            if (!string.IsNullOrEmpty(hazszam))
            {
                if (!string.IsNullOrEmpty(cim))
                {
                    cim += " ";
                }
                cim += hazszam;
            }
            _kuldemenyEntity.CimzettCim = cim;
            _kuldemenyEntity.CimzettEmail = RemoveControlChars(dr["email"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettTelefon = RemoveControlChars(dr["telefon"].ToString(), ref autojavitas);
            _kuldemenyEntity.CimzettFax = RemoveControlChars(dr["fax"].ToString(), ref autojavitas);
            _kuldemenyEntity.Ugyfeladat1 = RemoveControlChars(dr["ugyfeladat1"].ToString(), ref autojavitas);
            _kuldemenyEntity.Ugyfeladat2 = RemoveControlChars(dr["ugyfeladat2"].ToString(), ref autojavitas);

            _kuldemenyEntity.Alapszolgaltatas = "";
            // Here "MES" and "HAR" are the names for A_125_HAR; the MPLES name written by
            // FillExportDataRow is not among them.
            switch (RemoveControlChars(dr["kuldtip"].ToString(), ref autojavitas))
            {
                case "EMS":
                    _kuldemenyEntity.Alapszolgaltatas = "A_13_EMS";
                    break;
                case "EUP":
                    _kuldemenyEntity.Alapszolgaltatas = "A_123_EUP";
                    break;
                case "CSG":
                    _kuldemenyEntity.Alapszolgaltatas = "A_121_CSG";
                    break;
                case "ECS":
                    _kuldemenyEntity.Alapszolgaltatas = "A_122_ECS";
                    break;
                case "MES":
                    _kuldemenyEntity.Alapszolgaltatas = "A_125_HAR";
                    break;
                case "HAR":
                    _kuldemenyEntity.Alapszolgaltatas = "A_125_HAR";
                    break;
            }

            _kuldemenyEntity.Suly = Convert.ToDecimal(stringTodouble(dr["tomeg"].ToString()));
            _kuldemenyEntity.EnyOsszeg = Convert.ToDecimal(stringTodouble(dr["erteknyilvanitas"].ToString()));
            _kuldemenyEntity.UvOsszeg = Convert.ToDecimal(stringTodouble(dr["arufizetes"].ToString().Replace(" ", "")));
            _kuldemenyEntity.UtanvetelValutanem = Feladojegyzek.Megallapodas.GetUtanvetelValutanemByOrszag(_kuldemenyEntity.CimzettOrszag, _kuldemenyEntity.Alapszolgaltatas);
            _kuldemenyEntity.Kulonszolgaltatasok = null;
            _kuldemenyEntity.Szolgaltatasok = KonvertImportKulonszolgToKulonSzolg(dr["kulonszolgaltatasok"].ToString().Replace(" ", ""), ref autojavitas);
            _kuldemenyEntity.Kulonszolgaltatasok = null;
            _ = _kuldemenyEntity.Kulonszolgaltatasok;

            _kuldemenyEntity.Megjegyzes = RemoveControlChars(dr["megjegyzes"].ToString().Trim(), ref autojavitas);

            _kuldemenyEntity.Vamertek = Convert.ToDecimal(stringTodouble(dr["vam_ertek"].ToString()));

            // Unlike the other import, Valutanem has not been read from the row before this test,
            // so both tests look at values the entity already had. On a blank entity from
            // GetUjKuldemeny both are unset, and the clearing branch runs.
            if (CimzettOrszagShengeni)
            {
                if (string.IsNullOrWhiteSpace(_kuldemenyEntity.ExportEngedelyszam) || string.IsNullOrWhiteSpace(_kuldemenyEntity.Valutanem))
                {
                    _kuldemenyEntity.ExportEngedelyszam = string.Empty;
                    _kuldemenyEntity.Valutanem = string.Empty;
                    autojavitas = true; // nem hibaértékű, csak javítás
                }
                else
                {
                    _kuldemenyEntity.ExportEngedelyszam = RemoveControlChars(dr["expengedelyszam"].ToString().Trim(), ref autojavitas);
                    _kuldemenyEntity.Valutanem = RemoveControlChars(dr["valutanem"].ToString().Trim(), ref autojavitas);
                }
            }
            else
            {
                _kuldemenyEntity.ExportEngedelyszam = RemoveControlChars(dr["expengedelyszam"].ToString().Trim(), ref autojavitas);
                _kuldemenyEntity.Valutanem = RemoveControlChars(dr["valutanem"].ToString().Trim(), ref autojavitas);
            }


            string aru_tartalom = RemoveControlChars(dr["aru_tartalom"].ToString().Trim(), ref autojavitas);

            // The category is reset first, so a rejected or missing value ends up as 0 and not the
            // previous one.
            _kuldemenyEntity.KuldemenyKategoria = 0;
            _kuldemenyEntity.KuldemenyKategoriaMagyarazat = "";
            if (CimzettOrszagShengeni && !string.IsNullOrEmpty(aru_tartalom))
            {
                autojavitas = true; // nem hibaértékű, csak javítás
            }
            else
            {
                if (!string.IsNullOrEmpty(aru_tartalom))
                {
                    // Exact text match: "031" or "31,x" matches no case and falls to the default
                    // branch. There it is ignored unless it starts with "999" and is longer than
                    // four characters.
                    switch (aru_tartalom)
                    {
                        case "31":
                            _kuldemenyEntity.KuldemenyKategoria = 31;
                            break;
                        case "91":
                            _kuldemenyEntity.KuldemenyKategoria = 91;
                            break;
                        case "32":
                            _kuldemenyEntity.KuldemenyKategoria = 32;
                            break;
                        case "21":
                            _kuldemenyEntity.KuldemenyKategoria = 21;
                            break;
                        case "11":
                            _kuldemenyEntity.KuldemenyKategoria = 11;
                            break;
                        default:
                            // The other category form here is "999" followed by one separator
                            // character and the text. "999;Books" gives 999 with "Books"; "999"
                            // alone or "999,X" with fewer than five characters is ignored.
                            if (aru_tartalom.Length > 4)
                            {
                                if (aru_tartalom.Substring(0, 3) == "999")
                                {
                                    _kuldemenyEntity.KuldemenyKategoria = 999;
                                    _kuldemenyEntity.KuldemenyKategoriaMagyarazat = aru_tartalom.Substring(4);
                                }
                            }
                            break;
                    }
                }
            }

            // This format carries no undeliverability instruction, so all three fields are reset
            // to their defaults.
            _kuldemenyEntity.KezbesithetetlensegRendelkezes = 0;
            _kuldemenyEntity.KezbesithetetlensegRendelkezesParameter = "";
            _kuldemenyEntity.KezbesithetetlensegRendelkezesSzallitasiMod = 0;
            _kuldemenyEntity.EMSPrintPakk = stringToint(dr["print_pack"].ToString());

            _kuldemenyEntity.Feladojegyzek   = Feladojegyzek.Entity;
            _kuldemenyEntity.FeladojegyzekId = Feladojegyzek.Id;
            _kuldemenyEntity.KezbHely        = "HA";
        }


        #region INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged for the given name; with no subscriber nothing happens.
        /// </summary>
        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this,
                    new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion

        #region MvvmValidation stuff
        /// <summary>
        /// A content category is required only outside Schengen and only for the CSG, ECS, EUP and
        /// EMS base services.
        /// </summary>
        public static bool KuldemenyKategoriaErtelmezett(string kuldemenyTipus, bool schengeni)
        {
            if (!schengeni)
            {
                if ((kuldemenyTipus == "A_121_CSG") || (kuldemenyTipus == "A_122_ECS") || (kuldemenyTipus == "A_123_EUP") || (kuldemenyTipus == "A_13_EMS"))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns an empty string when no category is required. Otherwise 11, 21, 31, 32, 91 and
        /// 999 pass, and anything else, for example the default 0, returns the required-category
        /// message.
        /// </summary>
        public static string KuldemenyKategoriaEllenorzes(string kuldemenyTipus, int kuldemenyKategoria, bool schengeni)
        {
            string retValue = "";
            if (!KuldemenyKategoriaErtelmezett(kuldemenyTipus, schengeni))
            {
                return "";
            }

            switch (kuldemenyKategoria)
            {
                case 11:
                    break;
                case 21:
                    break;
                case 31:
                    break;
                case 32:
                    break;
                case 91:
                    break;
                case 999:
                    break;
                default:
                    retValue = ErrorMessageProvider.GetErrorMessages().KuldemenyKategoriaMegadasaKotelezo;
                    break;
            }

            return retValue;
        }

        /// <summary>
        /// Checks only category 999, and only where a category is required. For example, EUP
        /// outside Schengen with 999 and a 46-character explanation gets the 45-character message.
        /// </summary>
        public static string KuldemenyKategoriaMagyarazatEllenorzes(string kuldemenyTipus, int kuldemenyKategoria, string kuldemenyKategoriaMagyarazat, bool schengeni)
        {
            string retValue = "";
            if (!KuldemenyKategoriaErtelmezett(kuldemenyTipus, schengeni))
            {
                return "";
            }

            if (kuldemenyKategoria == 999)
            {
                // Category 999 needs an explanation of 1–45 characters; other categories ignore
                // it.
                if (kuldemenyKategoriaMagyarazat == "")
                {
                    retValue = ErrorMessageProvider.GetErrorMessages().KuldemenyKategoriaMagyarazatMegadasaKotelezo;
                }
                else if (kuldemenyKategoriaMagyarazat.Length > 45)
                {
                    retValue = ErrorMessageProvider.GetErrorMessages().KuldemenyKategoriaMagyarazatMaximum45KarakterLehet;
                }
            }

            return retValue;
        }

        /// <summary>
        /// Inside Schengen every value passes, the empty string included. Outside it the comparison
        /// is case-sensitive, so "eur" is rejected.
        /// </summary>
        public static string ValutanemEllenorzes(string valutanem, bool schengeni)
        {
            string res = "";
            if (!schengeni)
            {
                // Outside Schengen only HUF, EUR and USD are accepted, and the empty value gets
                // the same message.
                if (valutanem == "")
                {
                    res = ErrorMessageProvider.GetErrorMessages().AValutanemMegadasaKotelezo;
                }
                else if ((valutanem != "HUF") && (valutanem != "EUR") && (valutanem != "USD"))
                {
                    res = ErrorMessageProvider.GetErrorMessages().AValutanemMegadasaKotelezo;
                }
            }

            return res;
        }

        /// <summary>
        /// Returns the first failure in this order: empty text, text that does not parse in the
        /// invariant culture, a negative value, no customs items, then a sum mismatch. Inside
        /// Schengen it returns an empty string at once. For example, Vamertek 100 with items worth
        /// 40 and 50 returns the mismatch message; on import it sets Vamertek to 90 and returns the
        /// info message.
        /// </summary>
        public static string VamertekEllenorzes(NemzetkoziKuldemeny nemzetkoziKuldemeny, string vamertek, ObservableCollection<NemzetkoziKuldemenyVamadat> vamadatok, bool isImport)
        {
            if (!nemzetkoziKuldemeny.CimzettOrszagShengeni)
            {
                if (string.IsNullOrEmpty(vamertek))
                {
                    return ErrorMessageProvider.GetErrorMessages().AVamertekMegadasaKotelezo;
                }

                decimal vamErtek;
                if (!decimal.TryParse(vamertek, NumberStyles.Number, CultureInfo.InvariantCulture, out vamErtek)) return ErrorMessageProvider.GetErrorMessages().AVamertekNemMegfelelo;

                // Zero is accepted; only a negative value is rejected.
                if (vamErtek < 0) return ErrorMessageProvider.GetErrorMessages().AVamertekNemMegfelelo;

                if (vamadatok == null) return ErrorMessageProvider.GetErrorMessages().MinimumEgyVamadatRogziteseKotelezo;

                if (vamadatok.Count == 0)
                {
                    return ErrorMessageProvider.GetErrorMessages().MinimumEgyVamadatRogziteseKotelezo;
                }

                decimal vamadatokOsszerteke;
                vamadatokOsszerteke = 0;
                foreach (NemzetkoziKuldemenyVamadat vamadat in vamadatok)
                {
                    vamadatokOsszerteke += vamadat.AruErtek;
                }

                // The declared customs value must equal the sum of the item values exactly. On
                // import it is overwritten with the sum and an info message is returned; because
                // it is not empty, the import wrappers still mark the row as failed.
                if (vamErtek != vamadatokOsszerteke)
                {
                    if (isImport)
                    {
                        nemzetkoziKuldemeny.Vamertek = vamadatokOsszerteke;
                        string modositasraKeruloInfo = ErrorMessageProvider.GetErrorMessages().ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre;
                        // Each info message is stored only once per shipment, keyed by name.
                        if (!nemzetkoziKuldemeny.InfoMessages.ContainsKey("VamInfoMessage"))
                        {
                            nemzetkoziKuldemeny.InfoMessages.Add("VamInfoMessage", modositasraKeruloInfo);
                        }

                        return modositasraKeruloInfo;
                    }

                    return ErrorMessageProvider.GetErrorMessages().ARogzitettVamadatokErtekeNemEgyenloAMegadottVamertek;
                }
            }

            return "";
        }

        /// <summary>
        /// These overloads only ever set ImportStatusz to "FALSE" and none of them resets it, so a
        /// row stays failed once any check has failed.
        /// </summary>
        public static void KuldemenyKategoriaEllenorzes(NemzetkoziKuldemeny importKuldemeny)
        {
            string newErr = KuldemenyKategoriaEllenorzes(importKuldemeny.Alapszolgaltatas, importKuldemeny.KuldemenyKategoria, importKuldemeny.CimzettOrszagShengeni);
            if (newErr != "")
            {
                // Messages are appended with "; " and the row is marked "FALSE"; the earlier
                // messages are kept.
                importKuldemeny.ImportHibauzenet = importKuldemeny.ImportHibauzenet + (string.IsNullOrEmpty(importKuldemeny.ImportHibauzenet) ? "" : "; ") + newErr;
                importKuldemeny.ImportStatusz = "FALSE";
            }
        }

        public static void KuldemenyKategoriaMagyarazatEllenorzes(NemzetkoziKuldemeny importKuldemeny)
        {
            string newErr = KuldemenyKategoriaMagyarazatEllenorzes(importKuldemeny.Alapszolgaltatas, importKuldemeny.KuldemenyKategoria, importKuldemeny.KuldemenyKategoriaMagyarazat, importKuldemeny.CimzettOrszagShengeni);
            if (newErr != "")
            {
                importKuldemeny.ImportHibauzenet = importKuldemeny.ImportHibauzenet + (string.IsNullOrEmpty(importKuldemeny.ImportHibauzenet) ? "" : "; ") + newErr;
                importKuldemeny.ImportStatusz = "FALSE";
            }
        }

        public static void ValutanemEllenorzes(NemzetkoziKuldemeny importKuldemeny)
        {
            string newErr = ValutanemEllenorzes(importKuldemeny.Valutanem, importKuldemeny.CimzettOrszagShengeni);
            if (newErr != "")
            {
                importKuldemeny.ImportHibauzenet = importKuldemeny.ImportHibauzenet + (string.IsNullOrEmpty(importKuldemeny.ImportHibauzenet) ? "" : "; ") + newErr;
                importKuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// Builds fresh wrappers from the entity's customs items instead of using the observable
        /// list. Vamertek is formatted in the invariant culture so that the string check parses it
        /// back with the same decimal separator.
        /// </summary>
        public static void VamertekEllenorzes(NemzetkoziKuldemeny importKuldemeny)
        {
            ObservableCollection<NemzetkoziKuldemenyVamadat> vamadatok = new ObservableCollection<NemzetkoziKuldemenyVamadat>();
            foreach (NemzetkoziKuldemenyVamadatEntity entity in importKuldemeny.GetEntity().Vamadatok)
            {
                vamadatok.Add(new NemzetkoziKuldemenyVamadat(entity));
            }

            string newErr = VamertekEllenorzes(importKuldemeny, importKuldemeny.Vamertek.ToString(CultureInfo.InvariantCulture), vamadatok, true);
            if (newErr != "")
            {
                importKuldemeny.ImportHibauzenet = importKuldemeny.ImportHibauzenet + (string.IsNullOrEmpty(importKuldemeny.ImportHibauzenet) ? "" : "; ") + newErr;
                importKuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// For example, ECS with code 5 returns the required-instruction message, while EUP with
        /// code 5 returns an empty string because the check does not apply.
        /// </summary>
        public static string KezbesithetetlensegRendelkezesEllenorzes(string kuldemenyTipus, int kezbesithetetlensegRendelkezes)
        {
            string retValue = "";
            // Undeliverability instructions are checked only for ECS and CSG; codes 0–4 are valid.
            if ((kuldemenyTipus != "A_122_ECS") && (kuldemenyTipus != "A_121_CSG"))
            {
                return "";
            }

            switch (kezbesithetetlensegRendelkezes)
            {
                case 0:
                    break;
                case 1:
                    break;
                case 2:
                    break;
                case 3:
                    break;
                case 4:
                    break;
                default:
                    retValue = ErrorMessageProvider.GetErrorMessages().KezbesithetetlensegRendelkezesMegadasaKotelezo;
                    break;
            }

            return retValue;
        }

        /// <summary>
        /// For instruction 1, "14" passes, "0" gets the 1-to-99 message and "x" the not-a-number
        /// message. Instruction 2 with an empty parameter gets the address-required message.
        /// Instructions 0, 3 and 4 ignore the parameter.
        /// </summary>
        public static string KezbesithetetlensegRendelkezesParameterEllenorzes(string kuldemenyTipus, int kezbesithetetlensegRendelkezes, string kezbesithetetlensegRendelkezesParameter)
        {
            // The parameter and shipping-mode checks stay silent when the instruction code itself
            // is invalid, so one bad code gives one message.
            if (KezbesithetetlensegRendelkezesEllenorzes(kuldemenyTipus, kezbesithetetlensegRendelkezes) != "")
            {
                return "";
            }

            if ((kuldemenyTipus != "A_122_ECS") && (kuldemenyTipus != "A_121_CSG"))
            {
                return "";
            }

            switch (kezbesithetetlensegRendelkezes)
            {
                case 0:
                    break;
                case 1:
                    if (kezbesithetetlensegRendelkezesParameter == "")
                    {
                        return ErrorMessageProvider.GetErrorMessages().KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamanakMegadasaKotelezo;
                    }

                    int ivalue;
                    if (!int.TryParse(kezbesithetetlensegRendelkezesParameter, out ivalue)) return ErrorMessageProvider.GetErrorMessages().KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamaNemMegfelelo;
                    // Instruction 1 needs a day count from 1 to 99; instruction 2 needs an address
                    // of 1–45 characters.
                    if ((ivalue < 1) || (ivalue > 99))
                    {
                        return ErrorMessageProvider.GetErrorMessages().KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzama1Es99KozeKellHogyEssen;
                    }

                    break;
                case 2:
                    if (kezbesithetetlensegRendelkezesParameter == "")
                    {
                        return ErrorMessageProvider.GetErrorMessages().KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimMegadasaKotelezo;
                    }

                    if (kezbesithetetlensegRendelkezesParameter.Length > 45)
                    {
                        return ErrorMessageProvider.GetErrorMessages().KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimHosszaMaximum45KarekterLehet;
                    }

                    break;
                case 3:
                    break;
                case 4:
                    break;
                default:
                    break;
            }

            return "";
        }

        public static string KezbesithetetlensegRendelkezesSzallitasiModEllenorzes(string kuldemenyTipus, int kezbesithetetlensegRendelkezes, int kezbesithetetlensegRendelkezesSzallitasiMod)
        {
            if (KezbesithetetlensegRendelkezesEllenorzes(kuldemenyTipus, kezbesithetetlensegRendelkezes) != "")
            {
                return "";
            }

            if ((kuldemenyTipus != "A_122_ECS") && (kuldemenyTipus != "A_121_CSG"))
            {
                return "";
            }

            switch (kezbesithetetlensegRendelkezes)
            {
                case 1:
                case 2:
                case 3:
                    // Instructions 1–3 accept shipping mode 0 or 1; 4 and 0 ignore it.
                    if (!((kezbesithetetlensegRendelkezesSzallitasiMod == 0) || (kezbesithetetlensegRendelkezesSzallitasiMod == 1)))
                    {
                        return ErrorMessageProvider.GetErrorMessages().KezbesithetetlensegRendelkezesSzallitasiModNemMegfelelo;
                    }

                    break;
            }

            return "";
        }

        /// <summary>
        /// The three undeliverability overloads follow the same append-and-fail pattern, each
        /// passing the shipment's Alapszolgaltatas.
        /// </summary>
        public static void KezbesithetetlensegRendelkezesEllenorzes(NemzetkoziKuldemeny importKuldemeny)
        {
            string newErr = KezbesithetetlensegRendelkezesEllenorzes(importKuldemeny.Alapszolgaltatas, importKuldemeny.KezbesithetetlensegRendelkezes);
            if (newErr != "")
            {
                importKuldemeny.ImportHibauzenet = importKuldemeny.ImportHibauzenet + (string.IsNullOrEmpty(importKuldemeny.ImportHibauzenet) ? "" : "; ") + newErr;
                importKuldemeny.ImportStatusz = "FALSE";
            }
        }

        public static void KezbesithetetlensegRendelkezesParameterEllenorzes(NemzetkoziKuldemeny importKuldemeny)
        {
            string newErr = KezbesithetetlensegRendelkezesParameterEllenorzes(importKuldemeny.Alapszolgaltatas, importKuldemeny.KezbesithetetlensegRendelkezes, importKuldemeny.KezbesithetetlensegRendelkezesParameter);
            if (newErr != "")
            {
                importKuldemeny.ImportHibauzenet = importKuldemeny.ImportHibauzenet + (string.IsNullOrEmpty(importKuldemeny.ImportHibauzenet) ? "" : "; ") + newErr;
                importKuldemeny.ImportStatusz = "FALSE";
            }
        }

        public static void KezbesithetetlensegRendelkezesSzallitasiModEllenorzes(NemzetkoziKuldemeny importKuldemeny)
        {
            string newErr = KezbesithetetlensegRendelkezesSzallitasiModEllenorzes(importKuldemeny.Alapszolgaltatas, importKuldemeny.KezbesithetetlensegRendelkezes, importKuldemeny.KezbesithetetlensegRendelkezesSzallitasiMod);
            if (newErr != "")
            {
                importKuldemeny.ImportHibauzenet = importKuldemeny.ImportHibauzenet + (string.IsNullOrEmpty(importKuldemeny.ImportHibauzenet) ? "" : "; ") + newErr;
                importKuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// Passes the new type to the wizard, then recalculates the cash-on-delivery currency from
        /// the recipient country and Tipus. Before LoadDijszamitas the whole call, currency
        /// included, does nothing.
        /// </summary>
        public void SetKuldemenyTipus(clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus kuldemenyTipus)
        {
            if (_isBriteviaLoaded)
            {
                _briteviaVarazslo.SetKuldemenyTipus(kuldemenyTipus, null);
                UtanvetelValutanem = Feladojegyzek.Megallapodas.GetUtanvetelValutanemByOrszag(_kuldemenyEntity.CimzettOrszag, _kuldemenyEntity.Tipus);
            }
        }

        /// <summary>
        /// Returns Azonosito unchanged, which is empty when the identifier is null.
        /// </summary>
        public string GetTagoltAzonosito()
        {
            return Azonosito;
        }

        /// <summary>
        /// Writes one customs item. sorszam is the caller's index, and the item values are assigned
        /// as they are, without the ToString formatting used for the shipment row.
        /// </summary>
        public void FillVamadatokExportDataRow(ref DataRow dr, int iInd, NemzetkoziKuldemenyVamadat Vamadat)
        {
            dr["sorszam"]                 = iInd.ToString();
            dr["aru_nev"]                 = Vamadat.AruMegnevezes;
            dr["aru_suly"]                = Vamadat.NettoTomegMennyisegiEgyseg;
            dr["aru_db"]                  = Vamadat.AruMennyiseg;
            dr["aru_ertek"]               = Vamadat.AruErtek;
            dr["vam_tarifakod"]           = Vamadat.VamTarifakod;
            dr["aru_orszag"]              = Vamadat.SzarmazasiOrszag;
            dr["aru_mennyisegi_egyseg"]   = Vamadat.AruMennyisegEgysege;
        }
        /// <summary>
        /// Writes one accompanying document in the same way, with the caller's index as sorszam.
        /// </summary>
        public void FillDokumentumExportDataRow(ref DataRow dr, int iInd, NemzetkoziKuldemenyDokumentum Dokumentum)
        {
            dr["sorszam"]                   = iInd.ToString();
            dr["dokumentum_azonositoszam"]  = Dokumentum.DokumentumAzonositoSzam;
            dr["dokumentum_tipus"]          = Dokumentum.DokumentumTipus;
            dr["nyomtatvany_szam"]          = Dokumentum.NyomtatvanySzam;
        }

        /// <summary>
        /// A zero declared value returns 0 without reading the global parameter. Otherwise the
        /// value is divided by the decoded parameter; for example, a declared value of 20000 and a
        /// decoded parameter of 400 give 50.
        /// </summary>
        public decimal ErtekNyilvanitasDTS()
        {
            if (Ertek == 0)
            {
                return 0;
            }

            //Ha ENY akkor kell a dts
            string s2 = "K_ENY";
            string s3 = "";
            string s4 = "DTS_arfoly";
            bool iE = false;
            string szolgParam = clsPBFGlobal.GetSzolgParam(ref s2, ref s3, ref s4);
            if (szolgParam == "")
            {
                return 0;
            }

            // The declared value is divided by the rate parameter for K_ENY; with no parameter the
            // result is 0 instead of a division error.
            return Ertek / clsPOBCoder.decodeDecimal(szolgParam, ref iE);
        }

        #endregion

        /// <summary>
        /// Reports only the first invalid document; the customs-item check below does the same.
        /// </summary>
        internal void DokumentumokEllenorzese()
        {
            string newErr = "";
            if (_kuldemenyEntity != null && _kuldemenyEntity.Dokumentumok != null)
            {
                foreach (var dok in _kuldemenyEntity.Dokumentumok)
                {
                    newErr = NemzetkoziKuldemenyDokumentum.Adatellenorzes(dok);
                    if (newErr != "")
                    {
                        break;
                    }
                }
            }
            if (newErr != "")
            {
                ImportHibauzenet = ImportHibauzenet + (string.IsNullOrEmpty(ImportHibauzenet) ? "" : "; ") + newErr;
                ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// Passes the shipment's category to each item check, so the same item can pass or fail
        /// depending on the category. Only the first failing item is reported.
        /// </summary>
        internal void VamadatokEllenorzese()
        {
            string newErr = "";
            if (_kuldemenyEntity != null && _kuldemenyEntity.Vamadatok != null)
            {
                foreach (var vam in _kuldemenyEntity.Vamadatok)
                {
                    newErr = NemzetkoziKuldemenyVamadat.Adatellenorzes(vam, _kuldemenyEntity.KuldemenyKategoria);
                    if (newErr != "")
                    {
                        break;
                    }
                }
            }

            if (newErr != "")
            {
                ImportHibauzenet = ImportHibauzenet + (string.IsNullOrEmpty(ImportHibauzenet) ? "" : "; ") + newErr;
                ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// The three status enums mirror ints stored on the entity; KuldemenyStatusText and
        /// TertivevenyStatusText switch on the same numbers.
        /// </summary>
        public enum TertivevenyNyomtatasiStatus
        {
            NincsNyomtatva = 0,
            Nyomtatva = 1,
            UjraNyomtatando = 2
        }

        public enum CimiratNyomtatasiStatus
        {
            NincsNyomtatva = 0,
            Nyomtatva = 1,
            UjraNyomtatando = 2
        }

        /// <summary>
        /// Jelolve (1) is what an imported CN_EM item sets, and any value above 0 makes the
        /// services text show CN_EM.
        /// </summary>
        public enum CimiratEmailStatus
        {
            Nincs = 0,
            Jelolve = 1,
            Folyamatban = 2,
            Elkuldve = 3,
            Sikertelen = 4
        }
        /// <summary>
        /// True only for CSG and ECS, judged by Tipus. The display names above use it, while the
        /// undeliverability checks test the Alapszolgaltatas code they are given.
        /// </summary>
        public bool KezbesithetetlensegRendelkezesErtelmezett
        {
            get
            {
                if (Tipus == "A_121_CSG")
                {
                    return true;
                }

                if (Tipus == "A_122_ECS")
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Width of the parameter field: narrow for the day count (1), wide for the address (2),
        /// hidden otherwise.
        /// </summary>
        public object KezbesithetetlensegRendelkezesParameterWidth
        {
            get
            {
                switch (KezbesithetetlensegRendelkezes)
                {
                    case 1:
                        return 20;
                    case 2:
                        return 200;
                    default:
                        return 0;
                }
            }
        }

        /// <summary>
        /// Right-aligns the day count of instruction 1 and left-aligns everything else.
        /// </summary>
        public System.Windows.HorizontalAlignment NemzetkoziKuldemenyToKezbesithetetlensegRendelkezesParameterHorizontalAlignment
        {
            get
            {
                switch (KezbesithetetlensegRendelkezes)
                {
                    case 1:
                        return System.Windows.HorizontalAlignment.Right;
                    case 2:
                        return System.Windows.HorizontalAlignment.Left;
                    default:
                        return System.Windows.HorizontalAlignment.Left;
                }
            }
        }

        /// <summary>
        /// Checks in order: empty text for a non-inverse shipment, then text that IsInteger
        /// rejects, then the weight rule. The weight rule compares the stored Tomeg, not the text
        /// argument, with the summed net weights. For example, items of 300 and 200 against a Tomeg
        /// of 400: an import raises Tomeg to 500 and returns the info text, while otherwise the
        /// error text is returned.
        /// </summary>
        public static string TomegEllenorzes(NemzetkoziKuldemeny nemzetkoziKuldemeny, string tomeg, bool isImport)
        {
            string retValue = "";
            decimal aruSuly; aruSuly = 0;
            // An empty weight is allowed only for an inverse shipment, whose weight is forced to 0
            // during fee calculation.
            if (string.IsNullOrWhiteSpace(tomeg) && !nemzetkoziKuldemeny.IsInverz)
            {
                retValue = Lokalizacio.Instance.GetUIString("TOMEG_MEGADASA_KOTELEZO");
            }
            else if (!string.IsNullOrWhiteSpace(tomeg) && !tomeg.IsInteger())
            {
                retValue = Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1");
            }
            else if (nemzetkoziKuldemeny._kuldemenyEntity != null)
            {
                if (nemzetkoziKuldemeny._kuldemenyEntity.Vamadatok != null)
                {
                    foreach (NemzetkoziKuldemenyVamadatEntity vamadat in nemzetkoziKuldemeny._kuldemenyEntity.Vamadatok)
                    {
                        aruSuly += vamadat.NettoTomegMennyisegiEgyseg;
                    }
                }

                // The total weight must not be below the sum of the items' net weights. On import
                // it is raised to that sum; otherwise an error is returned.
                if (nemzetkoziKuldemeny.Tomeg < aruSuly)
                {
                    if (isImport)
                    {
                        nemzetkoziKuldemeny.Tomeg = aruSuly;
                        retValue = Lokalizacio.Instance.GetUIString("AVamadatokOsszesitettTomegeModositvaLettAzOssztomegre");
                        if (!nemzetkoziKuldemeny.InfoMessages.ContainsKey("TomegInfoMessage"))
                        {
                            nemzetkoziKuldemeny.InfoMessages.Add("TomegInfoMessage", retValue);
                        }

                        return retValue;
                    }

                    retValue = Lokalizacio.Instance.GetUIString("AVamadatokOsszesitettTomegeNemLehetNagyobbAKuldemenySulyanal");//Az összes vámadat összesített tömege nem lehet nagyobb a küldemény súlyánál!
                }
            }


            return retValue;
        }

        /// <summary>
        /// Opens a global database unit of work on every read, and import and validation read it
        /// many times per row. An unknown country counts as non-Schengen.
        /// </summary>
        public bool CimzettOrszagShengeni
        {
            get
            {
                sclsOrszag o;
                using (UnitOfWorkGlobalDb uofw = new UnitOfWorkGlobalDb())
                {
                    // The stored country code is compared with sOrszId by exact, case-sensitive
                    // string equality.
                    o = uofw.Alapadatok.ListsclsOrszagok().FirstOrDefault(o1 => o1.sOrszId == CimzettOrszag);
                }

                if (o == null)
                {
                    return false;
                }

                return o.bShengeni;
            }
        }
    }
}
