/*
 * Supplies the localised text for every label and watermark on the international partner and
 * address form. Each getter asks Lokalizacio.Instance for its key on every read and keeps nothing.
 * The nested Captions type is built with an address data type that it keeps for its lifetime. Only
 * the search, code and name captions look at that type, choosing a recipient key, a sender key or
 * the generic Partner key. Every other caption maps to one fixed key that matches its own property
 * name.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nemzetkozi;
using System;
using System.ComponentModel;
using System.Windows;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
 public partial class ucNemzetkoziPartnerAdatokViewModel : DependencyObject, INotifyPropertyChanged
 {
  /// <summary>
  /// Localised labels; the sender/recipient type only changes the search, code and name captions,
  /// other types fall back to the generic Partner keys.
  /// </summary>
  public class Captions : DependencyObject
  {
   /// <summary>
   /// Read only by the three switching captions; being readonly, a Captions object cannot be
   /// retargeted, so other captions need a new Captions object.
   /// </summary>
   readonly Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus cimadatTipusa;
   /// <summary>
   /// Default type is used by SzallitasiMod.CreateSzallitasiMod, which only needs the delivery mode
   /// captions.
   /// </summary>
   public Captions(Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus cimadatTipusa = Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.NemMeghatarozott)
   {
    // With the default NemMeghatarozott, all three switching captions fall through to their
    // default branch and return the generic Partner keys.
    this.cimadatTipusa = cimadatTipusa;
   }

   #region TelvoTia

   /// <summary>
   /// Captions raises no change notification, so a WPF binding reads each value when the binding is
   /// first evaluated and is not told of later changes.
   /// </summary>
   public string TelvoTiaCaption
   {
    get { return Lokalizacio.Instance.GetUIString("TelvoTiaCaption"); }
   }

   #endregion

   #region PartnerKereses
   public String PartnerKeresesCaption
   {
    get
    {
     // Only Cimzetti and Feladoi have their own key; every other type gets the generic partner
     // caption.
     switch (cimadatTipusa)
     {
      case Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Cimzett:
       return Lokalizacio.Instance.GetUIString("CimzettKeresesCaption");
      case Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Felado:
       return Lokalizacio.Instance.GetUIString("FeladoKeresesCaption");
      default:
       return Lokalizacio.Instance.GetUIString("PartnerKeresesCaption");
     }
    }
   }

   /// <summary>
   /// The watermark key is shared by all types; only the caption above it depends on the address
   /// data type.
   /// </summary>
   public String PartnerKeresesWatermarkContent
   {
    get { return Lokalizacio.Instance.GetUIString("PartnerKeresesWatermarkContent"); }
   }
   #endregion

   #region Partner adatok
   #region PartnerKod
   /// <summary>
   /// Same mapping as the search caption: Cimzett gives CimzettKodCaption, Felado gives
   /// FeladoKodCaption and any other value gives PartnerKodCaption.
   /// </summary>
   public String PartnerKodCaption
   {
    get
    {
     switch (cimadatTipusa)
     {
      case Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Cimzett:
       return Lokalizacio.Instance.GetUIString("CimzettKodCaption");
      case Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Felado:
       return Lokalizacio.Instance.GetUIString("FeladoKodCaption");
      default:
       return Lokalizacio.Instance.GetUIString("PartnerKodCaption");
     }
    }
   }

   public String PartnerKodWatermarkContent
   {
    get { return Lokalizacio.Instance.GetUIString("PartnerKodWatermarkContent"); }
   }
   #endregion

   #region PartnerNev

   /// <summary>
   /// Follows the same three-way switch, using the Nev keys.
   /// </summary>
   public String PartnerNevCaption
   {
    get
    {
     switch (cimadatTipusa)
     {
      case Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Cimzett:
       return Lokalizacio.Instance.GetUIString("CimzettNevCaption");
      case Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Felado:
       return Lokalizacio.Instance.GetUIString("FeladoNevCaption");
      default:
       return Lokalizacio.Instance.GetUIString("PartnerNevCaption");
     }
    }
   }

   public String PartnerNevWatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerNevWatermarkContent"); } }

   #endregion

   #region PartnerEmail

   /// <summary>
   /// From here on, every caption ignores the address data type and returns one fixed key.
   /// </summary>
   public String PartnerEmailCaption { get { return Lokalizacio.Instance.GetUIString("PartnerEmailCaption"); } }

   public String PartnerEmailWatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerEmailWatermarkContent"); } }

   #endregion

   #region PartnerSzervezetNev

   public String PartnerSzervezetNevCaption { get { return Lokalizacio.Instance.GetUIString("PartnerSzervezetNevCaption"); } }

   public String PartnerSzervezetNevWatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerSzervezetNevWatermarkContent"); } }

   #endregion

   #region PartnerTelefonszam

   public String PartnerTelefonszamCaption { get { return Lokalizacio.Instance.GetUIString("PartnerTelefonszamCaption"); } }

   /// <summary>
   /// Fax has a caption but no watermark key of its own in this group.
   /// </summary>
   public String PartnerFaxCaption { get { return Lokalizacio.Instance.GetUIString("PartnerFaxCaption"); } }

   public String PartnerTelefonszamWatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerTelefonszamWatermarkContent"); } }

   #endregion

   #region PartnerUgyfeladat1

   public String PartnerUgyfeladat1Caption { get { return Lokalizacio.Instance.GetUIString("PartnerUgyfeladat1Caption"); } }

   public String PartnerUgyfeladat1WatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerUgyfeladat1WatermarkContent"); } }

   #endregion

   #region PartnerUgyfeladat2

   public String PartnerUgyfeladat2Caption { get { return Lokalizacio.Instance.GetUIString("PartnerUgyfeladat2Caption"); } }

   public String PartnerUgyfeladat2WatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerUgyfeladat2WatermarkContent"); } }

   #endregion

   #endregion

   #region Cim adatok

   /// <summary>
   /// Postcode and settlement are captioned together under one key, with one shared watermark
   /// further down.
   /// </summary>
   public String IranyitoszamEsTelepulesCaption { get { return Lokalizacio.Instance.GetUIString("IranyitoszamEsTelepulesCaption"); } }

   public String CimCaption { get { return Lokalizacio.Instance.GetUIString("CimCaption"); } }

   public String CimWatermarkContent { get { return Lokalizacio.Instance.GetUIString("CimWatermarkContent"); } }

   public String IranyitoszamEsTelepulesWatermarkContent { get { return Lokalizacio.Instance.GetUIString("IranyitoszamEsTelepulesWatermarkContent"); } }

   /// <summary>
   /// Delivery mode captions: the Partner view model reads SzallitasModjaHazhozKezbesitesCaption
   /// when it sets the default home delivery mode.
   /// </summary>
   public String SzallitasModjaCaption { get { return Lokalizacio.Instance.GetUIString("SzallitasModjaCaption"); } }

   public String LetezoCimadatokCaption { get { return Lokalizacio.Instance.GetUIString("LetezoCimadatokCaption"); } }

   public String SzallitasModjaHazhozKezbesitesCaption { get { return Lokalizacio.Instance.GetUIString("SzallitasModjaHazhozKezbesitesCaption"); } }

   public String SzallitasModjaRaklaposCaption { get { return Lokalizacio.Instance.GetUIString("SzallitasModjaRaklaposCaption"); } }

   public String SzallitasModjaCsomagautomataCaption { get { return Lokalizacio.Instance.GetUIString("SzallitasModjaCsomagautomataCaption"); } }

   public String SzallitasModjaPostanMaradoCaption { get { return Lokalizacio.Instance.GetUIString("SzallitasModjaPostanMaradoCaption"); } }

   public String SzallitasModjaTelvoTiaCaption { get { return Lokalizacio.Instance.GetUIString("SzallitasModjaTelvoTiaCaption"); } }

   /// <summary>
   /// Caption and watermark for the address note, which the address editor validates separately
   /// from the partner fields.
   /// </summary>
   public String CimadatMegjegyzesCaption { get { return Lokalizacio.Instance.GetUIString("CimadatMegjegyzesCaption"); } }

   public String CimadatMegjegyzesWatermarkContent { get { return Lokalizacio.Instance.GetUIString("CimadatMegjegyzesWatermarkContent"); } }

   /// <summary>
   /// Search field for places, paired with its own watermark key like most captions here.
   /// </summary>
   public string HelyKeresesCaption { get { return Lokalizacio.Instance.GetUIString("HelyKeresesCaption"); } }
   public string HelyKeresesWatermarkContent { get { return Lokalizacio.Instance.GetUIString("HelyKeresesWatermarkContent"); } }

   /// <summary>
   /// No watermark key pairs with this caption.
   /// </summary>
   public string OrszagokCaption { get { return Lokalizacio.Instance.GetUIString("OrszagokCaption"); } }
   #endregion
  }
 }
}
