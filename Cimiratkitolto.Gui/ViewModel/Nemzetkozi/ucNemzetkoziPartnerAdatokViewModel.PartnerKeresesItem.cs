/*
 * Wraps one stored address returned by a partner search as a row of the name or code result list.
 * Each row gives the address text, the partner code and two display strings built from the linked
 * partner. Nothing is cached; every value is computed from CimEntity when read.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using System;
using System.ComponentModel;
using System.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Data;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
 public partial class ucNemzetkoziPartnerAdatokViewModel : DependencyObject, INotifyPropertyChanged
 {
  /// <summary>
  /// Search result row wrapping a stored address. Every getter reads CimEntity.Partner, so both
  /// must be set before the row is shown.
  /// </summary>
  public class PartnerKeresesItem : DependencyObject
  {
   public static DependencyProperty CimEntityProperty = DependencyProperty.Register("CimEntity",
    typeof(NemzetkoziCimekEntity), typeof(ucNemzetkoziPartnerAdatokViewModel.PartnerKeresesItem));

   public NemzetkoziCimekEntity CimEntity
   {
    get { return (NemzetkoziCimekEntity)GetValue(CimEntityProperty); }
    set { SetValue(CimEntityProperty, value); }
   }

   /// <summary>
   /// Computed on each read from the entity's own display text.
   /// </summary>
   public String Cim { get { return CimEntity.CimadatDisplayText(); } }

   public String PartnerKod { get { return CimEntity.Partner.PartnerKod; } }

   public String DisplayText
   {
    get
    {
     // Example: name N, email e, phone p and address text A give "N [e] (p) (A)"; an empty part is
     // dropped together with its brackets.
     string displayText = CimEntity.Partner.Nev;

     if (!String.IsNullOrEmpty(CimEntity.Partner.Email))
     {
      displayText = String.Format("{0} [{1}]", displayText, CimEntity.Partner.Email);
     }
     if (!String.IsNullOrEmpty(CimEntity.Partner.Telefonszam))
     {
      displayText = String.Format("{0} ({1})", displayText, CimEntity.Partner.Telefonszam);
     }

     if (!String.IsNullOrEmpty(CimEntity.CimadatDisplayText()))
     {
      displayText = String.Format("{0} ({1})", displayText, CimEntity.CimadatDisplayText());
     }
     return displayText;
    }
   }

   public String PartnerNevEmailTelefonszam
   {
    get
    {
     // Same as DisplayText without the address part, so the example above gives "N [e] (p)".
     string displayText = CimEntity.Partner.Nev;

     if (!String.IsNullOrEmpty(CimEntity.Partner.Email))
     {
      displayText = String.Format("{0} [{1}]", displayText, CimEntity.Partner.Email);
     }
     if (!String.IsNullOrEmpty(CimEntity.Partner.Telefonszam))
     {
      displayText = String.Format("{0} ({1})", displayText, CimEntity.Partner.Telefonszam);
     }
     return displayText;
    }
   }
  }
 }
}
