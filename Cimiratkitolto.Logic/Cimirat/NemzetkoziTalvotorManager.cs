/*
 * Pairs two label item types with the managers that create them and fill their product-specific
 * fields from a NemzetkoziKuldemeny. Each manager's factory method builds its item from its own
 * XML template, and its EgyediAdatokHozzadasa override casts the item back with as, so fields are
 * written only when it receives the item type its own factory makes. The Talvotor manager mirrors
 * sender and recipient for inverse shipments and composes the identifier and routing code strings.
 * The EMS manager copies contact details without swapping and sets NeedEltolas and Y for items
 * marked IsCimirat. The EMS item formats its identifier through the KuldAzon setter hook, while
 * the Talvotor item leaves that to its manager.
 */
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;
using System;

namespace Cimiratkitolto.Logic.Cimirat
{
	/// <summary>
	/// The as cast in EgyediAdatokHozzadasa succeeds only because the factory method creates a
	/// NemzetkoziTalvotorItem.
	/// </summary>
	class NemzetkoziTalvotorManager : NemzetkoziManagerBase
	{
		/// <summary>
		/// Returns a new item on every call, built from the CimiratNemzetkoziTalvotor template; if
		/// the item type here changes without the cast below, the fill step skips every field.
		/// </summary>
		protected override NemzetkoziItemBase NemzetkoziItemLertehozas()
		{
			return new NemzetkoziTalvotorItem(PdfTools.XmlTemplates.CimiratNemzetkoziTalvotor);
		}

