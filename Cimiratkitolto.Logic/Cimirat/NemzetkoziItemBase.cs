/*
 * Defines the abstract base for the international label items, where each property reads or writes
 * a value in the PdfItemBase store through GetProperty and SetProperty under a string key. The
 * constructor only forwards the configuration XML to PdfItemBase, so the layout comes from
 * whichever template the concrete manager picks. Setting KuldAzon stores the raw value and then
 * calls the abstract SetFormazottAzonosito with it, so each concrete item can derive its own
 * formatted identifier whenever the raw one changes. Nothing here validates or converts values:
 * text goes in and comes out as stored, and the single bool property unboxes whatever is stored.
 */
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic.Cimirat
{
	/// <summary>
	/// Concrete items add their own keyed properties and must implement SetFormazottAzonosito; each
	/// concrete item is created by its manager's factory method with a fixed template.
	/// </summary>
	abstract class NemzetkoziItemBase : PdfItemBase
	{
		/// <summary>
		/// pConfigXml is passed through untouched; each manager supplies its own template from
		/// PdfTools.XmlTemplates.
		/// </summary>
		public NemzetkoziItemBase(string pConfigXml) : base(pConfigXml) { }

		#region Properties
		//Cimirathoz extra porpertyk
		public bool IsCimirat { get { return (bool)GetProperty("IsCimirat"); } set { SetProperty("IsCimirat", value); } }

		//sima
		public string KuldAzon { get { return GetProperty("KuldAzon") as string; } set { SetProperty("KuldAzon", value); SetFormazottAzonosito(value); } }
		/// <summary>
		/// GetProperty and SetProperty receive the string literal, not the property name, so each
		/// literal here must match its property; the getter uses as string, so a stored value of
		/// another type reads as null instead of throwing.
		/// </summary>
		public string FeladoNev { get { return GetProperty("FeladoNev") as string; } set { SetProperty("FeladoNev", value); } }
		public string FeladoKozelebbiCim { get { return GetProperty("FeladoKozelebbiCim") as string; } set { SetProperty("FeladoKozelebbiCim", value); } }
		public string FeladoIrsz { get { return GetProperty("FeladoIrsz") as string; } set { SetProperty("FeladoIrsz", value); } }
		public string FeladoHelyseg { get { return GetProperty("FeladoHelyseg") as string; } set { SetProperty("FeladoHelyseg", value); } }

		/// <summary>
		/// The Talvotor manager fills CimzettNev, CimzettIrsz and CimzettOrszag and swaps in sender
		/// data for inverse shipments; it does not set CimzettKozelebbiCim or CimzettHelyseg,
		/// because that item uses its own CimzettCim and CimzettHely keys.
		/// </summary>
		public string CimzettNev { get { return GetProperty("CimzettNev") as string; } set { SetProperty("CimzettNev", value); } }
		public string CimzettKozelebbiCim { get { return GetProperty("CimzettKozelebbiCim") as string; } set { SetProperty("CimzettKozelebbiCim", value); } }
		public string CimzettIrsz { get { return GetProperty("CimzettIrsz") as string; } set { SetProperty("CimzettIrsz", value); } }
		public string CimzettHelyseg { get { return GetProperty("CimzettHelyseg") as string; } set { SetProperty("CimzettHelyseg", value); } }
		public string CimzettOrszag { get { return GetProperty("CimzettOrszag") as string; } set { SetProperty("CimzettOrszag", value); } }

		public string ImportorAzon { get { return GetProperty("ImportorAzon") as string; } set { SetProperty("ImportorAzon", value); } }

		/// <summary>
		/// Three numbered groups of six keys each hold the content lines; quantities, weights and
		/// values are stored as text, so any arithmetic or number formatting must happen before the
		/// setter is called.
		/// </summary>
		public string Tartalom1Leiras { get { return GetProperty("Tartalom1Leiras") as string; } set { SetProperty("Tartalom1Leiras", value); } }
		public string Tartalom1Mennyiseg { get { return GetProperty("Tartalom1Mennyiseg") as string; } set { SetProperty("Tartalom1Mennyiseg", value); } }
		public string Tartalom1NettoTomeg { get { return GetProperty("Tartalom1NettoTomeg") as string; } set { SetProperty("Tartalom1NettoTomeg", value); } }
		public string Tartalom1Ertek { get { return GetProperty("Tartalom1Ertek") as string; } set { SetProperty("Tartalom1Ertek", value); } }
		public string Tartalom1HSTarifa { get { return GetProperty("Tartalom1HSTarifa") as string; } set { SetProperty("Tartalom1HSTarifa", value); } }
		public string Tartalom1SzarmazasiOrszag { get { return GetProperty("Tartalom1SzarmazasiOrszag") as string; } set { SetProperty("Tartalom1SzarmazasiOrszag", value); } }

		public string Tartalom2Leiras { get { return GetProperty("Tartalom2Leiras") as string; } set { SetProperty("Tartalom2Leiras", value); } }
		public string Tartalom2Mennyiseg { get { return GetProperty("Tartalom2Mennyiseg") as string; } set { SetProperty("Tartalom2Mennyiseg", value); } }
		public string Tartalom2NettoTomeg { get { return GetProperty("Tartalom2NettoTomeg") as string; } set { SetProperty("Tartalom2NettoTomeg", value); } }
		public string Tartalom2Ertek { get { return GetProperty("Tartalom2Ertek") as string; } set { SetProperty("Tartalom2Ertek", value); } }
		public string Tartalom2HSTarifa { get { return GetProperty("Tartalom2HSTarifa") as string; } set { SetProperty("Tartalom2HSTarifa", value); } }
		public string Tartalom2SzarmazasiOrszag { get { return GetProperty("Tartalom2SzarmazasiOrszag") as string; } set { SetProperty("Tartalom2SzarmazasiOrszag", value); } }

		/// <summary>
		/// The third group is the last one, so a further content line would need six new properties
		/// following the same pattern.
		/// </summary>
		public string Tartalom3Leiras { get { return GetProperty("Tartalom3Leiras") as string; } set { SetProperty("Tartalom3Leiras", value); } }
		public string Tartalom3Mennyiseg { get { return GetProperty("Tartalom3Mennyiseg") as string; } set { SetProperty("Tartalom3Mennyiseg", value); } }
		public string Tartalom3NettoTomeg { get { return GetProperty("Tartalom3NettoTomeg") as string; } set { SetProperty("Tartalom3NettoTomeg", value); } }
		public string Tartalom3Ertek { get { return GetProperty("Tartalom3Ertek") as string; } set { SetProperty("Tartalom3Ertek", value); } }
		public string Tartalom3HSTarifa { get { return GetProperty("Tartalom3HSTarifa") as string; } set { SetProperty("Tartalom3HSTarifa", value); } }
		public string Tartalom3SzarmazasiOrszag { get { return GetProperty("Tartalom3SzarmazasiOrszag") as string; } set { SetProperty("Tartalom3SzarmazasiOrszag", value); } }

		/// <summary>
		/// These totals and fees are plain strings as well; the EMS manager writes its weight
		/// totals to its own BruttoOsszTomeg and TartalomTeljesBruttoTomeg keys, not to
		/// BruttoOsszeg or OsszErtek.
		/// </summary>
		public string FeladoVamHiv { get { return GetProperty("FeladoVamHiv") as string; } set { SetProperty("FeladoVamHiv", value); } }
		public string BruttoOsszeg { get { return GetProperty("BruttoOsszeg") as string; } set { SetProperty("BruttoOsszeg", value); } }
		public string OsszErtek { get { return GetProperty("OsszErtek") as string; } set { SetProperty("OsszErtek", value); } }
		public string FelvevoHivatal { get { return GetProperty("FelvevoHivatal") as string; } set { SetProperty("FelvevoHivatal", value); } }
		public string FeladasDatumIdo { get { return GetProperty("FeladasDatumIdo") as string; } set { SetProperty("FeladasDatumIdo", value); } }
		public string PostaiFeladasiDij { get { return GetProperty("PostaiFeladasiDij") as string; } set { SetProperty("PostaiFeladasiDij", value); } }

		/// <summary>
		/// Each category is a string rather than a bool, so a checkbox state is whatever text the
		/// caller stores; as string never throws on a wrong stored type, unlike the bool cast in
		/// IsCimirat.
		/// </summary>
		public string KuldemenykategoriaAjandek { get { return GetProperty("KuldemenykategoriaAjandek") as string; } set { SetProperty("KuldemenykategoriaAjandek", value); } }
		public string KuldemenykategoriaOkmanyok { get { return GetProperty("KuldemenykategoriaOkmanyok") as string; } set { SetProperty("KuldemenykategoriaOkmanyok", value); } }
		public string KuldemenykategoriaAruminta { get { return GetProperty("KuldemenykategoriaAruminta") as string; } set { SetProperty("KuldemenykategoriaAruminta", value); } }
		public string KuldemenykategoriaVisszaru { get { return GetProperty("KuldemenykategoriaVisszaru") as string; } set { SetProperty("KuldemenykategoriaVisszaru", value); } }
		public string KuldemenykategoriaEladottAru { get { return GetProperty("KuldemenykategoriaEladottAru") as string; } set { SetProperty("KuldemenykategoriaEladottAru", value); } }
		public string KuldemenykategoriaEgyeb { get { return GetProperty("KuldemenykategoriaEgyeb") as string; } set { SetProperty("KuldemenykategoriaEgyeb", value); } }

		public string Magyarazat { get { return GetProperty("Magyarazat") as string; } set { SetProperty("Magyarazat", value); } }
		public string Megjegyzesek { get { return GetProperty("Megjegyzesek") as string; } set { SetProperty("Megjegyzesek", value); } }

		/// <summary>
		/// Document fields come in threes: one type field followed by two numbered value fields,
		/// for each of Engedely, Bizonyitvany and Szamla.
		/// </summary>
		public string DokumentumTipusEngedely { get { return GetProperty("DokumentumTipusEngedely") as string; } set { SetProperty("DokumentumTipusEngedely", value); } }
		public string DokumentumEngedely1 { get { return GetProperty("DokumentumEngedely1") as string; } set { SetProperty("DokumentumEngedely1", value); } }
		public string DokumentumEngedely2 { get { return GetProperty("DokumentumEngedely2") as string; } set { SetProperty("DokumentumEngedely2", value); } }
		public string DokumentumTipusBizonyitvany { get { return GetProperty("DokumentumTipusBizonyitvany") as string; } set { SetProperty("DokumentumTipusBizonyitvany", value); } }
		public string DokumentumBizonyitvany1 { get { return GetProperty("DokumentumBizonyitvany1") as string; } set { SetProperty("DokumentumBizonyitvany1", value); } }
		public string DokumentumBizonyitvany2 { get { return GetProperty("DokumentumBizonyitvany2") as string; } set { SetProperty("DokumentumBizonyitvany2", value); } }
		public string DokumentumTipusSzamla { get { return GetProperty("DokumentumTipusSzamla") as string; } set { SetProperty("DokumentumTipusSzamla", value); } }
		public string DokumentumSzamla1 { get { return GetProperty("DokumentumSzamla1") as string; } set { SetProperty("DokumentumSzamla1", value); } }
		public string DokumentumSzamla2 { get { return GetProperty("DokumentumSzamla2") as string; } set { SetProperty("DokumentumSzamla2", value); } }
		public string Szamlaszam { get { return GetProperty("Szamlaszam") as string; } set { SetProperty("Szamlaszam", value); } }
		public string FeladasDatuma { get { return GetProperty("FeladasDatuma") as string; } set { SetProperty("FeladasDatuma", value); } }
		/// <summary>
		/// Only the path text is stored; nothing in this class opens or checks the file.
		/// </summary>
		public string AlairasKepFilePath { get { return GetProperty("AlairasKepFilePath") as string; } set { SetProperty("AlairasKepFilePath", value); } }
		#endregion

		/// <summary>
		/// The KuldAzon setter calls this after storing the raw value and passes that same value,
		/// so an implementation that throws leaves KuldAzon updated while the formatted value stays
		/// unchanged; an implementation may also do nothing, as NemzetkoziTalvotorItem does.
		/// </summary>
		public abstract void SetFormazottAzonosito(string Azonosito);
	}
}
