/*
 * Drives one international sender or recipient form: the partner fields, a name search and a code
 * search against the partner register, the delivery mode, the stored address list and the editable
 * address. Typing starts a 500 ms DispatcherTimer, and its tick queries
 * NemzetkoziPartnerAdatokManager, then fills a result list or loads a partner. Loading a partner
 * goes through SetPartnerEsCimadat, which mutes change events while it fills fields and raises
 * PartnerChanged once at the end. The chain runs from delivery mode to address list, then to the
 * selected entry, then to a new Cimadat whose CimadatChanged is forwarded as PartnerChanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;
using System.Windows.Threading;

using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Cimiratkitolto.Logic;
using System.Windows.Data;
using MvvmValidation;
using Cimiratkitolto.Logic.Common;
using System.Linq.Expressions;
using Cimiratkitolto.Logic.Nemzetkozi;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
 public partial class ucNemzetkoziPartnerAdatokViewModel : DependencyObject, INotifyPropertyChanged
 {
  /// <summary>
  /// Partner view model: partner fields, name and code search, and the selected address. Field
  /// changes raise PartnerChanged and revalidate, except while SetPartnerEsCimadat is filling the
  /// fields.
  /// </summary>
  public class Partner : DependencyObject, IDataErrorInfo, INotifyPropertyChanged
  {
   #region Fields
   /// <summary>
   /// Static, so every Partner instance shares one name search debounce timer; typing in a second
   /// form cancels a search still pending from the first.
   /// </summary>
   private static DispatcherTimer _partnerKeresesTimer;
   /// <summary>
   /// Needed by ValaszthatoSzallitasiModokBeallitasa for the home delivery caption, so it must be
   /// set before anything that resets the delivery mode.
   /// </summary>
   private readonly ucNemzetkoziPartnerAdatokViewModel.Captions _captions;
   /// <summary>
   /// Exposes the Validator's rule messages by column name; the indexer asks it first, and Error
   /// returns its summary.
   /// </summary>
   private readonly DataErrorInfoAdapter _dataErrorInfoAdapter;
   /// <summary>
   /// Set only in import mode; each address selection in that mode rebuilds Cimadat from this
   /// entity rather than from the chosen entry.
   /// </summary>
   private readonly NemzetkoziCimekEntity _importCimadat;
   /// <summary>
   /// Import row number read from the partner entity in import mode and 0 otherwise; it is passed
   /// to the code uniqueness check and copied into GetPartnerEntity.
   /// </summary>
   private readonly int _importSorszam;
   /// <summary>
   /// When false, SetPartnerEsCimadat leaves Ugyfeladat1 untouched instead of copying it from the
   /// loaded partner; the next field does the same for Ugyfeladat2.
   /// </summary>
   private readonly bool _ugyfeladat1InicializalasAPartnerTorzsbol;
   private readonly bool _ugyfeladat2InicializalasAPartnerTorzsbol;
   /// <summary>
   /// Assigned once in the constructor; the code, delivery mode and selection handlers all switch
   /// on it.
   /// </summary>
   public readonly ucNemzetkoziPartnerAdatokViewModel.Uzemmod AktualisUzemmod;
   #endregion

   #region Types
   public delegate void PartnerChangedEventHandler(Object source, PartnerChangedEventArgs e);

   /// <summary>
   /// The enum has one member, home delivery, whose value 1 is what
   /// ValaszthatoSzallitasiModokBeallitasa passes to SzallitasiMod.
   /// </summary>
   public enum SzallitasiModok
   {
    Hazhozkezbesites = 1
   }
   #endregion

   #region Dependency properties
   /// <summary>
   /// Its handler resets the delivery mode, which in turn rebuilds the address list, so a type
   /// change starts that whole chain.
   /// </summary>
   public static DependencyProperty CimadatTipusProperty = DependencyProperty.Register("CimadatTipus",
        typeof(Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnCimadatTipusPropertyChanged));

   /// <summary>
   /// Its handler is empty; the value is read by the delivery mode handler to fetch the partner's
   /// stored addresses.
   /// </summary>
   public static DependencyProperty PartnerIdProperty = DependencyProperty.Register("PartnerId",
        typeof(Int64), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnPartnerIdPropertyChanged));

   /// <summary>
   /// Its handler only validates in the edit modes and otherwise starts the debounced code lookup.
   /// </summary>
   public static DependencyProperty PartnerKodProperty = DependencyProperty.Register("PartnerKod",
        typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnPartnerKodPropertyChanged));

   public static DependencyProperty PartnerNevProperty = DependencyProperty.Register("PartnerNev",
        typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnPartnerNevPropertyChanged));

   public static DependencyProperty SzervezetNevProperty = DependencyProperty.Register("SzervezetNev",
        typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnSzervezetNevPropertyChanged));

   public static DependencyProperty EmailProperty = DependencyProperty.Register("Email",
        typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnEmailPropertyChanged));

   /// <summary>
   /// Defaults to an empty string rather than null; the coerce callback passes the value through.
   /// </summary>
   public static DependencyProperty TelefonszamProperty = DependencyProperty.Register("Telefonszam",
        typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata("", OnTelefonszamPropertyChanged, OnTelefonszamCoerceValue));

   public static DependencyProperty FaxProperty = DependencyProperty.Register("Fax",
    typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata("", OnFaxPropertyChanged, OnFaxCoerceValue));

   public static DependencyProperty Ugyfeladat1Property = DependencyProperty.Register("Ugyfeladat1",
    typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnUgyfeladat1PropertyChanged));

   public static DependencyProperty Ugyfeladat2Property = DependencyProperty.Register("Ugyfeladat2",
    typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnUgyfeladat2PropertyChanged));


   /// <summary>
   /// Its handler clears the results for short text and otherwise starts the shared debounced name
   /// search.
   /// </summary>
   public static DependencyProperty PartnerKereses_ByNev_SearchTextProperty = DependencyProperty.Register("PartnerKereses_ByNev_SearchText",
        typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnPartnerKereses_ByNev_SearchTextPropertyChanged));

   /// <summary>
   /// Holds a CollectionViewSource; cleared results are a view with a null Source, not a null
   /// property value.
   /// </summary>
   public static DependencyProperty PartnerKereses_ByNev_ItemsSourceProperty = DependencyProperty.Register("PartnerKereses_ByNev_ItemsSource",
        typeof(CollectionViewSource), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner));


   /// <summary>
   /// Picking a row loads that row's partner and address.
   /// </summary>
   public static DependencyProperty PartnerKereses_ByNev_SelectedItemProperty = DependencyProperty.Register("PartnerKereses_ByNev_SelectedItem",
        typeof(ucNemzetkoziPartnerAdatokViewModel.PartnerKeresesItem), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnPartnerKereses_ByNev_SelectedItemPropertyChanged));


   /// <summary>
   /// A plain list, filled only by the code lookup when a code matches no partner, or matches one
   /// with several addresses.
   /// </summary>
   public static DependencyProperty PartnerKereses_ByKod_ItemsSourceProperty = DependencyProperty.Register("PartnerKereses_ByKod_ItemsSource",
     typeof(IList<ucNemzetkoziPartnerAdatokViewModel.PartnerKeresesItem>), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner));


   public static DependencyProperty PartnerKereses_ByKod_SelectedItemProperty = DependencyProperty.Register("PartnerKereses_ByKod_SelectedItem",
        typeof(ucNemzetkoziPartnerAdatokViewModel.PartnerKeresesItem), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnPartnerKereses_ByKod_SelectedItemPropertyChanged));


   /// <summary>
   /// Every new value rebuilds ValaszthatoCimadatok.
   /// </summary>
   public static DependencyProperty KivalasztottSzallitasiModProperty = DependencyProperty.Register("KivalasztottSzallitasiMod",
        typeof(ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod), typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnKivalasztottSzallitasiModPropertyChanged));

   /// <summary>
   /// Every new list decides whether an entry is preselected.
   /// </summary>
   public static DependencyProperty ValaszthatoCimadatokProperty = DependencyProperty.Register("ValaszthatoCimadatok", typeof(List<ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat>),
        typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnValaszthatoCimadatokPropertyChanged));

   /// <summary>
   /// Every new selection builds a fresh Cimadat, and clearing the selection sets Cimadat to null.
   /// </summary>
   public static DependencyProperty KivalasztottCimadatProperty = DependencyProperty.Register("KivalasztottCimadat", typeof(ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat),
        typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnKivalasztottCimadatPropertyChanged));

   /// <summary>
   /// The handler is empty; each place that assigns Cimadat subscribes OnCimadatChanged itself.
   /// </summary>
   public static DependencyProperty CimadatProperty = DependencyProperty.Register("Cimadat", typeof(ucNemzetkoziPartnerAdatokViewModel.Cimadat),
        typeof(ucNemzetkoziPartnerAdatokViewModel.Partner), new PropertyMetadata(OnCimadatPropertyChanged));
   #endregion

   #region Constructor
   /// <summary>
   /// The steps run in this order: Ugyfeladat flags, the validator and its rule, mode, captions and
   /// type, register lookups that fill missing Ids, and last PartnerId, delivery mode and the
   /// partner fields; later steps read what earlier ones set.
   /// </summary>
   public Partner(Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus cimadatTipus, ucNemzetkoziPartnerAdatokViewModel.Captions captions, ucNemzetkoziPartnerAdatokViewModel.Uzemmod uzemmod,
      NemzetkoziPartnerEntity nemzetkoziPartnerEntity, NemzetkoziCimekEntity nemzetkoziCimekEntity, bool ugyfeladat1InicializalasAPartnerTorzsbol, bool ugyfeladat2InicializalasAPartnerTorzsbol)
   {
    this._ugyfeladat1InicializalasAPartnerTorzsbol = ugyfeladat1InicializalasAPartnerTorzsbol;
    this._ugyfeladat2InicializalasAPartnerTorzsbol = ugyfeladat2InicializalasAPartnerTorzsbol;

    // Created before the adapter so the adapter wraps this instance, and before AddRule so the
    // rule lands on it.
    this.Validator = new MvvmValidation.ValidationHelper();
    this._dataErrorInfoAdapter = new DataErrorInfoAdapter(Validator);

    // Uniqueness is only checked once the length check passes, so a code of the wrong length
    // reports only the length error.
    Validator.AddRule(() => PartnerKod, () => {
     string partnerKodHosszHiba = NemzetkoziPartnerEllenorzes.PartnerKodHosszEllenorzesErrorMessage(this.PartnerKod);
     if (string.IsNullOrEmpty(partnerKodHosszHiba))
     {
      // Maps the mode to a check type: Modositas to PartnerModositas, UjPartnerRogzites to
      // UjPartner, ImportPartnerModositas to PartnerImportModositas, and any other mode to
      // PartnerRogzites.
      Func<Uzemmod, Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus> ellenorzesTipusFactory = (uz) => { return uz == Uzemmod.Modositas ?
             Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerModositas : (uz == Uzemmod.UjPartnerRogzites ? Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.UjPartner :
             (uz == Uzemmod.ImportPartnerModositas ? Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerImportModositas : Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerRogzites)); };
      // The same variable now holds the uniqueness message, so an empty value after this call
      // means the code passed both checks.
      partnerKodHosszHiba = NemzetkoziPartnerEllenorzes.EgyediPartnerKodErrorMessage(this.PartnerKod, this.PartnerId, this.PartnerNev, this.Email, this.Telefonszam, ellenorzesTipusFactory(this.AktualisUzemmod), _importSorszam);
     }
     // An empty message passes; otherwise Assert(false, message) turns it into a failed rule
     // carrying that text.
     if (string.IsNullOrEmpty(partnerKodHosszHiba)) { return new RuleResult(); } else { return RuleResult.Assert(false, partnerKodHosszHiba); }
    });

    // The rule above reads AktualisUzemmod only when it runs, so assigning it after AddRule is
    // enough.
    this.AktualisUzemmod = uzemmod;
    // Must come before the type below: the type's change handler calls
    // ValaszthatoSzallitasiModokBeallitasa, which reads _captions.
    _captions = captions;

    // When the type differs from the property's default, this runs the type handler, which builds
    // a delivery mode and an address list while PartnerId is still 0.
    SetValue(CimadatTipusProperty, cimadatTipus);

    // In import mode the given address is kept for OnKivalasztottCimadatPropertyChanged;
    // nemzetkoziPartnerEntity must be non-null here, as its Sorszam is read.
    if (uzemmod == ucNemzetkoziPartnerAdatokViewModel.Uzemmod.ImportPartnerModositas)
    {
     _importCimadat = nemzetkoziCimekEntity;
     _importSorszam = nemzetkoziPartnerEntity.Sorszam;
    }
    else if (uzemmod == ucNemzetkoziPartnerAdatokViewModel.Uzemmod.Altalanos)
    {
     // Only general mode matches the given entities against the register; the other modes take
     // them as passed.
     NemzetkoziPartnerAdatokManager partnerAdatokManager1 = new NemzetkoziPartnerAdatokManager(false);
     if (nemzetkoziPartnerEntity != null)
     {
      // A partner with no Id but a name is looked up by name, email, phone and code, so an
      // existing register entry is reused rather than duplicated.
      if (nemzetkoziPartnerEntity.Id == 0 && !String.IsNullOrEmpty(nemzetkoziPartnerEntity.Nev))
      {
       // Only the Id is copied from the match; the name, email, phone and code of the given entity
       // stay as they were.
       NemzetkoziPartnerEntity PartnerEntity = partnerAdatokManager1.GetPartner_By_Nev_Email_Telefon_PartnerKod(nemzetkoziPartnerEntity.Nev, nemzetkoziPartnerEntity.Email, nemzetkoziPartnerEntity.Telefonszam,
                                                            nemzetkoziPartnerEntity.PartnerKod);
       if (PartnerEntity != null)
       {
        nemzetkoziPartnerEntity.Id = PartnerEntity.Id;
       }
      }

      // Runs whether the Id was given or just found; a partner still at Id 0, or a missing
      // address, skips both steps.
      if (nemzetkoziPartnerEntity.Id != 0 && nemzetkoziCimekEntity != null)
      {
       if (nemzetkoziCimekEntity.PartnerId != nemzetkoziPartnerEntity.Id)
       {
        // The address entity is changed in place, so the caller's object sees the new PartnerId.
        nemzetkoziCimekEntity.PartnerId = nemzetkoziPartnerEntity.Id;
       }

       // An address without an Id is matched to an existing stored address so that saving updates
       // it instead of adding a copy.
       if (nemzetkoziCimekEntity.Id == 0)
       {
        Int64 CimadatId = partnerAdatokManager1.GetLetezoCimId(nemzetkoziCimekEntity);
        if (CimadatId != 0)
        {
         // Also changed in place on the caller's entity.
         nemzetkoziCimekEntity.Id = CimadatId;
        }
       }
      }
     }
    }

    // Sets the delivery mode first; its change handler fills ValaszthatoCimadatok, which
    // SetPartnerEsCimadat then searches for the matching entry.
    if (nemzetkoziPartnerEntity != null)
    {
     // Set before the delivery mode so its address list is read for this partner; with no entity
     // PartnerId stays 0, and modes that list stored addresses offer only the new-address entry.
     SetValue(PartnerIdProperty, nemzetkoziPartnerEntity.Id);
    }
    ValaszthatoSzallitasiModokBeallitasa();

    if (nemzetkoziPartnerEntity == null)
    {
     // Going from null to an empty name runs the name handler, which validates every rule; no
     // PartnerChanged subscriber is attached yet at this point.
     SetValue(PartnerNevProperty, "");
    }
    else
    {
     // Fills the fields with events muted and selects the matching address from the list just
     // built.
     SetPartnerEsCimadat(nemzetkoziPartnerEntity, nemzetkoziCimekEntity);
    }
   }
   #endregion

   #region Use properties
   /// <summary>
   /// Természetes személy esetén a partnerKódot tiltjuk szerkeszteni, csak a keresésnél adható meg kötöttség
   /// </summary>
   public bool IsPartnerkodBlocked { get; set; }

   public bool IsDropDownOpened { get; set; }
   #endregion

   #region Validator
   /// <summary>
   /// Private setter; assigned at the start of the constructor so the rule can be added to it.
   /// </summary>
   public MvvmValidation.ValidationHelper Validator { get; private set; }
   #endregion

   #region Dependency properties wrappers
   public ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod KivalasztottSzallitasiMod
   {
    get { return (ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod)GetValue(KivalasztottSzallitasiModProperty); }
    set { SetValue(KivalasztottSzallitasiModProperty, value); }
   }

   public ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat KivalasztottCimadat
   {
    get { return (ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat)GetValue(KivalasztottCimadatProperty); }
    set { SetValue(KivalasztottCimadatProperty, value); }
   }

   /// <summary>
   /// While true, RaiseEvent_PartnerChanged, OnCimadatChanged and the code handler return early,
   /// and SetPartnerEsCimadat will not re-enter; it is cleared in that method's finally block.
   /// </summary>
   public bool SetPartnerEsCimadatFolyamatban { get; set; }

   /// <summary>
   /// Visszaadja, hogy a partnerkód egyedi-e a partnertörzsben
   /// </summary>
   public Boolean EgyediPartnerKod
   {
    // Queries the register each time it is read. The partner's own record does not count as a
    // clash; an empty register lookup counts as unique.
    get
    {
     using (NemzetkoziPartnerAdatokManager PartnerAdatokManager1 = new NemzetkoziPartnerAdatokManager(false))
     {
      NemzetkoziPartnerEntity PartnerTorzsbol_PartnerByPartnerKod = PartnerAdatokManager1.GetPartner_By_PartnerKod(this.PartnerKod);
      if (PartnerTorzsbol_PartnerByPartnerKod != null && PartnerTorzsbol_PartnerByPartnerKod.Id != (Int64)GetValue(PartnerIdProperty))
      {
       return false;
      }
      return true;
     }
    }
   }

   public String PartnerKod
   {
    get { return (String)GetValue(PartnerKodProperty); }
    // Stored upper case, so "ab1" and "AB1" are the same code.
    set { SetValue(PartnerKodProperty, value == null ? null : value.ToUpper()); }
   }

   public Int64 PartnerId
   {
    get { return (Int64)GetValue(PartnerIdProperty); }
    set { SetValue(PartnerIdProperty, value); }
   }

   public String PartnerNev
   {
    get { return (String)GetValue(PartnerNevProperty); }
    set { SetValue(PartnerNevProperty, value); }
   }

   public String SzervezetNev
   {
    get { return (String)GetValue(SzervezetNevProperty); }
    set { SetValue(SzervezetNevProperty, value); }
   }

   public String Email
   {
    get { return (String)GetValue(EmailProperty); }
    set { SetValue(EmailProperty, value); }
   }

   public String Telefonszam
   {
    get { return (String)GetValue(TelefonszamProperty); }
    set { SetValue(TelefonszamProperty, value); }
   }

   public String Fax
   {
    get { return (String)GetValue(FaxProperty); }
    set { SetValue(FaxProperty, value); }
   }

   public String Ugyfeladat1
   {
    get { return (String)GetValue(Ugyfeladat1Property); }
    set { SetValue(Ugyfeladat1Property, value); }
   }

   public String Ugyfeladat2
   {
    get { return (String)GetValue(Ugyfeladat2Property); }
    set { SetValue(Ugyfeladat2Property, value); }
   }

   public List<ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat> ValaszthatoCimadatok
   {
    get { return (List<ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat>)GetValue(ValaszthatoCimadatokProperty); }
    set { SetValue(ValaszthatoCimadatokProperty, value); }
   }

   public ucNemzetkoziPartnerAdatokViewModel.Cimadat Cimadat
   {
    get { return (ucNemzetkoziPartnerAdatokViewModel.Cimadat)GetValue(CimadatProperty); }
    set { SetValue(CimadatProperty, value); }
   }

   public Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus CimadatTipus
   {
    get { return (Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus)GetValue(CimadatTipusProperty); }
    set { SetValue(CimadatTipusProperty, value); }
   }
   #endregion

   #region IDataErrorInfo Members
   /// <summary>
   /// Returns only the adapter's summary of rule results; the built-in checks in the indexer do not
   /// feed into it.
   /// </summary>
   public string Error
   {
    get { return _dataErrorInfoAdapter.Error; }
   }

   /// <summary>
   /// Checks only the partner fields, not the address; the address has its own HasAnyError.
   /// </summary>
   public bool HasAnyError()
   {
    // Goes through the indexer, so for each of the eight fields either a rule message or a
    // built-in message counts; the loop stops at the first non-blank one.
    List<string> colNames = new List<string>();
    colNames.Add("PartnerKod");
    colNames.Add("PartnerNev");
    colNames.Add("SzervezetNev");
    colNames.Add("Email");
    colNames.Add("Telefonszam");
    colNames.Add("Fax");
    colNames.Add("Ugyfeladat1");
    colNames.Add("Ugyfeladat2");

    foreach (string colName in colNames)
    {
     if (!String.IsNullOrWhiteSpace(this[colName]))
     {
      return true;
     }
    }
    return false;

   }

   public string this[string columnName]
   {
    get
    {
     string result = null;

     #region Validators
     // Validator rules take precedence; the built-in checks below run only when the validator
     // reports nothing for the column.
     result = _dataErrorInfoAdapter[columnName];
     #endregion

     // The built-in branches run only when the adapter returned null or empty for this column.
     if (String.IsNullOrEmpty(result))
     {
      if (columnName == "PartnerKod")
      {
       // The length check runs first; the uniqueness check below is reached only when it passes.
       result = NemzetkoziPartnerEllenorzes.PartnerKodHosszEllenorzesErrorMessage(this.PartnerKod);
       if (String.IsNullOrEmpty(result))
       {
        // Same mode mapping as the constructor's rule, so both paths ask
        // EgyediPartnerKodErrorMessage the same question.
        Func<Uzemmod, Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus> ellenorzesTipusFactory = (uz) => { return uz == Uzemmod.Modositas ?
              Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerModositas : (uz == Uzemmod.UjPartnerRogzites ? Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.UjPartner :
              (uz == Uzemmod.ImportPartnerModositas ? Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerImportModositas : Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerRogzites)); };
        result = NemzetkoziPartnerEllenorzes.EgyediPartnerKodErrorMessage(this.PartnerKod, this.PartnerId, this.PartnerNev, this.Email, this.Telefonszam, ellenorzesTipusFactory(AktualisUzemmod), _importSorszam);
       }
      }
      else if (columnName == "PartnerNev")
      {
       result = NemzetkoziPartnerEllenorzes.PartnerNev(this.PartnerNev);
      }
      else if (columnName == "SzervezetNev")
      {
       result = NemzetkoziPartnerEllenorzes.PartnerSzervezetNev(this.SzervezetNev);
      }
      else if (columnName == "Email")
      {
       result = NemzetkoziPartnerEllenorzes.Email(this.Email);
      }
      else if (columnName == "Telefonszam")
      {
       result = NemzetkoziPartnerEllenorzes.Telefonszam(this.Telefonszam);
      }
      else if (columnName == "Fax")
      {
       result = NemzetkoziPartnerEllenorzes.Fax(this.Fax);
      }
      else if (columnName == "Ugyfeladat1")
      {
       result = NemzetkoziPartnerEllenorzes.Ugyfeladat1(this.Ugyfeladat1);
      }
      else if (columnName == "Ugyfeladat2")
      {
       result = NemzetkoziPartnerEllenorzes.Ugyfeladat2(this.Ugyfeladat2);
      }
     }
     // For a column not named above, the result is only what the adapter returned.
     return result;
    }
   }

   #endregion

   #region Override events and notifypropertychanged implementation
   public event PropertyChangedEventHandler PropertyChanged;
   protected void OnPropertyChanged(string name)
   {
    PropertyChangedEventHandler handler = PropertyChanged;
    if (handler != null)
    {
     handler(this, new PropertyChangedEventArgs(name));
    }
   }

   #region PartnerChanged

   public event PartnerChangedEventHandler PartnerChanged;

   /// <summary>
   /// On leaving the search box with no matches, free text is taken as the partner name, unless it
   /// contains '@' or a digit.
   /// </summary>
   public void PartnerKeresesLostFocus()
   {
    // No search has run on this form yet, so there is no result list to judge.
    if (GetValue(PartnerKereses_ByNev_ItemsSourceProperty) == null)
    {
     return;
    }

    // A value that is not a CollectionViewSource skips the check below and goes on as if there
    // were no matches.
    var pkisvNev = GetValue(PartnerKereses_ByNev_ItemsSourceProperty) as CollectionViewSource;

    if (pkisvNev != null)
    {
     IList<PartnerKeresesItem> pkisNev = pkisvNev.Source as IList<PartnerKeresesItem>;
     // Leaves when the list has matches or when its source is not an item list.
     if (pkisNev == null || pkisNev.Count > 0)
     {
      return;
     }
    }

    // An empty or missing search text leaves the name unchanged.
    string keresettCim = (string)GetValue(PartnerKereses_ByNev_SearchTextProperty);
    if (String.IsNullOrEmpty(keresettCim))
    {
     return;
    }

    if (keresettCim.Contains('@') || GlobalStatic.TartalmazSzamot(keresettCim))
    {
     // ezek a keresési kifejezések nem lehetnek partnernevek
     return;
    }
    else
    {
     // The assignment runs the name handler, which raises PartnerChanged and revalidates all
     // rules.
     this.PartnerNev = keresettCim;
    }
   }

   /// <summary>
   /// Also called by the outer view model's RaiseEvent_PartnerChanged; the args are built from this
   /// instance.
   /// </summary>
   public void RaiseEvent_PartnerChanged()
   {
    // Suppressed while SetPartnerEsCimadat fills the fields; it raises once at the end instead.
    if (SetPartnerEsCimadatFolyamatban) { return; }

    if (PartnerChanged != null)
    {
     PartnerChanged(this, new PartnerChangedEventArgs(this));
    }
   }

   /// <summary>
   /// Subscribed to each new Cimadat, so every address field edit reaches PartnerChanged
   /// subscribers.
   /// </summary>
   private void OnCimadatChanged(Object source, CimadatChangedEventArgs e)
   {
    if (SetPartnerEsCimadatFolyamatban) return;

    RaiseEvent_PartnerChanged();
   }

   #endregion

   #region OnPropertyChanged

   /// <summary>
   /// Any type change resets the delivery mode, which rebuilds the address list and then the
   /// selection.
   /// </summary>
   public static void OnCimadatTipusPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    Partner Partner = d as Partner;
    if (Partner != null)
    {
     Partner.ValaszthatoSzallitasiModokBeallitasa();
    }
   }

   public static void OnPartnerIdPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
   }


   public static void OnPartnerKodPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    Partner Partner = d as Partner;
    if (Partner != null)
    {
     // SetPartnerEsCimadat writes the code last with the flag raised, so loading a partner never
     // starts a lookup.
     if (Partner.SetPartnerEsCimadatFolyamatban)
     {
      return;
     }

     // In edit and new-partner modes the code is only validated. In other modes a typed code
     // starts a 500 ms debounced lookup in the register.
     switch (Partner.AktualisUzemmod)
     {
      case Uzemmod.Modositas:
      case Uzemmod.UjPartnerRogzites:
      case Uzemmod.ImportPartnerModositas:
       Partner.RaiseEvent_PartnerChanged();
       Partner.Validator.ValidateAll();
       // Typing a code in these modes always unblocks the code box.
       Partner.IsPartnerkodBlocked = false;
       break;
      default:
       // The first keystroke creates the timer and later ones restart it; unlike the name search
       // timer, this one belongs to each Partner.
       if (Partner.PartnerKodTimer == null)
       {
        Partner.PartnerKodTimer = new DispatcherTimer();
        Partner.PartnerKodTimer.Interval = TimeSpan.FromMilliseconds(500);
        // Stores the new value so the tick handler looks up the most recent text, not the text
        // present when the timer was created.
        Partner.PartnerKodTimerNewValue = (string)e.NewValue;
        // The tick handler stops, unsubscribes and drops the timer, so the first keystroke after a
        // tick creates a new one.
        Partner.PartnerKodTimer.Tick += Partner.PartnerKodPropertyChanged;
        Partner.PartnerKodTimer.Start();
       }
       else
       {
        // Restarting the timer on every keystroke means only the last value is looked up.
        Partner.PartnerKodTimer.Stop();
        Partner.PartnerKodTimerNewValue = (string)e.NewValue;
        Partner.PartnerKodTimer.Start();
       }
       break;
     }
    }
   }

   /// <summary>
   /// Non-null only between a keystroke and the tick that handles it.
   /// </summary>
   public DispatcherTimer PartnerKodTimer;
   /// <summary>
   /// Last code seen by the handler, read by the tick handler and by PartnerKodLostFocus; it stays
   /// null until a code is typed in a lookup mode.
   /// </summary>
   public string PartnerKodTimerNewValue;

   /// <summary>
   /// Runs from the timer tick, or directly from PartnerKodLostFocus; in the direct case it stops
   /// any pending timer first, so the lookup cannot run twice for one value.
   /// </summary>
   private void PartnerKodPropertyChanged(object sender, EventArgs e)
   {
    if (this.PartnerKodTimer != null)
    {
     this.PartnerKodTimer.Stop();
     this.PartnerKodTimer.Tick -= PartnerKodPropertyChanged;
     this.PartnerKodTimer = null;
    }

    // The three edit modes skip the lookup here but still reach the PartnerChanged, validation and
    // revalidation calls below.
    switch (AktualisUzemmod)
    {
     case Uzemmod.UjPartnerRogzites:
     case Uzemmod.Modositas:
     case Uzemmod.ImportPartnerModositas:
      break;
     default:
      using (NemzetkoziPartnerAdatokManager partnerAdatokManager1 = new NemzetkoziPartnerAdatokManager(false))
      {
       // An empty code skips the lookup, leaving the code result list and the loaded fields as
       // they were.
       if (!string.IsNullOrEmpty(PartnerKodTimerNewValue))
       {
        // Example: a code matching a partner with one stored address loads that partner; in
        // general mode its first address is also taken, while other modes leave the address as it
        // was.
        NemzetkoziPartnerEntity Partner = partnerAdatokManager1.GetPartner_By_PartnerKod(this.PartnerKodTimerNewValue);
        // No match or a partner with several addresses fills the code search list.
        // SetPartnerEsCimadat is still called, and with a null partner it only raises
        // PartnerChanged.
        if (Partner == null || (Partner != null && Partner.Cimek.Count > 1))
        {
         if (!String.IsNullOrEmpty(PartnerKodTimerNewValue))
         {
          IList<PartnerKeresesItem> KeresesreIlleszkedoPartnerek_ByKod = new List<PartnerKeresesItem>();
          foreach (NemzetkoziCimekEntity CimekEntity in partnerAdatokManager1.SearchCimekByPartnerKodContains(PartnerKodTimerNewValue))
          {
           PartnerKeresesItem newItem = new PartnerKeresesItem()
           {
            CimEntity = CimekEntity
           };
           KeresesreIlleszkedoPartnerek_ByKod.Add(newItem);
          }

          // Replaces the code result list; when no address matches, the list is empty.
          SetValue(PartnerKereses_ByKod_ItemsSourceProperty, KeresesreIlleszkedoPartnerek_ByKod);
         }
        }
        SetPartnerEsCimadat(Partner, null);
       }
      }
      break;
    }

    // Runs after SetPartnerEsCimadat has already raised PartnerChanged in its finally block, so
    // one lookup can notify subscribers twice.
    this.RaiseEvent_PartnerChanged();

    // Reruns every rule, including the code uniqueness rule, now that the fields may hold a
    // different partner.
    Validator.ValidateAll();

    // Lets outside listeners refresh their own validation display after the fields changed.
    OnNeedRevalidation();

    //temporal hack for the error messages not getting rendered properly
    this.Dispatcher.Invoke(new Action(() => { }), null);
   }

   /// <summary>
   /// Raised by the code tick handler and by the name, organisation, email, phone and fax handlers.
   /// </summary>
   public event EventHandler NeedRevalidation;
   private void OnNeedRevalidation()
   {
    if (NeedRevalidation != null) NeedRevalidation(this, EventArgs.Empty);
   }

   /// <summary>
   /// Raised only in import mode, after each address selection rebuilds the imported address.
   /// </summary>
   public event EventHandler NeedRevalidationOnImport;
   private void OnNeedRevalidationOnImport()
   {
    if (NeedRevalidationOnImport != null) NeedRevalidationOnImport(this, EventArgs.Empty);
   }

   /// <summary>
   /// The organisation, phone and fax handlers below follow the same three steps; the email handler
   /// trims first, and the two Ugyfeladat handlers only raise PartnerChanged.
   /// </summary>
   public static void OnPartnerNevPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    Partner Partner = d as Partner;
    if (Partner != null)
    {
     // Returns at once while SetPartnerEsCimadat is filling fields, but the validation and
     // revalidation below still run.
     Partner.RaiseEvent_PartnerChanged();
     Partner.Validator.ValidateAll();
     Partner.OnNeedRevalidation();
    }
   }

   public static void OnSzervezetNevPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    Partner Partner = d as Partner;
    if (Partner != null)
    {
     Partner.RaiseEvent_PartnerChanged();
     Partner.Validator.ValidateAll();
     Partner.OnNeedRevalidation();
    }
   }

   public static void OnEmailPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    Partner Partner = d as Partner;
    if (Partner != null)
    {
     // Assigning the trimmed value re-enters this handler once; the second pass changes nothing,
     // as the value is already trimmed.
     if (Partner.Email != null)
     {
      Partner.Email = Partner.Email.Trim();
     }
     Partner.RaiseEvent_PartnerChanged();
     Partner.Validator.ValidateAll();
     Partner.OnNeedRevalidation();
    }
   }

   public static void OnTelefonszamPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    Partner Partner = d as Partner;
    if (Partner != null)
    {
     Partner.RaiseEvent_PartnerChanged();
     Partner.Validator.ValidateAll();
     Partner.OnNeedRevalidation();
    }
   }

   public static void OnFaxPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    Partner Partner = d as Partner;
    if (Partner != null)
    {
     Partner.RaiseEvent_PartnerChanged();
     Partner.Validator.ValidateAll();
     Partner.OnNeedRevalidation();
    }
   }
   /// <summary>
   /// Returns the value unchanged, so no coercion takes place for the phone number; the fax
   /// callback below does the same.
   /// </summary>
   private static object OnTelefonszamCoerceValue(DependencyObject obj, object baseValue)
   {
    return (String)baseValue;
   }

   private static object OnFaxCoerceValue(DependencyObject obj, object baseValue)
   {
    return (String)baseValue;
   }


   /// <summary>
   /// No validation runs on change, unlike the other fields; the indexer still checks the value
   /// when asked.
   /// </summary>
   public static void OnUgyfeladat1PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    Partner Partner = d as Partner;
    if (Partner != null)
    {
     Partner.RaiseEvent_PartnerChanged();
    }
   }

   public static void OnUgyfeladat2PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    Partner Partner = d as Partner;
    if (Partner != null)
    {
     Partner.RaiseEvent_PartnerChanged();
    }
   }

   public static void OnPartnerKereses_ByNev_SearchTextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    // Throws if the new value is null. Fewer than 3 characters clears the result list and does not
    // search.
    string searchText = e.NewValue.ToString();
    if (searchText.Length < 3)
    {
     // A view with a null Source is set rather than null, so PartnerKeresesLostFocus gets past its
     // first check and then returns because the Source is not an item list.
     Dispatcher.CurrentDispatcher.Invoke(() =>
     {
      CollectionViewSource keresesreIlleszkedoPartnerek_ByNevvel = new CollectionViewSource() { Source = null };
      d.SetValue(PartnerKereses_ByNev_ItemsSourceProperty, keresesreIlleszkedoPartnerek_ByNevvel);
     });
     return;
    }

    Partner Partner = d as Partner;
    // Read now, because the tick closure below runs later and uses this copy.
    Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus cimTipus = Partner.CimadatTipus;

    // A pending search, from this form or another, is stopped before it fires; only this form's
    // result list is cleared.
    if (_partnerKeresesTimer != null)
    {
     _partnerKeresesTimer.Stop();
     _partnerKeresesTimer = null;
     CollectionViewSource keresesreIlleszkedoPartnerek_ByNevvel = new CollectionViewSource() { Source = null };
     d.SetValue(PartnerKereses_ByNev_ItemsSourceProperty, keresesreIlleszkedoPartnerek_ByNevvel);
    }

    _partnerKeresesTimer = new DispatcherTimer();
    _partnerKeresesTimer.Interval = new TimeSpan(0, 0, 0, 0, 500); // 500 ms
    // The closure keeps searchText, d and cimTipus from this call, so the results go to the form
    // that started the search.
    _partnerKeresesTimer.Tick += (object obj, EventArgs arg) =>
     {
      // Stopping and clearing the timer first makes each timer fire at most once.
      _partnerKeresesTimer.Stop();
      _partnerKeresesTimer = null;
      IList<PartnerKeresesItem> KeresesreIlleszkedoPartnerek = new List<PartnerKeresesItem>();
      if (!String.IsNullOrEmpty(searchText))
      {
       using (NemzetkoziPartnerAdatokManager PartnerAdatokManager = new NemzetkoziPartnerAdatokManager(false))
       {
        // Example: typing "abc" in a sender form lists only matching addresses whose delivery mode
        // is HA or RA; in a recipient form every matching address is listed.
        foreach (NemzetkoziCimekEntity CimekEntity in PartnerAdatokManager.SearchCimek(searchText))
        {
         bool BelekerulhetEBetuvelKezdodoEntityViaTipus = false;
         // Recipients accept every matching address; senders accept only "HA" and "RA" addresses;
         // other types accept none.
         switch (cimTipus)
         {
          case Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Cimzett:
           BelekerulhetEBetuvelKezdodoEntityViaTipus = true;
           break;

          case Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Felado:
           switch (CimekEntity.KezbesitesiMod)
           {
            case "HA":
            case "RA":
             BelekerulhetEBetuvelKezdodoEntityViaTipus = true;
             break;
           }
           break;
         }

         if (BelekerulhetEBetuvelKezdodoEntityViaTipus)
         {
          PartnerKeresesItem newItem = new PartnerKeresesItem()
          {
           CimEntity = CimekEntity
          };
          KeresesreIlleszkedoPartnerek.Add(newItem);
         }
        }
       }
      }
      // An empty result is still set as a list with Count 0, which PartnerKeresesLostFocus treats
      // as no match and may then copy the typed text into PartnerNev.
      Dispatcher.CurrentDispatcher.Invoke(() =>
       {
        CollectionViewSource keresesreIlleszkedoPartnerek_ByNevvel = new CollectionViewSource() { Source = KeresesreIlleszkedoPartnerek };
        d.SetValue(PartnerKereses_ByNev_ItemsSourceProperty, keresesreIlleszkedoPartnerek_ByNevvel);
       });
     };
    _partnerKeresesTimer.Start();
   }

   /// <summary>
   /// A cleared selection does nothing; a row loads its own partner and address, and the address is
   /// then matched against the current list.
   /// </summary>
   public static void OnPartnerKereses_ByNev_SelectedItemPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    if (e.NewValue != null)
    {
     ucNemzetkoziPartnerAdatokViewModel.PartnerKeresesItem KivalasztottItem = e.NewValue as ucNemzetkoziPartnerAdatokViewModel.PartnerKeresesItem;
     Partner Partner = d as Partner;
     if (Partner != null && KivalasztottItem != null)
     {
      // The row's address must have its Partner loaded, as that is what gets passed as the
      // partner.
      Partner.SetPartnerEsCimadat(KivalasztottItem.CimEntity.Partner, KivalasztottItem.CimEntity);
     }
    }
   }

   public static void OnPartnerKereses_ByKod_SelectedItemPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    if (e.NewValue != null)
    {
     Partner Partner = d as Partner;
     if (Partner != null)
     {
      ucNemzetkoziPartnerAdatokViewModel.PartnerKeresesItem KivalasztottItem = e.NewValue as ucNemzetkoziPartnerAdatokViewModel.PartnerKeresesItem;
      if (KivalasztottItem != null)
      {
       // Same loading as a name pick.
       Partner.SetPartnerEsCimadat(KivalasztottItem.CimEntity.Partner, KivalasztottItem.CimEntity);
      }

      // Clearing the name search text after a code pick empties the name result list through its
      // change handler.
      Partner.SetValue(PartnerKereses_ByNev_SearchTextProperty, "");
     }
    }
   }

   /// <summary>
   /// The new list is assigned in every case, empty when the mode is cleared, so the list handler
   /// always runs and can clear the selection.
   /// </summary>
   public static void OnKivalasztottSzallitasiModPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    List<ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat> valaszthatoCimadatok = new List<ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat>();

    if (e.NewValue != null)
    {
     // Read at the moment the mode changes, so the partner Id must be set before the mode for its
     // addresses to be listed.
     Int64 PartnerId = (Int64)d.GetValue(PartnerIdProperty);
     ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod SzallitasiModValasztas = (ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod)e.NewValue;
     string SzallitasiModKod = SzallitasiModValasztas.SzallitasiModKod();
     Partner Partner = (Partner)d;

     // Edit mode offers only the current address, and only for "HA"/"RA"; import mode offers one
     // empty entry; new-address mode offers only "new address"; other modes list the partner's
     // stored addresses plus "new address".
     switch (Partner.AktualisUzemmod)
     {
      case Uzemmod.Modositas:
       // In edit mode, any delivery mode other than HA or RA gives an empty list.
       if (SzallitasiModValasztas.SzallitasiModKod() == "HA" ||
                   SzallitasiModValasztas.SzallitasiModKod() == "RA"
                  )
       {
        if (Partner.Cimadat != null)
        {
         // GetCimEntity builds a new entity on each call, so changing its KezbesitesiMod below
         // leaves the bound Cimadat alone.
         NemzetkoziCimekEntity CimekEntity = Partner.Cimadat.GetCimEntity();
         switch (CimekEntity.KezbesitesiMod)
         {
          case "HA":
          case "RA":
           CimekEntity.KezbesitesiMod = SzallitasiModKod;
           valaszthatoCimadatok.Add(new ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat(CimekEntity.Id, CimekEntity.CimadatDisplayText(), CimekEntity));
           break;
          default:
           CimekEntity.Megnevezes = "";
           CimekEntity.KezbesitesiMod = SzallitasiModKod;
           valaszthatoCimadatok.Add(new ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat(CimekEntity.Id, CimekEntity.CimadatDisplayText(), CimekEntity));
           break;
         }
        }
        else
        {
         // Selecting this empty entry leaves Cimadat as it is, because its entity is null and the
         // edit-mode selection branch then does nothing.
         valaszthatoCimadatok.Add(new ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat(0, "", null));
        }
       }
       break;
      case Uzemmod.ImportPartnerModositas:
       // The entry's content does not matter; selecting it shows the stored import address.
       valaszthatoCimadatok.Add(new ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat(0, "", null));
       break;
      case Uzemmod.UjCimRogzites:
       // In this mode only the new-address entry is offered, with its localised caption.
       valaszthatoCimadatok.Add(new ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat(0, Lokalizacio.Instance.GetUIString("UjCimadat"), null));
       break;
      default:
       using (NemzetkoziPartnerAdatokManager PartnerAdatokManager = new NemzetkoziPartnerAdatokManager(false))
       {
        // A partner with Id 0 gets only the new-address entry.
        if (PartnerId != 0)
        {
         // Example: a partner with one stored address for the mode gives two entries, that address
         // and new address, and the list handler preselects the stored one.
         foreach (NemzetkoziCimekEntity CimekEntity in PartnerAdatokManager.GetCimek(PartnerId, SzallitasiModKod))
         {
          valaszthatoCimadatok.Add(new ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat(CimekEntity.Id, CimekEntity.CimadatDisplayText(), CimekEntity));
         }
        }

        if (Partner.AktualisUzemmod != Uzemmod.Modositas)
        {
         valaszthatoCimadatok.Add(new ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat(0, Lokalizacio.Instance.GetUIString("UjCimadat"), null));
        }
       }
       break;
     }
    }

    d.SetValue(ValaszthatoCimadatokProperty, valaszthatoCimadatok);
   }

   public static void OnValaszthatoCimadatokPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    Partner Partner = d as Partner;
    if (Partner != null)
    {
     // One or two entries means either a single stored address plus "new", or only "new", so the
     // first one is preselected; more entries leave the user to choose.
     if (Partner.ValaszthatoCimadatok.Count() == 1 || Partner.ValaszthatoCimadatok.Count() == 2)
     {
      Partner.KivalasztottCimadat = Partner.ValaszthatoCimadatok[0];
     }
     else if (Partner.KivalasztottCimadat != null)
     {
      // Example: two stored addresses plus new address make three entries; a previous selection is
      // cleared, which also sets Cimadat to null through the selection handler.
      Partner.KivalasztottCimadat = null;
     }
    }
   }

   /// <summary>
   /// Each selection replaces Cimadat with a new object, subscribes OnCimadatChanged to it and
   /// raises CimadatChanged once, so PartnerChanged reflects the new address unless
   /// SetPartnerEsCimadat is running.
   /// </summary>
   public static void OnKivalasztottCimadatPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    if (e.NewValue == null)
    {
     // Clearing the selection clears the editable address too.
     d.SetValue(CimadatProperty, null);
     return;
    }

    Partner Partner = d as Partner;
    ValaszthatoCimadat VC = e.NewValue as ValaszthatoCimadat;
    // Partner and VC are used without null checks, so d must be a Partner and the value a
    // ValaszthatoCimadat.
    switch (Partner.AktualisUzemmod)
    {
     case Uzemmod.ImportPartnerModositas:
      // Import always shows the imported address, whatever entry was selected.
      ucNemzetkoziPartnerAdatokViewModel.Cimadat importCimadat = new ucNemzetkoziPartnerAdatokViewModel.Cimadat(Partner._importCimadat, Partner.CimadatTipus);
      Partner.Cimadat = importCimadat;
      importCimadat.CimadatChanged += Partner.OnCimadatChanged;
      importCimadat.RaiseEvent_CimadatChanged();
      Partner.OnNeedRevalidationOnImport();
      break;
     case Uzemmod.Modositas:
      NemzetkoziCimekEntity cimekEntity = VC.CimekEntity;
      // An entry with no entity, such as the empty placeholder, leaves Cimadat unchanged.
      if (cimekEntity != null)
      {
       ucNemzetkoziPartnerAdatokViewModel.Cimadat cimadat = new ucNemzetkoziPartnerAdatokViewModel.Cimadat(cimekEntity, Partner.CimadatTipus);
       Partner.Cimadat = cimadat;
       cimadat.CimadatChanged += Partner.OnCimadatChanged;
       cimadat.RaiseEvent_CimadatChanged();
      }
      break;
     default:
      using (NemzetkoziPartnerAdatokManager PartnerAdatokManager = new NemzetkoziPartnerAdatokManager(false))
      {
       // The Id is the stored address key; 0 means the new-address entry.
       Int64 CimadatId = VC.Id;
       // The stored version is used when it exists; the "new address" entry (Id 0) falls back to
       // its own entity, which is null, giving an empty address.
       NemzetkoziCimekEntity letezoCimekEntity = PartnerAdatokManager.GetCim(CimadatId);
       if (letezoCimekEntity == null)
       {
        letezoCimekEntity = VC.CimekEntity;
       }
       // With a null entity, the Cimadat constructor gives an empty address with postcode "0".
       ucNemzetkoziPartnerAdatokViewModel.Cimadat letezoCimadat = new ucNemzetkoziPartnerAdatokViewModel.Cimadat(letezoCimekEntity, Partner.CimadatTipus);
       Partner.Cimadat = letezoCimadat;
       letezoCimadat.CimadatChanged += Partner.OnCimadatChanged;
       letezoCimadat.RaiseEvent_CimadatChanged();
      }
      break;
    }
   }

   public static void OnCimadatPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
   }
   #endregion

   #endregion

   #region Szallitasi modok

   /// <summary>
   /// Assigning the mode runs its handler, which rebuilds the address list whenever the value
   /// differs from the current one.
   /// </summary>
   public void ValaszthatoSzallitasiModokBeallitasa()
   {
    KivalasztottSzallitasiMod =
        new SzallitasiMod(ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok.Hazhozkezbesites,
        _captions.SzallitasModjaHazhozKezbesitesCaption);
   }
   #endregion

   /// <summary>
   /// Fills partner fields and picks or creates the address. The Folyamatban flag suppresses change
   /// events and revalidation handlers until finally, which raises PartnerChanged exactly once,
   /// also on early return.
   /// </summary>
   private void SetPartnerEsCimadat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity, NemzetkoziCimekEntity nemzetkoziCimekEntity)
   {
    // A selection or lookup that arrives while fields are being filled is ignored rather than
    // nested.
    if (SetPartnerEsCimadatFolyamatban) return;

    SetPartnerEsCimadatFolyamatban = true;
    try
    {
     if (nemzetkoziPartnerEntity == null)
     {
      return;
     }

     // Setting PartnerId does not rebuild the address list, since its handler is empty; the list
     // built earlier is the one searched below.
     SetValue(PartnerIdProperty, nemzetkoziPartnerEntity.Id);
     SetValue(PartnerNevProperty, nemzetkoziPartnerEntity.Nev);
     // feladói környezetben a feladó szervezet neve mindig a bejelentkezett felhasználó neve
     if (this.CimadatTipus == Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Felado)
     {
      SetValue(SzervezetNevProperty, App.Current.AktualisFelhasznalo.FelhasznaloNev);
     }
     else
     {
      SetValue(SzervezetNevProperty, nemzetkoziPartnerEntity.SzervezetNev);
     }

     SetValue(EmailProperty, nemzetkoziPartnerEntity.Email);
     SetValue(TelefonszamProperty, nemzetkoziPartnerEntity.Telefonszam);
     SetValue(FaxProperty, nemzetkoziPartnerEntity.Fax);
     // Skipped when the flag is off, so the form keeps whatever was typed or preset in this field.
     if (this._ugyfeladat1InicializalasAPartnerTorzsbol)
     {
      SetValue(Ugyfeladat1Property, nemzetkoziPartnerEntity.Ugyfeladat1);
     }
     if (_ugyfeladat2InicializalasAPartnerTorzsbol)
     {
      SetValue(Ugyfeladat2Property, nemzetkoziPartnerEntity.Ugyfeladat2);
     }
     // Written with SetValue, so the stored code keeps the case it has in the entity; the code
     // handler returns early because the flag is set.
     SetValue(PartnerKodProperty, nemzetkoziPartnerEntity.PartnerKod);

     // cím nélkül csak általános üzemmódban vesszük a partner első címét
     if (nemzetkoziCimekEntity == null)
     {
      Uzemmod Uzemmod = AktualisUzemmod;
      if (Uzemmod != Uzemmod.Altalanos)
      {
       return;
      }

      if (nemzetkoziPartnerEntity.Cimek == null || !nemzetkoziPartnerEntity.Cimek.Any())
      {
       return;
      }
      // Takes the first address in the partner's collection order.
      nemzetkoziCimekEntity = nemzetkoziPartnerEntity.Cimek.ElementAt(0);
     }

     // Cleared first so a selection from an earlier partner is not kept; if one existed, the
     // selection handler also sets Cimadat to null.
     KivalasztottCimadat = null;
     if (ValaszthatoCimadatok != null)
     {
      foreach (ValaszthatoCimadat vc in ValaszthatoCimadatok)
      {
       // Keeps the last matching entry if several match.
       if (nemzetkoziCimekEntity.EgyezoCimadat(vc.CimekEntity))
       {
        // Each assignment runs the selection handler, which builds a new Cimadat for the entry;
        // its CimadatChanged is muted by the flag.
        KivalasztottCimadat = vc;
       }
      }
     }

     if (KivalasztottCimadat == null)
     {
      // With no matching entry, the given address is shown as its own Cimadat and nothing is
      // selected in the list.
      this.Cimadat = new ucNemzetkoziPartnerAdatokViewModel.Cimadat(nemzetkoziCimekEntity, CimadatTipus);
      this.Cimadat.CimadatChanged += OnCimadatChanged;
     }
     else if (nemzetkoziCimekEntity.Irsz != "" &&
         !nemzetkoziCimekEntity.EgyezoCimadat(KivalasztottCimadat.CimekEntity))
     {
      this.Cimadat = new ucNemzetkoziPartnerAdatokViewModel.Cimadat(nemzetkoziCimekEntity, CimadatTipus);
      this.Cimadat.CimadatChanged += OnCimadatChanged;
     }
    }
    finally
    {
     SetPartnerEsCimadatFolyamatban = false;
     // Raised after the flag is cleared; otherwise RaiseEvent_PartnerChanged would return at once.
     RaiseEvent_PartnerChanged();
    }
   }

   /// <summary>
   /// Address validity is checked first; an invalid or missing address makes the partner invalid
   /// without checking its fields, but ValidateAll still runs so the errors show.
   /// </summary>
   public Boolean ErvenyesPartnerEsCimadat()
   {
    bool ErvenyesPartner = false;
    // A null Cimadat or an invalid address skips the partner check and leaves the result false.
    if (this.Cimadat != null && this.Cimadat.ErvenyesCimadat())
    {
     Func<Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus> ellenorzesTipusFactory = () =>
     {
      switch (this.AktualisUzemmod)
      {
       case Uzemmod.ImportPartnerModositas:
        // Uses EllenorzesTipus.PartnerImportalas here, while the PartnerKod rule maps the same mode to
        // PartnerImportModositas.
        return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerImportalas;
       case Uzemmod.UjPartnerRogzites:
        return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.UjPartner;
       case Uzemmod.Modositas:
        return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerModositas;
       default:
        return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerRogzites;
      }
     };

     // Checks the entity built by GetPartnerEntity, not the per-field messages of the indexer.
     ErvenyesPartner = ErvenyesPartnerAdatok(ellenorzesTipusFactory());
    }
    this.Validator.ValidateAll();
    return ErvenyesPartner;
   }

   /// <summary>
   /// Megmondja, hogy a partner adatai érvényesek-e a megadott ellenőrzési típus szerint
   /// </summary>
   /// <param name="EllenorzesTipus"></param>
   /// <returns></returns>
   public Boolean ErvenyesPartnerAdatok(Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus EllenorzesTipus)
   {
    return NemzetkoziPartnerEllenorzes.ErvenyesPartnerAdat(GetPartnerEntity(), EllenorzesTipus);
   }

   /// <summary>
   /// Sorszam carries the import row number and is 0 outside import mode.
   /// </summary>
   NemzetkoziPartnerEntity GetPartnerEntity()
   {
    return new NemzetkoziPartnerEntity()
    {
     Email = this.Email,
     Id = this.PartnerId,
     Nev = this.PartnerNev,
     SzervezetNev = this.SzervezetNev,
     PartnerKod = this.PartnerKod,
     Telefonszam = this.Telefonszam,
     Fax = this.Fax,
     Ugyfeladat1 = this.Ugyfeladat1,
     Ugyfeladat2 = this.Ugyfeladat2,
     Sorszam = _importSorszam
    };
   }

   /// <summary>
   /// An invalid partner on leaving the code box reruns the code lookup at once, skipping the
   /// debounce.
   /// </summary>
   internal void PartnerKodLostFocus()
   {
    if (!this.ErvenyesPartnerEsCimadat())
    {
     // Uses the last code held in PartnerKodTimerNewValue; if no code was typed in a lookup mode
     // it is null and no lookup runs, though PartnerChanged and validation still do.
     this.PartnerKodPropertyChanged(this, EventArgs.Empty);
    }
   }
  }
 }
}