		/// <summary>
		/// Throws only when nemzetkoziItem is null. Any item that is not a NemzetkoziTalvotorItem
		/// is left untouched. nemzetkoziKuldemeny and its Feladojegyzek are dereferenced without a
		/// check, so both must be set.
		/// </summary>
		protected override void EgyediAdatokHozzadasa(NemzetkoziItemBase nemzetkoziItem, NemzetkoziKuldemeny nemzetkoziKuldemeny)
		{
			if (nemzetkoziItem == null)
			{
				throw new ArgumentNullException("nemzetkoziItem");
			}
			// An item of any other type becomes null after the as cast, and the method then
			// returns without error.
			NemzetkoziTalvotorItem item = nemzetkoziItem as NemzetkoziTalvotorItem;
			if (item != null)
			{
				// Uses an exact, case-sensitive comparison: only A_125_HAR gives PARCEL CONNECT,
				// and any other value, null included, gives PARCEL RETURN CONNECT.
				if (nemzetkoziKuldemeny.Alapszolgaltatas == "A_125_HAR")
				{
					item.SzolgNev = "PARCEL CONNECT";
				}
				else
				{
					item.SzolgNev = "PARCEL RETURN CONNECT";
				}

				item.IsInverz = nemzetkoziKuldemeny.IsInverz;

				// When IsInverz is true, every Felado field below takes the recipient data and
				// every Cimzett field takes the Feladojegyzek sender data, so the two parties
				// trade places on the label.
				item.FeladoSzervezet = nemzetkoziKuldemeny.IsInverz ?
										nemzetkoziKuldemeny.CimzettSzervezet :
										nemzetkoziKuldemeny.Feladojegyzek.FeladoCegMegnevezes;

				item.FeladoNev = nemzetkoziKuldemeny.IsInverz ?
									nemzetkoziKuldemeny.CimzettNev :
									nemzetkoziKuldemeny.Feladojegyzek.FeladoNev;



				// Only the sender postcode gets a country prefix: for code XX and postcode 1234,
				// FeladoIrsz becomes XX-1234, while CimzettIrsz below stays the bare postcode.
				item.FeladoIrsz = nemzetkoziKuldemeny.IsInverz ?
									nemzetkoziKuldemeny.CimzettOrszag + "-" + nemzetkoziKuldemeny.CimzettIranyitoszam :
									nemzetkoziKuldemeny.Feladojegyzek.FeladoOrszagKod + "-" + nemzetkoziKuldemeny.Feladojegyzek.FeladoIranyitoszam;

				item.FeladoHely = nemzetkoziKuldemeny.IsInverz ?
									nemzetkoziKuldemeny.CimzettTelepules :
									nemzetkoziKuldemeny.Feladojegyzek.FeladoTelepules;

				item.FeladoCim = nemzetkoziKuldemeny.IsInverz ?
									nemzetkoziKuldemeny.CimzettCim :
									nemzetkoziKuldemeny.Feladojegyzek.FeladoTeljeKozelebbiCim;

				item.CimzettSzervezet = nemzetkoziKuldemeny.IsInverz ?
										nemzetkoziKuldemeny.Feladojegyzek.FeladoCegMegnevezes :
										nemzetkoziKuldemeny.CimzettSzervezet;

				item.CimzettNev = nemzetkoziKuldemeny.IsInverz ?
									nemzetkoziKuldemeny.Feladojegyzek.FeladoNev :
									nemzetkoziKuldemeny.CimzettNev;

				item.CimzettIrsz = nemzetkoziKuldemeny.IsInverz ?
									nemzetkoziKuldemeny.Feladojegyzek.FeladoIranyitoszam :
									nemzetkoziKuldemeny.CimzettIranyitoszam;

				item.CimzettHely = nemzetkoziKuldemeny.IsInverz ?
									nemzetkoziKuldemeny.Feladojegyzek.FeladoTelepules :
									nemzetkoziKuldemeny.CimzettTelepules;

				item.CimzettCim = nemzetkoziKuldemeny.IsInverz ?
									nemzetkoziKuldemeny.Feladojegyzek.FeladoTeljeKozelebbiCim :
									nemzetkoziKuldemeny.CimzettCim;

				item.CimzettOrszagkod = nemzetkoziKuldemeny.IsInverz ?
										nemzetkoziKuldemeny.Feladojegyzek.FeladoOrszagKod :
										nemzetkoziKuldemeny.CimzettOrszag;

				// The printed country name is the upper-cased name looked up from the same code
				// that goes into CimzettOrszagkod, so the two always name one country. A code
				// missing from the country list is printed as given.
				item.CimzettOrszag = nemzetkoziKuldemeny.IsInverz ?
										GetOrszagNev(nemzetkoziKuldemeny.Feladojegyzek.FeladoOrszagKod) :
										GetOrszagNev(nemzetkoziKuldemeny.CimzettOrszag);

				item.Erteknyilvantartas = nemzetkoziKuldemeny.Ertek.ToString();

				// Set to empty text first so every path ends with a string; only an inverse
				// shipment that has an InverzApa gets that object's Azonosito.
				item.ReferenceNbr = string.Empty;
				if(nemzetkoziKuldemeny.IsInverz && nemzetkoziKuldemeny.InverzApa != null)
				{
					item.ReferenceNbr = nemzetkoziKuldemeny.InverzApa.Azonosito;
				}

				// Inverse shipments leave the remark, posting date and weight blank, yet their
				// Feladojegyzek is still read through the swapped fields above.
				item.Megjegyzes = nemzetkoziKuldemeny.IsInverz ?
									"" :
									nemzetkoziKuldemeny.Megjegyzes;

				// The yyyy.MM.dd format gives a four-digit year and a two-digit month and day,
				// separated by dots.
				item.FeladasDatum = nemzetkoziKuldemeny.IsInverz ?
									"" :
									nemzetkoziKuldemeny.Feladojegyzek.Feladas.ToString("yyyy.MM.dd");

				item.ExportEngedelySzam = nemzetkoziKuldemeny.ExportEngedelyszam;

				// N2 gives two decimal places using the current culture's group and decimal
				// separators; the division by 1000 happens in Tomeg's own numeric type before
				// formatting.
				item.Tomeg = nemzetkoziKuldemeny.IsInverz ?
								"" :
								(nemzetkoziKuldemeny.Tomeg / 1000).ToString("N2");

				if (!String.IsNullOrEmpty(nemzetkoziKuldemeny.TotalUv.ToString()))
				{
					item.UVOsszeg = nemzetkoziKuldemeny.TotalUv.ToString();
					item.UVValuta = nemzetkoziKuldemeny.UtanvetelValutanem;
				}

				// IsUVT and IsTER each get an explicit true or false, so, like IsInverz, both keys
				// hold a bool once this method has run for a NemzetkoziTalvotorItem.
				if (nemzetkoziKuldemeny.Kulonszolgaltatasok.Contains("K_UVT"))
				{
					item.IsUVT = true;
				}
				else
				{
					item.IsUVT = false;
				}

				if (nemzetkoziKuldemeny.Kulonszolgaltatasok.Contains("K_TER"))
				{
					item.IsTER = true;
				}
				else
				{
					item.IsTER = false;
				}

				item.TalvotorAzonosito = nemzetkoziKuldemeny.Azonosito;
				// Azonosito needs at least 12 characters or Substring throws; ABCDEFGHIJKLMN gives
				// (A) BCDE FGHIJ KL MN, and exactly 12 characters leave the last group empty,
				// ending the string with a space.
				item.TalvotorFormazottAzonosito = "(" + nemzetkoziKuldemeny.Azonosito.Substring(0, 1) + ") "
													+ nemzetkoziKuldemeny.Azonosito.Substring(1, 4) + " "
													+ nemzetkoziKuldemeny.Azonosito.Substring(5, 5) + " "
													+ nemzetkoziKuldemeny.Azonosito.Substring(10, 2) + " "
													+ nemzetkoziKuldemeny.Azonosito.Substring(12);

				// The inverse check comes first, so an inverse shipment gets 72000000 even when
				// K_UVT is present; otherwise K_UVT gives 70000002 and anything else keeps
				// 70000000.
				string kulTipus = "70000000";
				if (nemzetkoziKuldemeny.IsInverz)
				{
					kulTipus = "72000000";
				}
				else if(nemzetkoziKuldemeny.Kulonszolgaltatasok.Contains("K_UVT"))
				{
					kulTipus = "70000002";
				}

				// Uses the same party as CimzettOrszagkod: a non-inverse shipment to country XX,
				// postcode 1234, with K_UVT gives 2LXX1234+70000002.
				item.TalvotorRoutingCode = "2L" + (nemzetkoziKuldemeny.IsInverz ? nemzetkoziKuldemeny.Feladojegyzek.FeladoOrszagKod : nemzetkoziKuldemeny.CimzettOrszag)
													+ (nemzetkoziKuldemeny.IsInverz ? nemzetkoziKuldemeny.Feladojegyzek.FeladoIranyitoszam : nemzetkoziKuldemeny.CimzettIranyitoszam)
													+ "+" + kulTipus;
				// Same value as TalvotorRoutingCode except the prefix is printed as (2L) followed
				// by a space.
				item.TalvotorFormazottRoutingCode = "(2L) " + (nemzetkoziKuldemeny.IsInverz ? nemzetkoziKuldemeny.Feladojegyzek.FeladoOrszagKod : nemzetkoziKuldemeny.CimzettOrszag)
													+ (nemzetkoziKuldemeny.IsInverz ? nemzetkoziKuldemeny.Feladojegyzek.FeladoIranyitoszam : nemzetkoziKuldemeny.CimzettIranyitoszam)
													+ "+" + kulTipus;
			}
		}
	}


