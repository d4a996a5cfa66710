/*
 * Converts the Partner view model into a NemzetkoziPartner for PartnerChanged listeners and for
 * GetPartner, or into null when there is nothing valid to pass on. Whether the partner counts as
 * valid depends on the current mode. A copy is made only when that check passes, and it then also
 * carries the selected address as KivalasztottCim.
 */
using Cimiratkitolto.Logic.Nemzetkozi;
using Cimiratkitolto.Model.Nemzetkozi;
using System;
using System.ComponentModel;
using System.Windows;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
 public partial class ucNemzetkoziPartnerAdatokViewModel : DependencyObject, INotifyPropertyChanged
 {
  public class PartnerChangedEventArgs : EventArgs
  {
   public NemzetkoziPartner Partner;

   public PartnerChangedEventArgs(ucNemzetkoziPartnerAdatokViewModel.Partner Partner)
   {
    bool IsPartnerOk = false;
    if (Partner == null)
    {
     this.Partner = null;
     return;
    }
    else
    {
     // Every mode except Megtekintes calls ErvenyesPartnerEsCimadat. View-only mode is accepted
     // without checking, so read-only data is passed on even if it would fail validation.
     switch (Partner.AktualisUzemmod)
     {
      case Uzemmod.Altalanos:
      case Uzemmod.UjPartnerRogzites:
      case Uzemmod.ImportPartnerModositas:
       IsPartnerOk = Partner.ErvenyesPartnerEsCimadat();
       break;
      case Uzemmod.UjCimRogzites:
      case Uzemmod.Modositas:
       IsPartnerOk = Partner.ErvenyesPartnerEsCimadat();
       break;
      case Uzemmod.Megtekintes:
       IsPartnerOk = true;
       break;
     }

     if (IsPartnerOk)
     {
      // The partner Id is read straight through PartnerIdProperty; the other fields come from the
      // wrapper properties.
      this.Partner = new NemzetkoziPartner(null)
      {
       Id = (Int64)Partner.GetValue(ucNemzetkoziPartnerAdatokViewModel.Partner.PartnerIdProperty),
       PartnerKod = Partner.PartnerKod,
       Nev = Partner.PartnerNev,
       SzervezetNev = Partner.SzervezetNev,
       Email = Partner.Email,
       Telefonszam = Partner.Telefonszam,
       Fax = Partner.Fax,
       Ugyfeladat1 = Partner.Ugyfeladat1,
       Ugyfeladat2 = Partner.Ugyfeladat2,
      };

      // All six modes are listed, so every accepted partner gets KivalasztottCim built from its
      // Cimadat, with KezbesitesiMod "HA", an empty Megnevezes and the Cimadat's Id. This step
      // reads Partner.Cimadat without a null check.
      switch (Partner.AktualisUzemmod)
      {
       case Uzemmod.Altalanos:
       case Uzemmod.UjPartnerRogzites:
       case Uzemmod.UjCimRogzites:
       case Uzemmod.Modositas:
       case Uzemmod.Megtekintes:
       case Uzemmod.ImportPartnerModositas:
        this.Partner.KivalasztottCim = new NemzetkoziCimekEntity()
        {
         Id = (Int64)Partner.Cimadat.GetValue(ucNemzetkoziPartnerAdatokViewModel.Cimadat.IdProperty),
         KezbesitesiMod = "HA",
         Irsz = Partner.Cimadat.Iranyitoszam,
         OrszagKod = Partner.Cimadat.OrszagKod,
         Telepules = Partner.Cimadat.Telepules,
         Cim = Partner.Cimadat.Cim,
         Megnevezes = "",
         Megjegyzes = Partner.Cimadat.Megjegyzes,
        };
        break;
      }
     }
     else
     {
      this.Partner = null;
     }
    }
   }
  }
 }
}
