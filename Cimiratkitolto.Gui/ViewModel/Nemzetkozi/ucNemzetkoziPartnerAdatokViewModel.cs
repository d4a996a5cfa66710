/*
 * View model behind the international partner and address panel. The constructor builds a nested
 * Partner for the given mode, sets visibility and enabled flags to match that mode, and forwards
 * the Partner's change notifications through its own PartnerChanged event. SavePartnerEsCimadat
 * turns the current Partner and Cimadat into entities and returns them unsaved, saves them
 * directly, or asks the user and finishes in CimadatMentesAnswerProcess. The
 * CimadatMentesAnswerProcess fields carry the pending save across that dialog. Narrowing the
 * delivery modes always ends on home delivery.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Windows.Controls;
using System.Windows;
using Telerik.Windows.Controls;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using System.Windows.Threading;

using Cimiratkitolto.Logic.Nemzetkozi;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
 public partial class ucNemzetkoziPartnerAdatokViewModel : DependencyObject, INotifyPropertyChanged
 {
  #region Private fields
  /// <summary>
  /// These six fields hold the arguments of a pending save between SavePartnerEsCimadat showing the
  /// confirmation dialog and CimadatMentesAnswerProcess handling the answer. A second save that
  /// reaches the dialog before the first one is answered overwrites them.
  /// </summary>
  private bool CimadatMentesAnswerProcess_CimadatMegjegyzesUpdate;
  private NemzetkoziCimekEntity _cimadatMentesAnswerProcessNemzetkoziCimekEntity;
  private NemzetkoziPartnerEntity CimadatMentesAnswerProcess_PartnerEntity;
  private bool CimadatMentesAnswerProcess_CanSaveAsNewPartner;
  private bool CimadatMentesAnswerProcess_Ugyfeladat1Update;
  private bool CimadatMentesAnswerProcess_Ugyfeladat2Update;
  /// <summary>
  /// Constructor flags, passed unchanged into whichever Partner the constructor creates.
  /// </summary>
  private bool Ugyfeladat1InicializalasAPartnerTorzsbol;
  private bool Ugyfeladat2InicializalasAPartnerTorzsbol;
  #endregion

  #region Dependency properties

  public static DependencyProperty AktualisUzemmodProperty = DependencyProperty.Register("AktualisUzemmod",
    typeof(Uzemmod), typeof(ucNemzetkoziPartnerAdatokViewModel));

  public static DependencyProperty PartnerKeresesVisibilityProperty = DependencyProperty.Register("PartnerKeresesVisibility",
      typeof(Visibility), typeof(ucNemzetkoziPartnerAdatokViewModel));

  public static DependencyProperty PartnerKodTextBoxVisibilityProperty = DependencyProperty.Register("PartnerKodTextBoxVisibility",
      typeof(Visibility), typeof(ucNemzetkoziPartnerAdatokViewModel));

  public static DependencyProperty IsEnabledProperty = DependencyProperty.Register("IsEnabled",
    typeof(bool), typeof(ucNemzetkoziPartnerAdatokViewModel));

  public static DependencyProperty CimadatokVisibilityProperty = DependencyProperty.Register("CimadatokVisibility",
      typeof(Visibility), typeof(ucNemzetkoziPartnerAdatokViewModel));

  public static DependencyProperty PartnerProperty = DependencyProperty.Register("Partner",
      typeof(Partner), typeof(ucNemzetkoziPartnerAdatokViewModel));

  public static DependencyProperty CaptionsProperty = DependencyProperty.Register("Captions",
      typeof(Captions), typeof(ucNemzetkoziPartnerAdatokViewModel));

  public static DependencyProperty SzervezetNevIsEnabledProperty = DependencyProperty.Register("SzervezetNevIsEnabled",
    typeof(bool), typeof(ucNemzetkoziPartnerAdatokViewModel));

  #endregion

  #region Properties
  public bool SzervezetNevIsEnabled
  {
   get { return (bool)GetValue(SzervezetNevIsEnabledProperty); }
   set { SetValue(SzervezetNevIsEnabledProperty, value); }
  }

  /// <summary>
  /// Proxies the flag on the current Partner: reads return false, and writes are dropped, while no
  /// Partner is set.
  /// </summary>
  public bool IsPartnerkodBlocked
  {
   get
   {
    var partnerVM = GetValue(PartnerProperty) as Partner;

    return (partnerVM != null && partnerVM.IsPartnerkodBlocked);
   }
   set
   {
    var partnerVM = GetValue(PartnerProperty) as Partner;
    if (partnerVM != null)
    {
     partnerVM.IsPartnerkodBlocked = value;
    }
   }
  }

  public Partner PartnerVM
  {
   get
   {
    return this.GetValue(PartnerProperty) as Partner;
   }
  }

  /// <summary>
  /// Caption and CaptionVisibility are plain properties without change notification.
  /// CaptionVisibility is computed once in the constructor and does not follow later changes to
  /// Caption.
  /// </summary>
  public string Caption { get; set; }

  public Visibility CaptionVisibility { get; set; }


  /// <summary>
  /// Fixed at Collapsed, so any debug controls bound to it stay hidden.
  /// </summary>
  public Visibility DebugControlVisibility { get { return Visibility.Collapsed; } }
  #endregion

  #region Constructor
  /// <summary>
  /// Sets the common flags, the Captions for the address type and the mode, then builds the Partner
  /// for that mode. Which entities the Partner receives, and whether the search box or the partner
  /// code box is visible, depends on the case below. The Partner is stored before
  /// IsPartnerkodBlocked is reset, because that setter writes through to the stored Partner.
  /// </summary>
  public ucNemzetkoziPartnerAdatokViewModel(Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus cimadatTipusa, Uzemmod uzemmod,
    NemzetkoziPartnerEntity nemzetkoziPartnerEntity, NemzetkoziCimekEntity nemzetkoziCimekEntity,
    bool ugyfeladat1InicializalasAPartnerTorzsbol, bool ugyfeladat2InicializalasAPartnerTorzsbol, bool kuldemenyRogzitesModositas)
  {
   this.Ugyfeladat1InicializalasAPartnerTorzsbol = ugyfeladat1InicializalasAPartnerTorzsbol;
   this.Ugyfeladat2InicializalasAPartnerTorzsbol = ugyfeladat2InicializalasAPartnerTorzsbol;

   SetValue(IsEnabledProperty, true);
   SzervezetNevIsEnabled = true;
   // Caption has not been set at this point, so this always yields Collapsed.
   CaptionVisibility = String.IsNullOrEmpty(Caption) ? Visibility.Collapsed : Visibility.Visible;

   SetValue(CaptionsProperty, new Captions(cimadatTipusa));
   SetValue(AktualisUzemmodProperty, uzemmod);

   Partner Partner = null;
   switch (uzemmod)
   {
    // View-only mode loads both entities, shows the code box instead of the search, and disables
    // the whole panel through IsEnabled.
    case Uzemmod.Megtekintes:
     Partner = new Partner(cimadatTipusa, (Captions)GetValue(CaptionsProperty), uzemmod, nemzetkoziPartnerEntity, nemzetkoziCimekEntity, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol);
     SetValue(PartnerKeresesVisibilityProperty, Visibility.Hidden);
     SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Visible);
     SetValue(CimadatokVisibilityProperty, Visibility.Visible);
     SetValue(IsEnabledProperty, false);
     break;
    case Uzemmod.ImportPartnerModositas:
     Partner = new Partner(cimadatTipusa, (Captions)GetValue(CaptionsProperty), uzemmod, nemzetkoziPartnerEntity, nemzetkoziCimekEntity, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol);
     SetValue(PartnerKeresesVisibilityProperty, Visibility.Hidden);
     SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Visible);
     SetValue(CimadatokVisibilityProperty, Visibility.Visible);
     break;
    // General mode shows the partner search. An address is loaded only when both entities are
    // given; otherwise the Partner gets the partner entity with a null address.
    case Uzemmod.Altalanos:
     if (nemzetkoziPartnerEntity != null && nemzetkoziCimekEntity != null)
     {
      Partner = new Partner(cimadatTipusa, (Captions)GetValue(CaptionsProperty), uzemmod, nemzetkoziPartnerEntity,
        nemzetkoziCimekEntity,
        this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol);
      SetValue(PartnerKeresesVisibilityProperty, Visibility.Visible);
      SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Hidden);
      SetValue(CimadatokVisibilityProperty, Visibility.Visible);

      // When editing an existing consignment, the two client fields and the address remark are
      // taken from the passed entities, overriding anything the Partner constructor set for them.
      if (kuldemenyRogzitesModositas)
      {
       Partner.Ugyfeladat1 = nemzetkoziPartnerEntity.Ugyfeladat1;
       Partner.Ugyfeladat2 = nemzetkoziPartnerEntity.Ugyfeladat2;
      }

      if (kuldemenyRogzitesModositas && Partner.Cimadat != null)
      {
       Partner.Cimadat.Megjegyzes = nemzetkoziCimekEntity.Megjegyzes;
      }
     }
     else
     {
      Partner = new Partner(cimadatTipusa, (Captions)GetValue(CaptionsProperty), uzemmod, nemzetkoziPartnerEntity,
        null, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol);
      SetValue(PartnerKeresesVisibilityProperty, Visibility.Visible);
      SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Hidden);
      SetValue(CimadatokVisibilityProperty, Visibility.Visible);
     }

     // feladói környezetben a feladó szervezet neve mindig a bejelentkezett felhasználó neve
     if (cimadatTipusa == Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Felado && Partner != null)
     {
      Partner.SzervezetNev = App.Current.AktualisFelhasznalo.FelhasznaloNev;
      SzervezetNevIsEnabled = false;
     }
     break;
    // New-partner mode passes no entities, so the Partner starts empty.
    case Uzemmod.UjPartnerRogzites:
     Partner = new Partner(cimadatTipusa, (Captions)GetValue(CaptionsProperty), uzemmod, null, null, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol);
     SetValue(PartnerKeresesVisibilityProperty, Visibility.Hidden);
     SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Visible);
     SetValue(CimadatokVisibilityProperty, Visibility.Visible);

     break;
    // New-address mode does not pass the address entity. CimadatokVisibility is not set here, so
    // it keeps its default value, Visible, the first Visibility member.
    case Uzemmod.UjCimRogzites:
     Partner = new Partner(cimadatTipusa, (Captions)GetValue(CaptionsProperty), uzemmod, nemzetkoziPartnerEntity, null, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol);
     SetValue(PartnerKeresesVisibilityProperty, Visibility.Hidden);
     SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Visible);
     break;
    case Uzemmod.Modositas:
     Partner = new Partner(cimadatTipusa, (Captions)GetValue(CaptionsProperty), uzemmod, nemzetkoziPartnerEntity, nemzetkoziCimekEntity, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol);
     SetValue(PartnerKeresesVisibilityProperty, Visibility.Hidden);
     SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Visible);
     SetValue(CimadatokVisibilityProperty, Visibility.Visible);
     break;
   }
   // The Partner is stored, then subscribed. OnPartnerChanged is then called once directly with
   // arguments built from the new Partner, which runs the mode-dependent validation.
   SetValue(PartnerProperty, Partner);

   IsPartnerkodBlocked = false;

   if (Partner != null)
   {
    Partner.PartnerChanged += OnPartnerChanged;
    OnPartnerChanged(Partner, new PartnerChangedEventArgs(Partner));
   }
  }
  #endregion

  #region AktualisUzemmod
  public Uzemmod AktualisUzemmod
  {
   get { return (Uzemmod)GetValue(AktualisUzemmodProperty); }
   set { SetValue(AktualisUzemmodProperty, value); }
  }
  public enum Uzemmod { Altalanos, UjPartnerRogzites, UjCimRogzites, Modositas, Megtekintes, ImportPartnerModositas }
  #endregion

  #region Events

  public event PropertyChangedEventHandler PropertyChanged;
  /// <summary>
  /// Copies the handler to a local first, so that a handler removed between the null check and the
  /// call cannot cause a call through null.
  /// </summary>
  protected void OnPropertyChanged(string name)
  {
   PropertyChangedEventHandler handler = PropertyChanged;
   if (handler != null)
   {
    handler(this, new PropertyChangedEventArgs(name));
   }
  }

  #endregion

  #region Partner-Cimadat

  /// <summary>
  /// Delegates to the current Partner's RaiseEvent_PartnerChanged and does nothing while no Partner
  /// is set.
  /// </summary>
  public void RaiseEvent_PartnerChanged()
  {
   if (GetValue(PartnerProperty) != null)
   {
    ((Partner)GetValue(PartnerProperty)).RaiseEvent_PartnerChanged();
   }
  }

  /// <summary>
  /// Ignores the allowed list and always selects home delivery ("HA") on the current Partner; it
  /// does nothing without a Partner. The string overload converts the codes first, so an unknown
  /// code throws before anything changes. The params overload turns its array into a list, which
  /// binds to this enum overload.
  /// </summary>
  public void SzukitValaszthatoSzallitasiModok(IEnumerable<Partner.SzallitasiModok> engedelyezettSzallitasiModok)
  {
   Partner Partner = (Partner)GetValue(PartnerProperty);
   if (Partner == null)
   {
    return;
   }
   Partner.KivalasztottSzallitasiMod = SzallitasiMod.CreateSzallitasiMod("HA");
  }

  public void SzukitValaszthatoSzallitasiModok(IEnumerable<string> engedelyezettSzallitasiModok)
  {
   SzukitValaszthatoSzallitasiModok(SzallitasiMod.SzallModFromString(engedelyezettSzallitasiModok));
  }

  public void SzukitValaszthatoSzallitasiModok(params Partner.SzallitasiModok[] engedelyezettSzallitasiModok)
  {
   SzukitValaszthatoSzallitasiModok(engedelyezettSzallitasiModok.ToList());
  }

  #region PartnerChanged
  public delegate void PartnerChangedEventHandler(Object source, PartnerChangedEventArgs e);

  public event PartnerChangedEventHandler PartnerChanged;

  /// <summary>
  /// Re-raises with the original source and arguments, so subscribers see the Partner as the
  /// sender, not this view model.
  /// </summary>
  private void OnPartnerChanged(Object source, PartnerChangedEventArgs e)
  {
   if (PartnerChanged != null)
   {
    PartnerChanged(source, e);
   }
  }
  #endregion

  #region SavePartnerEsCimadat
  /// <summary>
  /// Requires a Partner with a non-null Cimadat; both are read here without checks. Returns
  /// PartnerEntity whether or not anything was saved; the address is attached to its Cimek only on
  /// the unsaved path.
  /// </summary>
  public NemzetkoziPartnerEntity SavePartnerEsCimadat(bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool cimadatMegjegyzesUpdate)
  {
   #region Cél
   /*
    * szándék: 
    *  - - a kapott feladó/címzett Partner objektumból feladó Partner objektum létrehozása
    *  - - a kapott feladó/címzett Partner objektumból feladó Cím objektum létrehozása
    *  - - Partner és Cím mentése
    *  - - a Partner-objektumban és a Cimadat objektumban a Partner és a Cím adatainak beállítása:
    *          - - Feladó/Címzett Partner.Id átállítása mentés hatására létrejött Id-ra
    *          - - Feladó/Címzett Cím.Id átállítása mentés hatására létrejött Id-ra
    */
   #endregion Cél

   #region Feladat/Címzett Partner objektum létrehozása
   Partner Partner = (Partner)GetValue(PartnerProperty);
   NemzetkoziPartnerEntity PartnerEntity = new NemzetkoziPartnerEntity()
   {
    Email = Partner.Email,
    Id = Partner.PartnerId,
    Nev = Partner.PartnerNev,
    SzervezetNev = Partner.SzervezetNev,
    PartnerKod = Partner.PartnerKod,
    Telefonszam = Partner.Telefonszam,
    Fax = Partner.Fax,
    Ugyfeladat1 = Partner.Ugyfeladat1,
    Ugyfeladat2 = Partner.Ugyfeladat2
   };
   #endregion Feladat/Címzett Partner objektum létrehozása

   #region Feladat/Címzett Cím objektum létrehozása
   NemzetkoziCimekEntity CimekEntity = new NemzetkoziCimekEntity()
   {
    Id = (long)Partner.Cimadat.GetValue(Cimadat.IdProperty),
    OrszagKod = Partner.Cimadat.OrszagKod,
    Telepules = Partner.Cimadat.Telepules,
    Irsz = Partner.Cimadat.Iranyitoszam,
    Cim = Partner.Cimadat.Cim,
    KezbesitesiMod = "HA",
    Megnevezes = "",
    PartnerId = Partner.PartnerId,
    Megjegyzes = Partner.Cimadat.Megjegyzes,
   };
   #endregion

   // When the partner-register setting PartnertorzsEpites is off, nothing is saved. The address is
   // attached to the partner entity's Cimek and returned, and the view model's Ids stay unchanged.
   BeallitasokManager beallitasokManager = new BeallitasokManager();
   if (!beallitasokManager.GetAlapbeallitasok().PartnertorzsEpites)
   {
    PartnerEntity.Cimek = new List<NemzetkoziCimekEntity>();
    PartnerEntity.Cimek.Add(CimekEntity);
    return PartnerEntity;
   }

   #region ModositottPartnerVagyCimadat
   NemzetkoziPartnerAdatokManager Manager = new NemzetkoziPartnerAdatokManager(false);
   bool PartnerModositottMar = false;
   bool CimModositottMar = false;
   bool CimadatHozzaadottKentModositottAPartnerhez = false;

   // The manager sets three out flags: whether the partner or the address counts as modified, and
   // whether the changed address may instead be saved as a new one. The dialog choice below
   // depends on these flags.
   Manager.ModositottPartnerVagyCimadat(PartnerEntity, CimekEntity, out PartnerModositottMar, out CimModositottMar, Ugyfeladat1Update, Ugyfeladat2Update, cimadatMegjegyzesUpdate,
                                        out CimadatHozzaadottKentModositottAPartnerhez);
   #endregion ModositottPartnerVagyCimadat
   // The confirmation dialog is non-modal from this method's point of view: the partner and
   // address are saved later in CimadatMentesAnswerProcess, so the Id copy-back below runs before
   // that save and sees the Ids as they were before saving; the callback copies them back again.
   if (PartnerModositottMar || CimModositottMar)
   {
    DialogParameters dp = null;
    // Uses a different localized question when the address may also be saved as new. In both cases
    // the OK and Cancel buttons get the localized IGEN and NEM texts.
    if (CimadatHozzaadottKentModositottAPartnerhez)
    {
     dp = new DialogParameters()
     {
      Content = Lokalizacio.Instance.GetUIString("CimadatokModosultakUjkentVagyModositottkent"),
      OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
      CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM")
     };
    }
    else
    {
     dp = new DialogParameters()
     {
      Content = Lokalizacio.Instance.GetUIString("CimadatokModosultakMentes"),
      OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
      CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM")
     };
    }

    // a válasz feldolgozása a CimadatMentesAnswerProcess-ben történik
    CimadatMentesAnswerProcess_CanSaveAsNewPartner = CimadatHozzaadottKentModositottAPartnerhez;
    CimadatMentesAnswerProcess_PartnerEntity = PartnerEntity;
    this._cimadatMentesAnswerProcessNemzetkoziCimekEntity = CimekEntity;
    CimadatMentesAnswerProcess_Ugyfeladat1Update = Ugyfeladat1Update;
    CimadatMentesAnswerProcess_Ugyfeladat2Update = Ugyfeladat2Update;
    CimadatMentesAnswerProcess_CimadatMegjegyzesUpdate = cimadatMegjegyzesUpdate;

    App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Confirm, new Action<WindowClosedEventArgs>(CimadatMentesAnswerProcess));
   }
   else
   {
    // When nothing counts as modified, the entities are saved straight away with the same flags,
    // without asking.
    Manager.SavePartnerEsCimadat(PartnerEntity, CimekEntity, false, Ugyfeladat1Update, Ugyfeladat2Update, cimadatMegjegyzesUpdate);
   }

   // Copies the partner Id back from the entity. For example, a Partner with PartnerId 0 whose
   // entity holds 42 at this point ends up with PartnerId 42.
   if (Partner.PartnerId == 0 || Partner.PartnerId != PartnerEntity.Id)
   {
    Partner.PartnerId = PartnerEntity.Id;
   }

   if (Partner.Cimadat != null && Partner.Cimadat.Id == 0 || Partner.Cimadat.Id != CimekEntity.Id)
   {
    Partner.Cimadat.Id = CimekEntity.Id;
   }

   return PartnerEntity;
  }

  /// <summary>
  /// Dialog callback. OK updates the stored partner and address; Cancel, or a window closed with a
  /// null DialogResult, saves them as new only when the manager allowed that, and otherwise stores
  /// nothing. The remark flag is not passed to the update. In every case the Ids from the held
  /// entities are written back to the current Partner and its Cimadat.
  /// </summary>
  public void CimadatMentesAnswerProcess(WindowClosedEventArgs result)
  {
   NemzetkoziPartnerAdatokManager Manager = new NemzetkoziPartnerAdatokManager(false);
   if (result.DialogResult != null && result.DialogResult == true)
   {
    Manager.UpdatePartnerEsCimadat(CimadatMentesAnswerProcess_PartnerEntity, _cimadatMentesAnswerProcessNemzetkoziCimekEntity,
     CimadatMentesAnswerProcess_Ugyfeladat1Update, CimadatMentesAnswerProcess_Ugyfeladat2Update);
   }
   else if (CimadatMentesAnswerProcess_CanSaveAsNewPartner)
   {
    Manager.SavePartnerEsCimadat(CimadatMentesAnswerProcess_PartnerEntity, _cimadatMentesAnswerProcessNemzetkoziCimekEntity, false,
        CimadatMentesAnswerProcess_Ugyfeladat1Update, CimadatMentesAnswerProcess_Ugyfeladat2Update,
        CimadatMentesAnswerProcess_CimadatMegjegyzesUpdate);
   }

   Partner partnerVM = PartnerVM;
   if (partnerVM != null)
   {
    partnerVM.PartnerId = CimadatMentesAnswerProcess_PartnerEntity.Id;
    if (partnerVM.Cimadat != null)
    {
     partnerVM.Cimadat.Id = _cimadatMentesAnswerProcessNemzetkoziCimekEntity.Id;
    }
   }
  }
  #endregion

  #region Public functions

  /// <summary>
  /// Forwards the search box losing focus to the Partner; ignored while no Partner is set.
  /// </summary>
  public void PartnerKeresesLostFocus()
  {
   if (GetValue(PartnerProperty) == null)
   {
    return;
   }

   ((Partner)GetValue(PartnerProperty)).PartnerKeresesLostFocus();
  }

  #endregion

  /// <summary>
  /// Returns the same object PartnerChanged listeners receive: a NemzetkoziPartner copy for a valid
  /// Partner, or null when there is no Partner or validation fails for the current mode.
  /// </summary>
  public NemzetkoziPartner GetPartner()
  {
   return new PartnerChangedEventArgs((Partner)GetValue(PartnerProperty)).Partner;
  }
  #endregion
 }
}