	/// <summary>
	/// Label fields specific to this parcel product. The formatted identifier is kept in
	/// TalvotorFormazottAzonosito rather than in FormazottAzonosito.
	/// </summary>
	class NemzetkoziTalvotorItem : NemzetkoziItemBase
	{
		public NemzetkoziTalvotorItem(string pConfigXml) : base(pConfigXml) { }

		#region Properties
		// Fejléc
		public string SzolgNev { get { return GetProperty("SzolgNev") as string; } set { SetProperty("SzolgNev", value); } }

		// Feladó
		public string FeladoSzervezet { get { return GetProperty("FeladoSzervezet") as string; } set { SetProperty("FeladoSzervezet", value); } }
		/// <summary>
		/// FeladoHely, FeladoCim, CimzettHely and CimzettCim have keys of their own, separate from
		/// the inherited FeladoHelyseg, FeladoKozelebbiCim, CimzettHelyseg and CimzettKozelebbiCim,
		/// and the manager fills only these.
		/// </summary>
		public string FeladoHely { get { return GetProperty("FeladoHely") as string; } set { SetProperty("FeladoHely", value); } }
		public string FeladoCim { get { return GetProperty("FeladoCim") as string; } set { SetProperty("FeladoCim", value); } }

		// Címzett
		public string CimzettSzervezet { get { return GetProperty("CimzettSzervezet") as string; } set { SetProperty("CimzettSzervezet", value); } }
		public string CimzettHely { get { return GetProperty("CimzettHely") as string; } set { SetProperty("CimzettHely", value); } }
		public string CimzettCim { get { return GetProperty("CimzettCim") as string; } set { SetProperty("CimzettCim", value); } }
		/// <summary>
		/// Holds the raw country code, while the inherited CimzettOrszag holds the name looked up
		/// for the same party.
		/// </summary>
		public string CimzettOrszagkod { get { return GetProperty("CimzettOrszagkod") as string; } set { SetProperty("CimzettOrszagkod", value); } }

