/*
 * One choice in the address picker: an Id, the text shown for it and the address entity, held as
 * dependency properties filled by the constructor. The Partner view model builds lists of these
 * from the delivery mode, matches entries against a given address and turns the chosen one into an
 * editable Cimadat.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nemzetkozi;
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
  /// Entry in the address picker. Id 0 with a null entity stands for "new address" or the empty
  /// placeholder.
  /// </summary>
  public class ValaszthatoCimadat : DependencyObject
  {
   #region Constructor
   public ValaszthatoCimadat(Int64 Id, String Megnevezes, NemzetkoziCimekEntity nemzetkoziCimekEntity)
   {
    this.Id = Id;
    // Megnevezes is only the text shown in the picker; the selection logic reads Id and
    // CimekEntity.
    this.Megnevezes = Megnevezes;
    this.CimekEntity = nemzetkoziCimekEntity;
   }
   #endregion

   #region Dependency properties
   /// <summary>
   /// In general mode, the selection handler fetches the stored address by this Id.
   /// </summary>
   public static DependencyProperty IdProperty = DependencyProperty.Register("Id",
    typeof(Int64), typeof(ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat));

   public static DependencyProperty MegnevezesProperty = DependencyProperty.Register("Megnevezes",
    typeof(String), typeof(ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat));

   /// <summary>
   /// May be null; the selection handler then builds an empty address.
   /// </summary>
   public static DependencyProperty CimekEntityProperty = DependencyProperty.Register("CimekEntity",
    typeof(NemzetkoziCimekEntity), typeof(ucNemzetkoziPartnerAdatokViewModel.ValaszthatoCimadat));
   #endregion

   #region Dependency properties wrappers
   public Int64 Id
   {
    get { return (Int64)GetValue(IdProperty); }
    set { SetValue(IdProperty, value); }
   }

   public String Megnevezes
   {
    get { return (String)GetValue(MegnevezesProperty); }
    set { SetValue(MegnevezesProperty, value); }
   }

   public NemzetkoziCimekEntity CimekEntity
   {
    get { return (NemzetkoziCimekEntity)GetValue(CimekEntityProperty); }
    set { SetValue(CimekEntityProperty, value); }
   }
   #endregion
  }
 }
}
