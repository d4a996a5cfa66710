using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Efj
{
  /// <summary>
  /// XML serialisation root for the customer block. Properties marked XmlIgnore are filled in but
  /// never written to the file.
  /// </summary>
  [XmlRoot("ugyfel_adatok")]
  public class UgyfelAdat
  {
    /// <summary>
    /// 8 karakteres vevőkód
    /// </summary>
    [XmlElement("felado_vevokod")]
    public string FeladoVevoKod { get; set; }

    /// <summary>
    /// lakossági esetén feladó neve
    /// </summary>
    [XmlElement("felado_nev")]
    public string FeladoNev { get; set; }

    /// <summary>
    /// 11 karakteres MÁP/6-os 
    /// </summary>
    [XmlElement("felado_megallapodas")]
    public string FeladoMegallapodas { get; set; }

    /// <summary>
    /// 12 számjegyű kódot tartalmaz, mely a alvállalkozó rendszer azonosítása és az egyedi utánvételi számlaszám generálásához szükséges a jövőben. 
    /// ASP kapcsolt küldemény esetén ezen mezőben adjuk meg az anyavállalkozó 8 karakteres vevőkódját.
    /// </summary>
    [XmlElement("felado_szamlaszam_ref")]
    public string FeladoSzamlaszamRef { get; set; }

    /// <summary>
    /// Engedélyszámmal rendelkező feladók esetén az adatok megadása kötelező. A sima lakossági feladók ezt a részt nem töltik ki.”
    /// </summary>
    [XmlElement("engedelyszam")]
    public string Engedelyszam { get; set; }

    /// <summary>
    /// Szabadszöveges megjegyzés, mely nem szerepel a címirat nyomtatványán.
    /// </summary>
    [XmlElement("felado_megjegyzes")]
    public string FeladoMegjegyzes { get; set; }

    /// <summary>
    /// Ügyfélszerződéshez tartozó szervezeti egység címének irányítószáma
    /// </summary>
    [XmlElement("felado_irsz")]
    public string FeladoIrsz { get; set; }

    /// <summary>
    /// Ügyfélszerződéshez tartozó szervezeti egység címének települése
    /// </summary>
    [XmlElement("felado_hely")]
    public string FeladoHelyseg { get; set; }

    /// <summary>
    /// Ügyfélszerződéshez tartozó szervezeti egység címének közelebbi megjelölése
    /// </summary>
    [XmlIgnore]
    public string FeladoKozelebbiCim { get; set; }

    /// <summary>
    /// Ügyfélszerződéshez tartozó szervezeti egység címének közterület neve
    /// </summary>
    [XmlElement("felado_kozterulet_nev")]
    public string FeladoKozteruletNev { get; set; }

    /// <summary>
    /// Ügyfélszerződéshez tartozó szervezeti egység címének közterület jellege
    /// </summary>
    [XmlElement("felado_kozterulet_jelleg")]
    public string FeladoKozteruletJelleg { get; set; }

    /// <summary>
    /// Ügyfélszerződéshez tartozó szervezeti egység címének házszáma
    /// </summary>
    [XmlElement("felado_hazszam")]
    public string FeladoHazszam { get; set; }

    /// <summary>
    /// Utánvétel fizetési kód X 1 Fizetés napi elszámolás terhére UV_NAP 2 Fizetés szerződéses partner elszámolási bizonylata alapján UV_BIZ 3 Kézpénzben UV_KP
    /// </summary>
    [XmlIgnore]
    public string UvFizMod { get; set; }

    /// <summary>
    /// egyenlegbeállítási mód
    /// </summary>
    [XmlElement("kezdoallas")]
    public string KezdoAllas { get; set; }

    /// <summary>
    /// egyenlegbeállítási mód
    /// </summary>
    [XmlElement("zaroallas")]
    public string ZaroAllas { get; set; }

    /// <summary>
    /// utánvétel fizetési módjának "UV_NAP" választása szükséges az adat használatához. 
    /// 12 számjegyű kódot tartalmaz, mely a akvalvállakozó rendszer azonosítása és az egyedi utánvételi számlaszám 
    /// generálásához szükséges a jövőben. Értéke statikus, értékét nem lehet módosítani. 
    /// </summary>
    [XmlElement("felado_szamlaszam")]
    public string FeladoSzamlaszam { get; set; }

    /// <summary>
    /// Elektronikus feladójegyzék hiteles, érvényesíthető elektronikus aláírással vagy szigorú adategyezőséggel.<br />
    /// X<br />
    /// 1 Elektronikus aláírással ellátott eFJ SZEL<br />
    /// 2 Szigorú adategyezőség alkalmazása REL <br />
    /// </summary>
    [XmlElement("dijszamitas")]
    public string Dijszamitas { get; set; }
  }
}