		// Egyéb
		public string Erteknyilvantartas { get { return GetProperty("Erteknyilvantartas") as string; } set { SetProperty("Erteknyilvantartas", value); } }
		public string ReferenceNbr { get { return GetProperty("ReferenceNbr") as string; } set { SetProperty("ReferenceNbr", value); } }
		public string Megjegyzes { get { return GetProperty("Megjegyzes") as string; } set { SetProperty("Megjegyzes", value); } }
		public string FeladasDatum { get { return GetProperty("FeladasDatum") as string; } set { SetProperty("FeladasDatum", value); } }
		public string ExportEngedelySzam { get { return GetProperty("ExportEngedelySzam") as string; } set { SetProperty("ExportEngedelySzam", value); } }
		public string Tomeg { get { return GetProperty("Tomeg") as string; } set { SetProperty("Tomeg", value); } }
		public string UVOsszeg { get { return GetProperty("UVOsszeg") as string; } set { SetProperty("UVOsszeg", value); } }
		public string UVValuta { get { return GetProperty("UVValuta") as string; } set { SetProperty("UVValuta", value); } }
		/// <summary>
		/// These getters unbox the stored value, so read them only after the manager has assigned
		/// them.
		/// </summary>
		public bool IsUVT { get { return (bool)GetProperty("IsUVT"); } set { SetProperty("IsUVT", value); } }
		public bool IsInverz { get { return (bool)GetProperty("IsInverz"); } set { SetProperty("IsInverz", value); } }
		public bool IsTER { get { return (bool)GetProperty("IsTER"); } set { SetProperty("IsTER", value); } }

		// Azonosítók
		public string TalvotorAzonosito { get { return GetProperty("TalvotorAzonosito") as string; } set { SetProperty("TalvotorAzonosito", value); } }
		public string TalvotorFormazottAzonosito { get { return GetProperty("TalvotorFormazottAzonosito") as string; } set { SetProperty("TalvotorFormazottAzonosito", value); } }
		public string TalvotorRoutingCode { get { return GetProperty("TalvotorRoutingCode") as string; } set { SetProperty("TalvotorRoutingCode", value); } }
		public string TalvotorFormazottRoutingCode { get { return GetProperty("TalvotorFormazottRoutingCode") as string; } set { SetProperty("TalvotorFormazottRoutingCode", value); } }
		#endregion

		/// <summary>
		/// Left empty because the manager fills TalvotorFormazottAzonosito itself. Setting KuldAzon
		/// therefore stores only the raw value.
		/// </summary>
		public override void SetFormazottAzonosito(string Azonosito)
		{
		}
	}

	/// <summary>
	/// Unlike the Talvotor item, formats its own identifier every time KuldAzon is set.
	/// </summary>
	class NemzetkoziEMSItem : NemzetkoziItemBase
	{
		public NemzetkoziEMSItem(string pConfigXml) : base(pConfigXml) { }

		#region Properties
		public override void SetFormazottAzonosito(string Azonosito)
		{
			// The identifier needs at least 13 characters or Substring throws, and a null one
			// fails on the first call; characters past the 13th are dropped, so ABCDEFGHIJKLMN
			// becomes AB CDE FGH IJ K LM.
			SetProperty("FormazottAzonosito", Azonosito.Substring(0, 2)
				+ " " + Azonosito.Substring(2, 3)
				+ " " + Azonosito.Substring(5, 3)
				+ " " + Azonosito.Substring(8, 2)
				+ " " + Azonosito.Substring(10, 1)
				+ " " + Azonosito.Substring(11, 2));
		}

		public string ImportorHivSzam { get { return GetProperty("ImportorHivSzam") as string; } set { SetProperty("ImportorHivSzam", value); } }
		public string ImportorElerhetoseg { get { return GetProperty("ImportorElerhetoseg") as string; } set { SetProperty("ImportorElerhetoseg", value); } }

