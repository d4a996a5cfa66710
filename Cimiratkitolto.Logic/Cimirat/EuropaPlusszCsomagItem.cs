/*
 * Holds the printable fields of a EuropaPluszCsomag address form item. Every property stores and
 * reads its value through the base class's SetProperty and GetProperty, under a key equal to its
 * own name. SetFormazottAzonosito stores the identifier in a spaced display form.
 * EuropaPlusszCsomagManager creates the item from its XML template and fills these properties.
 */
namespace Cimiratkitolto.Logic.Cimirat
{
  class EuropaPlusszCsomagItem:NemzetkoziItemBase
  {
    /// <summary>
    /// The configuration XML goes unchanged to NemzetkoziItemBase; this class declares no fields of
    /// its own.
    /// </summary>
    public EuropaPlusszCsomagItem(string pConfigXml)
      : base(pConfigXml)
    {
    }

    /// <summary>
    /// Splits the identifier into groups of 2, 4, 4, 1 and 2 characters, so "AB123456789HU" becomes
    /// "AB 1234 5678 9 HU". Fewer than 13 characters make Substring throw, and any characters past
    /// the 13th are dropped.
    /// </summary>
    public override void SetFormazottAzonosito(string Azonosito)
    {
      //XX XXXX XXXX X XX
      SetProperty("FormazottAzonosito", Azonosito.Substring(0, 2) + " " + Azonosito.Substring(2, 4) + " " + Azonosito.Substring(6, 4) + " " + Azonosito.Substring(10, 1) + " " + Azonosito.Substring(11, 2));
    }

    public string FeladoMegnevezes
    {
      // Like every getter here, the as-cast returns null when GetProperty gives null or a value
      // that is not a string.
      get { return GetProperty("FeladoMegnevezes") as string; }
      set { SetProperty("FeladoMegnevezes", value); }
    }

    public string FeladoTelFax
    {
      get { return GetProperty("FeladoTelFax") as string; }
      set { SetProperty("FeladoTelFax", value); }
    }

    public string FeladoEmail
    {
      get { return GetProperty("FeladoEmail") as string; }
      set { SetProperty("FeladoEmail", value); }
    }

    public string EERT_sms
    {
      get { return GetProperty("EERT_sms") as string; }
      set { SetProperty("EERT_sms", value); }
    }

    public string EERT_email
    {
      get { return GetProperty("EERT_email") as string; }
      set { SetProperty("EERT_email", value); }
    }

    public string CimzettMegnevezes
    {
      get { return GetProperty("CimzettMegnevezes") as string; }
      set { SetProperty("CimzettMegnevezes", value); }
    }

    public string CimzettTelFax
    {
      get { return GetProperty("CimzettTelFax") as string; }
      set { SetProperty("CimzettTelFax", value); }
    }

    public string CimzettEmail
    {
      get { return GetProperty("CimzettEmail") as string; }
      set { SetProperty("CimzettEmail", value); }
    }

    public string ENYOsszegHUFBetuvel
    {
      get { return GetProperty("ENYOsszegHUFBetuvel") as string; }
      set { SetProperty("ENYOsszegHUFBetuvel", value); }
    }

    public string UVOsszegEURBetuvel
    {
      get { return GetProperty("UVOsszegEURBetuvel") as string; }
      set { SetProperty("UVOsszegEURBetuvel", value); }
    }

    public string GiroAccount
    {
      get { return GetProperty("GiroAccount") as string; }
      set { SetProperty("GiroAccount", value); }
    }

    public string ErteknyilvantartasDTS
    {
      get { return GetProperty("ErteknyilvantartasDTS") as string; }
      set { SetProperty("ErteknyilvantartasDTS", value); }
    }

    public string BruttoTomegOssz
    {
      get { return GetProperty("BruttoTomegOssz")as string; }
      set { SetProperty("BruttoTomegOssz",value); }
    }

    public string VamaruTetelekTomegOsszesen
    {
      get { return GetProperty("VamaruTetelekTomegOsszesen") as string; }
      set { SetProperty("VamaruTetelekTomegOsszesen", value); }
    }
  }
}
