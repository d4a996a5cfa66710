/*
 * Pairs a country code with the display name shown for it, forming the items of
 * Cimadat.ValaszthatoOrszagok. Both are dependency properties that default to null and are set by
 * the constructor; Cimadat fills OrszagNev from sNev or sNevA depending on culture and sorts the
 * list by it.
 */
using System.ComponentModel;
using System.Windows;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
 public partial class ucNemzetkoziPartnerAdatokViewModel : DependencyObject, INotifyPropertyChanged
 {
  public class Orszag : DependencyObject
  {
   public static readonly DependencyProperty OrszagKodProperty = DependencyProperty.Register(
        "OrszagKod", typeof(string), typeof(ucNemzetkoziPartnerAdatokViewModel.Orszag), new PropertyMetadata(null));

   public string OrszagKod
   {
    get { return (string)GetValue(OrszagKodProperty); }
    set { SetValue(OrszagKodProperty, value); }
   }

   public static readonly DependencyProperty OrszagNevProperty = DependencyProperty.Register(
        "OrszagNev", typeof(string), typeof(ucNemzetkoziPartnerAdatokViewModel.Orszag), new PropertyMetadata(null));

   public string OrszagNev
   {
    get { return (string)GetValue(OrszagNevProperty); }
    set { SetValue(OrszagNevProperty, value); }
   }

   public Orszag(string orszagKod, string orszagNev)
   {
    OrszagKod = orszagKod;
    OrszagNev = orszagNev;
   }
  }
 }
}