		// Feladó
		public string FeladoSzervezet { get { return GetProperty("FeladoSzervezet") as string; } set { SetProperty("FeladoSzervezet", value); } }
		public string FeladoTel { get { return GetProperty("FeladoTel") as string; } set { SetProperty("FeladoTel", value); } }
		public string FeladoEmail { get { return GetProperty("FeladoEmail") as string; } set { SetProperty("FeladoEmail", value); } }

		// Címzett
		public string CimzettSzervezet { get { return GetProperty("CimzettSzervezet") as string; } set { SetProperty("CimzettSzervezet", value); } }
		public string CimzettTel { get { return GetProperty("CimzettTel") as string; } set { SetProperty("CimzettTel", value); } }
		public string CimzettEmail { get { return GetProperty("CimzettEmail") as string; } set { SetProperty("CimzettEmail", value); } }

		// További adatok
		public string Erteknyilvantartas { get { return GetProperty("Erteknyilvantartas") as string; } set { SetProperty("Erteknyilvantartas", value); } }
		public string FeladasiDijOssz { get { return GetProperty("FeladasiDijOssz") as string; } set { SetProperty("FeladasiDijOssz", value); } }
		public string BruttoOsszTomeg { get { return GetProperty("BruttoOsszTomeg") as string; } set { SetProperty("BruttoOsszTomeg", value); } }
		public string TartalomTeljesBruttoTomeg { get { return GetProperty("TartalomTeljesBruttoTomeg") as string; } set { SetProperty("TartalomTeljesBruttoTomeg", value); } }
		#endregion
	}

	/// <summary>
	/// Fills NemzetkoziEMSItem labels with sender and recipient exactly as given, with no inverse
	/// handling.
	/// </summary>
	class NemzetkoziEMSManager : NemzetkoziManagerBase
	{
		/// <summary>
		/// Follows the same pattern as the Talvotor factory, using the CimiratNemzetkoziEMS
		/// template; the cast below depends on the type created here.
		/// </summary>
		protected override NemzetkoziItemBase NemzetkoziItemLertehozas()
		{
			return new NemzetkoziEMSItem(PdfTools.XmlTemplates.CimiratNemzetkoziEMS);
		}

		protected override void EgyediAdatokHozzadasa(NemzetkoziItemBase nemzetkoziItem, NemzetkoziKuldemeny nemzetkoziKuldemeny)
		{
			if (nemzetkoziItem == null)
			{
				throw new ArgumentNullException("nemzetkoziItem");
			}
			NemzetkoziEMSItem item = nemzetkoziItem as NemzetkoziEMSItem;
			if (item != null)
			{
				// Both importer contact keys are reset to empty text on every fill.
				item.ImportorHivSzam = string.Empty;
				item.ImportorElerhetoseg = string.Empty;

				// nemzetkoziKuldemeny and its Feladojegyzek are dereferenced without checks, so
				// only a null nemzetkoziItem gets an ArgumentNullException.
				item.FeladoSzervezet = nemzetkoziKuldemeny.Feladojegyzek.FeladoCegMegnevezes;
				item.FeladoTel = nemzetkoziKuldemeny.Feladojegyzek.FeladoTelefonszam;
				item.FeladoEmail = nemzetkoziKuldemeny.Feladojegyzek.FeladoEmail;

				item.CimzettSzervezet = nemzetkoziKuldemeny.CimzettSzervezet;
				item.CimzettTel = nemzetkoziKuldemeny.CimzettTelefon;
				item.CimzettEmail = nemzetkoziKuldemeny.CimzettEmailDisplayText;

				item.Erteknyilvantartas = nemzetkoziKuldemeny.Ertek.ToString();
				// FeladasiDijOssz is always written as empty text, and the two weight keys below
				// get the same N2-formatted figure.
				item.FeladasiDijOssz = "";
				item.BruttoOsszTomeg = (nemzetkoziKuldemeny.Tomeg / 1000).ToString("N2");
				item.TartalomTeljesBruttoTomeg = (nemzetkoziKuldemeny.Tomeg / 1000).ToString("N2");

				// IsCimirat is read through its unboxing getter, so a bool must already be stored
				// under that key; NeedEltolas and Y = 40 are applied only when it is true and are
				// otherwise left as they were.
				if (nemzetkoziItem.IsCimirat)
				{
					item.NeedEltolas = true;
					item.Y = 40;
				}
			}
		}
	}
}
