/*
 * Supplies the EuropaPluszCsomag address form item to NemzetkoziManagerBase. One override creates
 * the item from its XML template. The other copies sender, recipient, amount and weight data from
 * a NemzetkoziKuldemeny into the item as display strings.
 */
using System;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.PdfTools;

namespace Cimiratkitolto.Logic.Cimirat
{
  class EuropaPlusszCsomagManager : NemzetkoziManagerBase
  {
    protected override NemzetkoziItemBase NemzetkoziItemLertehozas()
    {
      return new EuropaPlusszCsomagItem(XmlTemplates.CimiratEuropaPlusszCsomag);
    }

    protected override void EgyediAdatokHozzadasa(NemzetkoziItemBase nemzetkoziItem, NemzetkoziKuldemeny nemzetkoziKuldemeny)
    {
      if (nemzetkoziItem == null)
        throw new ArgumentNullException("nemzetkoziItem");

      // Items of any other type pass the null check but receive none of the fields below.
      EuropaPlusszCsomagItem item = nemzetkoziItem as EuropaPlusszCsomagItem;

      if (item != null)
      {
        item.FeladoMegnevezes = nemzetkoziKuldemeny.Feladojegyzek.FeladoCegMegnevezes;

        // Phone and fax are joined with " / " only when both are non-blank: "123" and "456" give
        // "123 / 456", a fax alone gives "456", and neither gives an empty string. The recipient's
        // values go through the same steps after the reset below.
        string tmpTelFax = "";

        if (!string.IsNullOrWhiteSpace(nemzetkoziKuldemeny.FeladoTelefonDisplayText))
          tmpTelFax = nemzetkoziKuldemeny.FeladoTelefonDisplayText;

        if (!string.IsNullOrWhiteSpace(nemzetkoziKuldemeny.FeladoFaxDisplayText))
        {
          if (tmpTelFax != "")
            tmpTelFax += " / ";

          tmpTelFax += nemzetkoziKuldemeny.FeladoFaxDisplayText;
        }
        item.FeladoTelFax = tmpTelFax;
        item.FeladoEmail = nemzetkoziKuldemeny.FeladoEmailDisplayText;
        item.EERT_sms = string.Empty;
        item.EERT_email = string.Empty;
        item.CimzettMegnevezes = nemzetkoziKuldemeny.CimzettSzervezet;

        tmpTelFax = "";

        if (!string.IsNullOrWhiteSpace(nemzetkoziKuldemeny.CimzettTelefon))
          tmpTelFax = nemzetkoziKuldemeny.CimzettTelefon;

        if (!string.IsNullOrWhiteSpace(nemzetkoziKuldemeny.CimzettFax))
        {
          if (tmpTelFax != "")
            tmpTelFax += " / ";

          tmpTelFax += nemzetkoziKuldemeny.CimzettFax;
        }

        item.CimzettTelFax = tmpTelFax;

        if (!string.IsNullOrWhiteSpace(nemzetkoziKuldemeny.CimzettEmail))
          item.CimzettEmail = nemzetkoziKuldemeny.CimzettEmail;
        else
          item.CimzettEmail = "";

        // Formatted with the current culture and then upper-cased, so an Ertek of 1500 becomes
        // "1500 FT".
        item.ENYOsszegHUFBetuvel = string.Format("{0} Ft", nemzetkoziKuldemeny.Ertek).ToUpper();
        item.UVOsszegEURBetuvel = string.Format("{0},00 {1}", nemzetkoziKuldemeny.TotalUv, nemzetkoziKuldemeny.UtanvetelValutanem).ToUpper();
        item.GiroAccount = string.Empty;
        item.ErteknyilvantartasDTS = nemzetkoziKuldemeny.ErtekNyilvanitasDTS().ToString("N2");
        // Tomeg is divided by 1000 and shown with two decimals in the current culture, so 2500
        // gives "2.50 kg" in a culture that uses a decimal point.
        item.BruttoTomegOssz = ((decimal)nemzetkoziKuldemeny.Tomeg / 1000).ToString("N2") + " kg";

        if (!item.IsCimirat)
        {
          item.VamaruTetelekTomegOsszesen = ((decimal)nemzetkoziKuldemeny.Tomeg / 1000).ToString("N2");
        }

        // Only cimirat items get NeedEltolas and a Y of 45, while the customs weight above is set
        // only for the other items.
        if (nemzetkoziItem.IsCimirat)
        {
          nemzetkoziItem.NeedEltolas = true;
          nemzetkoziItem.Y = 45;
        }

        
      }
    }

  }
}
