/*
 * Wraps a delivery mode as a dependency object with a numeric Id and a caption, and converts
 * between delivery mode codes, the Partner.SzallitasiModok enum and these wrappers. Only the code
 * "HA" and the Hazhozkezbesites value are mapped. The converters and CreateSzallitasiMod throw an
 * Exception for any other input, with a message built from the localized COL_KEZBESITOHELY text.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nemzetkozi;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Data;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
 public partial class ucNemzetkoziPartnerAdatokViewModel : DependencyObject, INotifyPropertyChanged
 {
  public class SzallitasiMod : DependencyObject
  {
   /// <summary>
   /// The enum is stored as an int, so SzallMod casts it back and SzallitasiModKod compares the
   /// values as ints.
   /// </summary>
   public static DependencyProperty IdProperty = DependencyProperty.Register("Id",
    typeof(int), typeof(ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod));

   public static DependencyProperty MegnevezesProperty = DependencyProperty.Register("Megnevezes",
    typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod));

   public SzallitasiMod(ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok Id, String Megnevezes)
   {
    SetValue(IdProperty, (int)Id);
    SetValue(MegnevezesProperty, Megnevezes);
   }

   public ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok SzallMod
   {
    get { return (ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok)GetValue(IdProperty); }
   }

   /// <summary>
   /// Takes the distinct codes via GroupBy in first-seen order and converts them one by one; for
   /// example ["HA","HA"] gives a single Hazhozkezbesites, while ["HA","XY"] throws on "XY". The
   /// list is filled eagerly, so an invalid code throws here rather than when the result is
   /// enumerated.
   /// </summary>
   public static IEnumerable<ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok> SzallModFromString(IEnumerable<String> szallMod)
   {
    #region Source      
    List<ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok> ESzallitasiModok = new List<ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok>();
    foreach (string Sz in szallMod.GroupBy(sz => sz).Select(g => g.Key))
    {
     ESzallitasiModok.Add(SzallModFromString(Sz));
    }
    return ESzallitasiModok;
    #endregion
   }

   public static ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok SzallModFromString(String szallMod)
   {
    #region Source
    ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok eSzallMod;
    switch (szallMod)
    {
     case "HA":
      eSzallMod = ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok.Hazhozkezbesites;
      break;
     default:
      throw new Exception("Invalid " + Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"));
    }
    return eSzallMod;
    #endregion
   }

   public static ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod CreateSzallitasiMod(String szallMod)
   {
    return CreateSzallitasiMod(SzallModFromString(szallMod));
   }

   /// <summary>
   /// The caption comes from a freshly created parameterless Captions object, not from the one held
   /// by the view model.
   /// </summary>
   public static ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod CreateSzallitasiMod(ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok Id)
   {
    ucNemzetkoziPartnerAdatokViewModel.Captions Captions = new ucNemzetkoziPartnerAdatokViewModel.Captions();
    string Megnevezes;
    if (Id == ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok.Hazhozkezbesites)
    {
     Megnevezes = Captions.SzallitasModjaHazhozKezbesitesCaption;
    }
    else
    {
     throw new Exception("Invalid " + Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"));
    }

    return new ucNemzetkoziPartnerAdatokViewModel.SzallitasiMod(Id, Megnevezes);
   }

   /// <summary>
   /// Reverse of SzallModFromString: returns "HA" for Hazhozkezbesites and an empty string for any
   /// other stored Id instead of throwing.
   /// </summary>
   public string SzallitasiModKod()
   {
    #region Source
    if ((int)GetValue(IdProperty) ==
     (int)ucNemzetkoziPartnerAdatokViewModel.Partner.SzallitasiModok.Hazhozkezbesites)
    {
     return "HA";
    }
    return "";
    #endregion
   }
  }
 }
}
