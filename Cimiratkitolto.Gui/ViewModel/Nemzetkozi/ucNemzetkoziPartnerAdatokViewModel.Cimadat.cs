/*
 * Holds one editable international address as WPF dependency properties. It checks the address
 * field by field through NemzetkoziPartnerEllenorzes and reports every edit of its five text
 * fields through the CimadatChanged event. The constructor fills the country picker list first,
 * then copies either an existing NemzetkoziCimekEntity or blank defaults into the properties. Each
 * property-changed callback raises CimadatChanged, whose arguments carry a fresh address entity
 * only when the whole address passes ErvenyesCimadat, and null otherwise. GetCimEntity turns the
 * current values back into an entity for validation and saving.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Nemzetkozi;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
 public partial class ucNemzetkoziPartnerAdatokViewModel : DependencyObject, INotifyPropertyChanged
 {
  public class Cimadat : DependencyObject, IDataErrorInfo
  {
   /// <summary>
   /// Address type given to the constructor. It is passed to the country code and postal code
   /// checks and to ErvenyesCimadat, so the same values can pass or fail depending on it.
   /// </summary>
   private Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus cimadatTipus;
   private readonly CimAdatokManager _cimadatManager = CimAdatokManager.GetInstance();

   #region Dependency properties
   /// <summary>
   /// Id and PartnerId are registered without metadata, so they start at 0 and their changes raise
   /// no CimadatChanged.
   /// </summary>
   public static DependencyProperty IdProperty = DependencyProperty.Register("Id", typeof(long), typeof(ucNemzetkoziPartnerAdatokViewModel.Cimadat));

   /// <summary>
   /// Each of the five string properties has a change callback that raises CimadatChanged; WPF
   /// calls it only when the new value differs from the old one.
   /// </summary>
   public static DependencyProperty IranyitoszamProperty = DependencyProperty.Register("Iranyitoszam",
        typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Cimadat), new PropertyMetadata(OnIranyitoszamPropertyChanged));

   public static DependencyProperty TelepulesProperty = DependencyProperty.Register("Telepules",
        typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Cimadat), new PropertyMetadata(OnTelepulesPropertyChanged));

   public static DependencyProperty CimProperty = DependencyProperty.Register("Cim",
        typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Cimadat), new PropertyMetadata(OnCimPropertyChanged));

   public static DependencyProperty MegjegyzesProperty = DependencyProperty.Register("Megjegyzes",
    typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Cimadat), new PropertyMetadata(OnMegjegyzesPropertyChanged));

   public static DependencyProperty OrszagKodProperty = DependencyProperty.Register("OrszagKod",
    typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.Cimadat), new PropertyMetadata(OnOrszagKodPropertyChanged));

   public static DependencyProperty PartnerIdProperty = DependencyProperty.Register("PartnerId", typeof(long), typeof(ucNemzetkoziPartnerAdatokViewModel.Cimadat));

   /// <summary>
   /// Country list for the picker. SetValaszthatoOrszagok replaces it as a whole; it is not edited
   /// in place here.
   /// </summary>
   public static readonly DependencyProperty ValaszthatoOrszagokProperty =
       DependencyProperty.Register("ValaszthatoOrszagok", typeof(List<ucNemzetkoziPartnerAdatokViewModel.Orszag>), typeof(ucNemzetkoziPartnerAdatokViewModel.Cimadat), new PropertyMetadata(null));
   #endregion

   #region Constructor
   /// <summary>
   /// Builds the country list before any value is set. With a null entity the postal code starts as
   /// "0" and the other texts as empty strings, while Id and PartnerId keep 0; otherwise every
   /// field, including Id and PartnerId, is copied from the entity. The SetValue calls here do
   /// trigger the change callbacks, but no handler can be attached to CimadatChanged yet, so the
   /// event reaches no one.
   /// </summary>
   public Cimadat(NemzetkoziCimekEntity nemzetkoziCimekEntity, Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus cimadatTipus)
   {
    this.cimadatTipus = cimadatTipus;
    SetValaszthatoOrszagok();

    if (nemzetkoziCimekEntity == null)
    {
     SetValue(IranyitoszamProperty, "0");
     SetValue(TelepulesProperty, "");

     SetValue(OrszagKodProperty, "");

     SetValue(CimProperty, "");
     SetValue(MegjegyzesProperty, "");
    }
    else
    {
     SetValue(IdProperty, nemzetkoziCimekEntity.Id);
     SetValue(IranyitoszamProperty, nemzetkoziCimekEntity.Irsz);
     SetValue(TelepulesProperty, nemzetkoziCimekEntity.Telepules);
     SetValue(CimProperty, nemzetkoziCimekEntity.Cim);
     SetValue(OrszagKodProperty, nemzetkoziCimekEntity.OrszagKod);
     SetValue(PartnerIdProperty, nemzetkoziCimekEntity.PartnerId);
     SetValue(MegjegyzesProperty, nemzetkoziCimekEntity.Megjegyzes);
    }
   }
   #endregion

   #region Dependency properties wrappers
   public string Iranyitoszam
   {
    get { return (String)GetValue(IranyitoszamProperty); }
    set { SetValue(IranyitoszamProperty, value); }
   }

   public string Telepules
   {
    get { return (String)GetValue(TelepulesProperty); }
    set { SetValue(TelepulesProperty, value); }
   }

   public List<ucNemzetkoziPartnerAdatokViewModel.Orszag> ValaszthatoOrszagok
   {
    get { return (List<ucNemzetkoziPartnerAdatokViewModel.Orszag>)GetValue(ValaszthatoOrszagokProperty); }
    set { SetValue(ValaszthatoOrszagokProperty, value); }
   }

   public string OrszagKod
   {
    get { return (String)GetValue(OrszagKodProperty); }
    set { SetValue(OrszagKodProperty, value); }
   }

   public string Cim
   {
    get { return (String)GetValue(CimProperty); }
    set { SetValue(CimProperty, value); }
   }

   public string Megjegyzes
   {
    get { return (String)GetValue(MegjegyzesProperty); }
    set { SetValue(MegjegyzesProperty, value); }
   }

   /// <summary>
   /// Writable so that the save code in the outer view model can copy back the Id held by the saved
   /// entity; PartnerId has no wrapper property at all.
   /// </summary>
   public Int64 Id
   {
    get { return (Int64)GetValue(IdProperty); }
    set { SetValue(IdProperty, value); }
   }

   #endregion

   #region IDataErrorInfo Members

   /// <summary>
   /// Always null, so the object as a whole reports no error and all messages come from the
   /// per-field indexer.
   /// </summary>
   public string Error
   {
    get { return null; }
   }

   /// <summary>
   /// Runs the indexer for the five validated fields in order and returns true at the first one
   /// whose message is not null, empty or whitespace. Id, PartnerId and the country list are not
   /// checked.
   /// </summary>
   public bool HasAnyError()
   {
    List<string> colNames = new List<string>();
    colNames.Add("OrszagKod");
    colNames.Add("Iranyitoszam");
    colNames.Add("Telepules");
    colNames.Add("Cim");
    colNames.Add("Megjegyzes");

    foreach (string colName in colNames)
    {
     if (!String.IsNullOrWhiteSpace(this[colName]))
     {
      return true;
     }
    }
    return false;
   }

   /// <summary>
   /// Returns the validation message for a bound field name, or an empty string when the name is
   /// not one of the five listed. "OrszagKod" is tested by its own if, so for that name the
   /// following else-if chain matches nothing and the country code result is kept.
   /// </summary>
   public string this[string columnName]
   {
    get
    {
     string result = "";
     if (columnName == "OrszagKod")
     {
      result = NemzetkoziPartnerEllenorzes.OrszagKod(OrszagKod, cimadatTipus);
     }
     if (columnName == "Iranyitoszam")
     {
      result = NemzetkoziPartnerEllenorzes.Iranyitoszam(Iranyitoszam, cimadatTipus);
     }
     else if (columnName == "Telepules")
     {
      result = NemzetkoziPartnerEllenorzes.Telepules(Telepules);
     }
     else if (columnName == "Cim")
     {
      result = NemzetkoziPartnerEllenorzes.Cim(Cim);
     }
     else if (columnName == "Megjegyzes")
     {
      result = NemzetkoziPartnerEllenorzes.CimadatMegjegyzes(Megjegyzes);
     }
     return result;
    }
   }

   #endregion

   #region Event handling
   public delegate void CimadatChangedEventHandler(Object source, CimadatChangedEventArgs e);
   public event CimadatChangedEventHandler CimadatChanged;

   /// <summary>
   /// Handlers run synchronously. Building the arguments calls ErvenyesCimadat, so every field
   /// change also validates the whole address.
   /// </summary>
   public void RaiseEvent_CimadatChanged()
   {
    if (CimadatChanged != null)
    {
     CimadatChanged(this, new CimadatChangedEventArgs(this));
    }
   }

   /// <summary>
   /// Same pattern for all five fields: the as-cast skips the call when the callback comes from
   /// some other DependencyObject, and otherwise CimadatChanged is raised.
   /// </summary>
   public static void OnIranyitoszamPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    ucNemzetkoziPartnerAdatokViewModel.Cimadat Cimadat = d as ucNemzetkoziPartnerAdatokViewModel.Cimadat;
    if (Cimadat != null)
    {
     Cimadat.RaiseEvent_CimadatChanged();
    }
   }

   public static void OnTelepulesPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    ucNemzetkoziPartnerAdatokViewModel.Cimadat Cimadat = d as ucNemzetkoziPartnerAdatokViewModel.Cimadat;
    if (Cimadat != null)
    {
     Cimadat.RaiseEvent_CimadatChanged();
    }
   }

   public static void OnCimPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    ucNemzetkoziPartnerAdatokViewModel.Cimadat Cimadat = d as ucNemzetkoziPartnerAdatokViewModel.Cimadat;
    if (Cimadat != null)
    {
     Cimadat.RaiseEvent_CimadatChanged();
    }
   }

   public static void OnMegjegyzesPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    ucNemzetkoziPartnerAdatokViewModel.Cimadat Cimadat = d as ucNemzetkoziPartnerAdatokViewModel.Cimadat;
    if (Cimadat != null)
    {
     Cimadat.RaiseEvent_CimadatChanged();
    }
   }

   public static void OnOrszagKodPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
   {
    ucNemzetkoziPartnerAdatokViewModel.Cimadat Cimadat = d as ucNemzetkoziPartnerAdatokViewModel.Cimadat;
    if (Cimadat != null)
    {
     Cimadat.RaiseEvent_CimadatChanged();
    }
   }
   #endregion

   /// <summary>
   /// Validates a fresh snapshot from GetCimEntity together with the address type, so the result
   /// always reflects the current property values.
   /// </summary>
   public bool ErvenyesCimadat()
   {
    return NemzetkoziPartnerEllenorzes.ErvenyesCimadat(GetCimEntity(), cimadatTipus);
   }


   /// <summary>
   /// The snapshot leaves PartnerId and Megnevezes at their defaults and always uses delivery mode
   /// "HA", the only code SzallitasiMod maps.
   /// </summary>
   public NemzetkoziCimekEntity GetCimEntity()
   {
    return new NemzetkoziCimekEntity()
    {
     Id = this.Id,
     OrszagKod = OrszagKod,
     Irsz = Iranyitoszam,
     Telepules = Telepules,
     Cim = Cim,
     KezbesitesiMod = "HA",
     Megjegyzes = Megjegyzes
    };
   }

   /// <summary>
   /// Loads the countries from the shared CimAdatokManager and adds a Hungary entry built here;
   /// Union keeps source order and skips items its default equality comparer finds equal to an
   /// earlier one. Names come from sNevA only when the current thread culture is exactly "en-US";
   /// any other culture, "en-GB" included, gets sNev. The list is sorted by display name before it
   /// is assigned.
   /// </summary>
   private void SetValaszthatoOrszagok()
   {
    List<ucNemzetkoziPartnerAdatokViewModel.Orszag> valaszthatoorszagok = new List<ucNemzetkoziPartnerAdatokViewModel.Orszag>();
    IList<OrszagEntity> orszagok = this._cimadatManager.Orszagok();
    List<OrszagEntity> Magyarorszag = new List<OrszagEntity>() { new OrszagEntity() { sOrszId = "HU", sNev = "Magyarország", sNevA = "Hungary" } };

    foreach (var orszag in (orszagok.Union(Magyarorszag)))
    {
     ucNemzetkoziPartnerAdatokViewModel.Orszag newOrszag;

     if (System.Threading.Thread.CurrentThread.CurrentCulture.Name == "en-US")
     {
      newOrszag = new ucNemzetkoziPartnerAdatokViewModel.Orszag(orszag.sOrszId, orszag.sNevA);
     }
     else
     {
      newOrszag = new ucNemzetkoziPartnerAdatokViewModel.Orszag(orszag.sOrszId, orszag.sNev);
     }

     valaszthatoorszagok.Add(newOrszag);
    }

    ValaszthatoOrszagok = valaszthatoorszagok.OrderBy(o => o.OrszagNev).ToList();
   }
  }

  #region CimadatChangedEventArgs
  /// <summary>
  /// Payload of CimadatChanged. nemzetkoziCimekEntity is a new entity built from the address when
  /// it passes ErvenyesCimadat, and null when the address is missing or invalid, so handlers can
  /// treat null as nothing usable yet. Unlike GetCimEntity, it sets Megnevezes to an empty string
  /// and copies no Id.
  /// </summary>
  public class CimadatChangedEventArgs : EventArgs
  {
   public NemzetkoziCimekEntity nemzetkoziCimekEntity;

   public CimadatChangedEventArgs(ucNemzetkoziPartnerAdatokViewModel.Cimadat cimadat)
   {
    if (cimadat == null)
    {
     nemzetkoziCimekEntity = null;
    }
    else if (cimadat.ErvenyesCimadat())
    {
     nemzetkoziCimekEntity = new NemzetkoziCimekEntity()
     {
      KezbesitesiMod = "HA",
      Irsz = cimadat.Iranyitoszam,
      Telepules = cimadat.Telepules,
      Cim = cimadat.Cim,
      OrszagKod = cimadat.OrszagKod,
      Megnevezes = "",
      Megjegyzes = cimadat.Megjegyzes
     };
    }
    else
    {
     nemzetkoziCimekEntity = null;
    }
   }
  }
  #endregion
 }
}
