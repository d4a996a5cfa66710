/*
 * Wraps one KuldemenyEntity that belongs to a Feladojegyzek and exposes its fields as properties.
 * It keeps two forms of the extra-service codes in step: the Kulonszolgaltatasok set of K_ codes
 * and the comma-separated Szolgaltatasok string, which Mentes and SetUjKuldemenyEntitas rebuild
 * from the set. Fee and address work goes through a _briteviaVarazslo object that LoadDijszamitas
 * obtains from the list's DalvorixJegyzek. Until that call, the members that check
 * _isBriteviaLoaded skip that work, and Mentes then swaps in the entity the list last produced.
 * Import and export go through named DataRow columns, and several properties look up sibling items
 * in Feladojegyzek.Kuldemenyek.
 */
using ZallaZa.DralaTo;
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;

namespace Cimiratkitolto.Logic
{
	/// <summary>
	/// Raises PropertyChanged only from the setters of TertivevenyStatusz, CimiratStatusz,
	/// EmailStatusz, ImportStatusz and ImportHibauzenet; every other setter writes straight into
	/// the entity without notifying bound views.
	/// </summary>
	public class Kuldemeny : System.ComponentModel.INotifyPropertyChanged
	{
		protected Feladojegyzek _feladojegyzek;
		/// <summary>
		/// Assigned only by LoadDijszamitas, so members that call it without first checking
		/// _isBriteviaLoaded (GetIdoablakLista, GetHulladekLista, GetFixnapLista,
		/// GetValaszthatoSzolgaltatsok, IsFNKEnabled) need that call to have run.
		/// </summary>
		protected ZallaZa.DralaTo.clsDALVORIXVarazslo _briteviaVarazslo;
		/// <summary>
		/// Set to true at the end of LoadDijszamitas; no shown code sets it back to false.
		/// </summary>
		protected bool _isBriteviaLoaded;
		/// <summary>
		/// Becomes true on any write through the OrzesiIdo setter, including the one made while
		/// converting imported service codes.
		/// </summary>
		private bool _isOrzidoModified;
		/// <summary>
		/// Holds the KapcsolodoInverz search result, which may be null; _kapcsolodoInverzChecked
		/// marks that the search has run, so a null result is cached too and the list is scanned
		/// once per instance.
		/// </summary>
		private Kuldemeny _kapcsolodoInverz;
		private bool _kapcsolodoInverzChecked;
		protected KuldemenyEntity _kuldemenyEntity;
		private List<string> _kulonszolgaltatasok;
		/// <summary>
		/// Cache for OsszTomeg; a computed sum of zero is not treated as cached, so the sum is
		/// taken again on the next read.
		/// </summary>
		private decimal _ossztomeg;
		/// <summary>
		/// When set, overrides every other source that SzallitmanySorszam would read.
		/// </summary>
		private int? _szallitmanySorszam;


		/// <summary>
		/// KezbHely codes for which FillEntityfromImportDataRow blanks the street name, street type
		/// and house number instead of importing them.
		/// </summary>
		private static readonly string[] NEMKELLCIMZETTCIM = {"PM", "PP", "CS"};

		public int CsereCsomagSorszamImportSoran { get; set; }

		public int AlapCsomagSorszamImportSoran { get; set; }

		public bool CsereCsomagHianyImportSoran { get; set; }

		public bool AlapCsomagHianyImportSoran { get; set; }

		#region üzleti metódusok, tulajdonságok

		private Kuldemeny(Feladojegyzek pJegyzek, KuldemenyEntity entity)
		{
			// A missing entity is replaced by a fresh one with zero weight, value and amounts and
			// a storage time of "5"; the code additions below then apply to either kind of entity.
			if (entity == null)
			{
				_kuldemenyEntity = new KuldemenyEntity
				{
					Suly = 0,
					OrzIdo = "5",
					EnyOsszeg = 0,
					UvOsszeg = 0,
					EUtDij = 0,
					EUtDijSzazalek = 0
				};
			}
			else
			{
				_kuldemenyEntity = entity;
			}

			// K_ORZ is added to every item; GetSzolgaltatasokDisplayStr leaves it out of the
			// display and shows ORZ_ plus OrzesiIdo in its place.
			if (!_kuldemenyEntity.Kulonszolgaltatasok.Contains("K_ORZ"))
				_kuldemenyEntity.Kulonszolgaltatasok.Add("K_ORZ");

			// Items on a list with IsLehivasos set get K_LEH; Contains is checked first so an
			// entity that already carries the code is left as it is.
			if (pJegyzek.IsLehivasos)
			{
				if (!_kuldemenyEntity.Kulonszolgaltatasok.Contains("K_LEH"))
				{
					_kuldemenyEntity.Kulonszolgaltatasok.Add("K_LEH");
				}
			}

			// An inverse entity gets K_INV, and if it is also IsCsereInverz it gets K_CSA as well,
			// so the set matches the flags before any caller reads it.
			if (_kuldemenyEntity.IsInverz)
			{
				if (!_kuldemenyEntity.Kulonszolgaltatasok.Contains("K_INV"))
				{
					_kuldemenyEntity.Kulonszolgaltatasok.Add("K_INV");
				}

				if (_kuldemenyEntity.IsCsereInverz && !_kuldemenyEntity.Kulonszolgaltatasok.Contains("K_CSA"))
					_kuldemenyEntity.Kulonszolgaltatasok.Add("K_CSA");
			}


			_feladojegyzek = pJegyzek;
			_kulonszolgaltatasok = new List<string>();
		}

		public bool OrzidoFirstModified
		{
			get { return _isOrzidoModified; }
		}

		public bool IsCimzettFizet
		{
			// Reads the comma string, not the set, so it reflects the last time Szolgaltatasok was
			// written (by Mentes, SetUjKuldemenyEntitas, import, or the Utanvetel and Ertek
			// setters).
			get { return _kuldemenyEntity.Szolgaltatasok.Contains("K_BER"); }
		}

		public bool IsExtra
		{
			get { return _kuldemenyEntity.IsExtra; }
		}

		public Feladojegyzek Feladojegyzek
		{
			get { return _feladojegyzek; }
			set { _feladojegyzek = value; }
		}

		public string Szolgaltatasok
		{
			get
			{
				// Turns a null entity string into "", so callers can call Contains on the result
				// directly.
				var result = "";

				if (!string.IsNullOrEmpty(_kuldemenyEntity.Szolgaltatasok))
					result = _kuldemenyEntity.Szolgaltatasok;
				return result;
			}
		}

		public string SzolgaltatasokText
		{
			get { return GetSzolgaltatasokDisplayStr(); }
		}

		/// <summary>
		/// Gives callers the entity's own set; adding or removing through this property changes the
		/// entity at once, while the Szolgaltatasok string stays as it was until it is rebuilt.
		/// </summary>
		public HashSet<string> Kulonszolgaltatasok
		{
			get { return _kuldemenyEntity.Kulonszolgaltatasok; }
			set { _kuldemenyEntity.Kulonszolgaltatasok = value; }
		}

		public string TobbletSzolgaltatasok
		{
			get { return GetSzolgaltatasokDisplayStr(); }
		}

		public string Azonosito
		{
			get
			{
				// Null becomes string.Empty, which RagszamRovid and GetTagoltAzonosito rely on for
				// their empty checks.
				if (string.IsNullOrEmpty(_kuldemenyEntity.Azonosito))
					return string.Empty;
				return _kuldemenyEntity.Azonosito;
			}
			set { _kuldemenyEntity.Azonosito = value; }
		}

		public virtual long Id
		{
			get { return _kuldemenyEntity.Id; }
		}

		public virtual string Tipus
		{
			get { return _kuldemenyEntity.Tipus; }
			set { _kuldemenyEntity.Tipus = value; }
		}

		public bool IsValidMeret
		{
			// Dimensions count as valid when none is given or all are given: 0,0,0 and 10,20,30
			// pass, 10,0,30 fails.
			get { return (MeretX == 0 && MeretY == 0 && MeretZ == 0) || (MeretX > 0 && MeretY > 0 && MeretZ > 0); }
		}

		public virtual bool IsCsereInverz
		{
			get { return _kuldemenyEntity.IsCsereInverz; }
			set
			{
				// Adds or removes K_CSA in the entity's set to match the flag; the comma string
				// Szolgaltatasok is not touched here.
				_kuldemenyEntity.IsCsereInverz = value;
				if (value)
				{
					if (!_kuldemenyEntity.Kulonszolgaltatasok.Contains("K_CSA"))
						_kuldemenyEntity.Kulonszolgaltatasok.Add("K_CSA");
					if (!Kulonszolgaltatasok.Contains("K_CSA"))
					{
						Kulonszolgaltatasok.Add("K_CSA");
					}
				}
				else
				{
					if (_kuldemenyEntity.Kulonszolgaltatasok.Contains("K_CSA"))
						_kuldemenyEntity.Kulonszolgaltatasok.Remove("K_CSA");

					if (Kulonszolgaltatasok.Contains("K_CSA"))
					{
						Kulonszolgaltatasok.Remove("K_CSA");
					}
				}
			}
		}

		public virtual bool IsInverz
		{
			get { return _kuldemenyEntity.IsInverz; }
			set
			{
				// Switching to inverse resets the item: storage time "0", only K_ORZ and K_INV
				// left in the set, no time window, and zero cash-on-delivery, value and weight.
				// The Utanvetel and Ertek setters also strip K_UVT and K_ENY from the
				// Szolgaltatasok string. Switching back only removes K_INV and leaves the cleared
				// values as they are.
				_kuldemenyEntity.IsInverz = value;
				if (value)
				{
					_kuldemenyEntity.OrzIdo = "0";
					Kulonszolgaltatasok.Clear();
					Kulonszolgaltatasok.Add("K_ORZ");
					Kulonszolgaltatasok.Add("K_INV");
					Idoablak = string.Empty;
					Utanvetel = 0;
					Ertek = 0;
					Tomeg = 0;
				}
				else
				{
					_kuldemenyEntity.Kulonszolgaltatasok.Remove("K_INV");
					Kulonszolgaltatasok.Remove("K_INV");
				}
			}
		}

		public KuldemenyIrany Irany
		{
			get
			{
				// Checked in a fixed order: an inverse item is Inverz even on a IsLehivasos list,
				// and only a normal item falls through to the HasInverz search over the list.
				if (IsInverz)
					return KuldemenyIrany.Inverz;
				if (Feladojegyzek.IsLehivasos)
					return KuldemenyIrany.Lehivasos;
				if (!HasInverz)
					return KuldemenyIrany.NormalInverzNelkul;

				return KuldemenyIrany.NormalInverzzel;
			}
		}

		public int MeretX
		{
			get { return _kuldemenyEntity.MeretX; }
			set { _kuldemenyEntity.MeretX = value; }
		}

		public int MeretY
		{
			get { return _kuldemenyEntity.MeretY; }
			set { _kuldemenyEntity.MeretY = value; }
		}

		public int MeretZ
		{
			get { return _kuldemenyEntity.MeretZ; }
			set { _kuldemenyEntity.MeretZ = value; }
		}

		public string MeretKategoria
		{
			get { return _kuldemenyEntity.MeretKategoria; }
			set { _kuldemenyEntity.MeretKategoria = value; }
		}

		public string Partnerkod
		{
			get { return _kuldemenyEntity.CimzettPartnerKod; }
			set { _kuldemenyEntity.CimzettPartnerKod = value; }
		}

		public string CimzettTelepules
		{
			get { return _kuldemenyEntity.CimzettTelepules; }
		}

		public string CimzettIranyitoszam
		{
			get { return _kuldemenyEntity.CimzettIrsz; }
		}

		public string CimzettKozteruletNev
		{
			get { return _kuldemenyEntity.CimzettKozterulet; }
		}

		public string CimzettKozteruletJelleg
		{
			get { return _kuldemenyEntity.CimzettKozteruletJelleg; }
		}

		public string CimzettKozteruletHazszam
		{
			get { return _kuldemenyEntity.CimzettHazszam; }
		}

		public string CimzettCimadatMegjegyzes
		{
			get { return _kuldemenyEntity.Megjegyzes; }
		}

		public string CimzettEmail
		{
			get { return _kuldemenyEntity.CimzettEmail; }
		}

		public string CimzettTelefon
		{
			get { return _kuldemenyEntity.CimzettTelefon; }
		}

		public TertivevenyNyomtatasiStatus TertivevenyStatusz
		{
			get { return (TertivevenyNyomtatasiStatus) _kuldemenyEntity.TertivevenyStatusz; }
			set
			{
				if (_kuldemenyEntity.TertivevenyStatusz != (int) value)
				{
					_kuldemenyEntity.TertivevenyStatusz = (int) value;
					OnPropertyChanged("TertivevenyStatusz");
				}
			}
		}

		public string Telefonszam
		{
			get { return _kuldemenyEntity.CimzettTelefon; }
		}

		public string DijTipus
		{
			get { return _kuldemenyEntity.DijTipus; }
			set { _kuldemenyEntity.DijTipus = value; }
		}

		public int? SzallitmanySorszam
		{
			get
			{
				// Returns a number only for a non-empty DijTipus other than "DARAB". Sources are
				// tried in order: the internal override, then _briteviaVarazslo, then the entity's
				// Szallitmany, then the entity's own field.
				if (!string.IsNullOrEmpty(_kuldemenyEntity.DijTipus) && _kuldemenyEntity.DijTipus != "DARAB")
				{
					if (_szallitmanySorszam.HasValue)
						return _szallitmanySorszam;
					if (_briteviaVarazslo != null)
						return _briteviaVarazslo.iSzallitmanySorszam;
					if (_kuldemenyEntity.Szallitmany != null)
						return _kuldemenyEntity.Szallitmany.SzallitmanySorszam;
					return _kuldemenyEntity.SzallitmanySorszam;
				}
				else
				{
					return null;
				}
			}
			internal set { _szallitmanySorszam = value; }
		}

		public int SzallitmanyKuldemenyekSzama
		{
			get
			{
				// The _briteviaVarazslo count wins once it is loaded. Otherwise, siblings with the
				// same non-zero SzallitmanyId are counted, this item included, preferring the
				// entity's Feladojegyzek list over the wrapper's. Any exception during the count
				// yields 0.
				if (_briteviaVarazslo != null)
					return _briteviaVarazslo.iSzallitmanyKuldemenyekSzama;
				if (_kuldemenyEntity.SzallitmanyId != 0)
				{
					try
					{
						return _kuldemenyEntity.Feladojegyzek != null
							? _kuldemenyEntity.Feladojegyzek.Kuldemenyek.Count(
								k => k.SzallitmanyId == _kuldemenyEntity.SzallitmanyId)
							: _feladojegyzek.Kuldemenyek.Count(
								k => k.SzallitmanyId == _kuldemenyEntity.SzallitmanyId);
					}
					catch (Exception)
					{
						return 0;
					}
				}
				else
					return 0;
			}
		}

		public bool SzallitmanyEgyutesKezbesitese
		{
			get
			{
				// Without _briteviaVarazslo, this takes IsSzallitmanyKezelt from the first item in
				// the entity's list that shares this SzallitmanyId. First needs at least one such
				// item, which holds when this entity is itself in that list.
				if (_briteviaVarazslo != null)
					return _briteviaVarazslo.bSzallitmanyEgyutesKezbesitese;
				if (_kuldemenyEntity.Feladojegyzek.Kuldemenyek != null)
					if (_kuldemenyEntity.SzallitmanyId != 0)
					{
						return
							_kuldemenyEntity.Feladojegyzek.Kuldemenyek.First(
								k => k.SzallitmanyId == _kuldemenyEntity.SzallitmanyId).IsSzallitmanyKezelt;
					}
				return false;
			}
		}

		public int SzallitmanyKuldemenyekSzama_UVSZ
		{
			get
			{
				// Counts the siblings in the same shipment that have IsFizDijalNoveltUv set;
				// SzallitmanyId 0 means no shipment and gives 0.
				if (_briteviaVarazslo != null)
					return _briteviaVarazslo.iSzallitmanyKuldemenyekSzama_UVSZ;
				else if (_kuldemenyEntity.SzallitmanyId != 0)
				{
					return
						_kuldemenyEntity.Feladojegyzek.Kuldemenyek.Count(
							k => k.SzallitmanyId == _kuldemenyEntity.SzallitmanyId && k.IsFizDijalNoveltUv);
				}
				return 0;
			}
		}

		public CimiratNyomtatasiStatus CimiratStatusz
		{
			get { return (CimiratNyomtatasiStatus) _kuldemenyEntity.CimiratNyomtatasiStatusz; }
			set
			{
				// The event fires only when the stored int actually changes, so setting the same
				// status twice raises it once.
				if (_kuldemenyEntity.CimiratNyomtatasiStatusz != (int) value)
				{
					_kuldemenyEntity.CimiratNyomtatasiStatusz = (int) value;
					OnPropertyChanged("CimiratStatusz");
				}
			}
		}

		public CimiratEmailStatus EmailStatusz
		{
			get { return (CimiratEmailStatus) _kuldemenyEntity.CimiratEmailStatusz; }
			set
			{
				// Like CimiratStatusz, this raises the event only on a real change of the stored
				// int.
				if (_kuldemenyEntity.CimiratEmailStatusz != (int) value)
				{
					_kuldemenyEntity.CimiratEmailStatusz = (int) value;
					OnPropertyChanged("CimiratStatusz");
				}
			}
		}

		public string KuldemenyStatusText
		{
			get
			{
				// Any e-mail status above zero takes precedence over the print status, so an item
				// marked for e-mail shows the e-mail key whatever its print state. Values outside
				// the listed cases give an empty string.
				if (_kuldemenyEntity.CimiratEmailStatusz > 0)
				{
					switch (_kuldemenyEntity.CimiratEmailStatusz)
					{
						case 1:
							return "CIMIRAT_EMAIL_KULDESRE_JELOLVE";
						case 2:
							return "CIMIRAT_EMAIL_KULDES_FOLYAMATBAN";
						case 3:
							return "CIMIRAT_EMAIL_ELKULDVE";
						case 4:
							return "CIMIRAT_EMAIL_HIBAS";
						default:
							return string.Empty;
					}
				}
				else
				{
					switch (_kuldemenyEntity.CimiratNyomtatasiStatusz)
					{
						case 0:
							return "CIMIRAT_NINCS_NYOMTATVA";
						case 1:
							return "CIMIRAT_NYOMTATVA";
						case 2:
							return "CIMIRAT_UJRA_NYOMTATANDO";
						default:
							return string.Empty;
					}
				}
			}
		}

		public string TertivevenyStatusText
		{
			get
			{
				// Returns a status key only when the comma string holds K_TEV; without that
				// service the text is empty whatever TertivevenyStatusz holds.
				if (!string.IsNullOrEmpty(_kuldemenyEntity.Szolgaltatasok) &&
				    _kuldemenyEntity.Szolgaltatasok.Contains("K_TEV"))
				{
					switch (_kuldemenyEntity.TertivevenyStatusz)
					{
						case 0:
							return "TV_NINCS_NYOMTATVA";
						case 1:
							return "TV_NYOMTATVA";
						case 2:
							return "TV_UJRA_NYOMTATANDO";
						default:
							return string.Empty;
					}
				}
				return string.Empty;
			}
		}

		public bool IsSzallitmanyKezelet
		{
			get { return _kuldemenyEntity.IsSzallitmanyKezelt; }
			set { _kuldemenyEntity.IsSzallitmanyKezelt = value; }
		}

		public long? SzallitmanyId
		{
			get { return _kuldemenyEntity.SzallitmanyId; }
		}

		public string CimzettNev
		{
			get { return _kuldemenyEntity.CimzettNev; }
		}

		public int Ragszam
		{
			get { return _kuldemenyEntity.Ragszam; }
		}

		public string RagszamRovid
		{
			get
			{
				// Needs an Azonosito of at least 13 characters when it is not empty, since
				// Substring(0, 13) throws on a shorter string.
				if (!string.IsNullOrEmpty(Azonosito))
				{
					return Azonosito.Substring(0, 13);
				}
				return "";
			}
		}

		public decimal Tomeg
		{
			get { return _kuldemenyEntity.Suly; }
			set { _kuldemenyEntity.Suly = value; }
		}

		public decimal OsszTomeg
		{
			get
			{
				// Sums Tomeg over every list item with the same VezerId, this one included if it
				// is in the list: items of 2.5 and 1.5 sharing VezerId 7 give 4.0. VezerId 0 skips
				// the sum and returns the cached field.
				if (VezerId != 0 && _ossztomeg == 0)
				{
					if (Feladojegyzek != null && Feladojegyzek.Kuldemenyek != null)
						_ossztomeg = Feladojegyzek.Kuldemenyek.Where(x => x.VezerId == VezerId).Sum(x => x.Tomeg);
				}
				return _ossztomeg;
			}
		}

		public decimal Utanvetel
		{
			get { return _kuldemenyEntity.UvOsszeg; }
			set
			{
				// Keeps the set and the string in step: 1200 adds K_UVT to both, and 0 or a
				// negative amount removes it from both.
				_kuldemenyEntity.UvOsszeg = value;

				if (_kuldemenyEntity.UvOsszeg > 0)
				{
					Kulonszolgaltatasok.Add("K_UVT");
					_kuldemenyEntity.Szolgaltatasok = appendKszolg(_kuldemenyEntity.Szolgaltatasok, "K_UVT");
				}
				else
				{
					Kulonszolgaltatasok.Remove("K_UVT");
					_kuldemenyEntity.Szolgaltatasok = removeKszolg(_kuldemenyEntity.Szolgaltatasok, "K_UVT");
				}
			}
		}

		public string UtanvetelDisplayText
		{
			get { return (IsFizDijalNoveltUv ? FizDijjalNoveltUv : Utanvetel).ToString(); }
		}

		public bool IsFizDijalNoveltUvEnabled
		{
			get
			{
				// Disabled without a positive cash-on-delivery amount and always enabled once it
				// is on. Otherwise, it is enabled unless _briteviaVarazslo is loaded and reports
				// bVanFizDijjalNoveltASzallitmanyban.
				if (Utanvetel <= 0)
					return false;
				if (IsFizDijalNoveltUv)
					return true;
				return !_isBriteviaLoaded || !_briteviaVarazslo.bVanFizDijjalNoveltASzallitmanyban;
			}
		}

		public bool IsFizDijalNoveltUv
		{
			get { return _kuldemenyEntity.IsFizDijalNoveltUv; }
			set { _kuldemenyEntity.IsFizDijalNoveltUv = value; }
		}

		public decimal Ertek
		{
			get { return _kuldemenyEntity.EnyOsszeg; }
			set
			{
				_kuldemenyEntity.EnyOsszeg = value;

				// Same pattern as Utanvetel, with K_ENY: a positive value adds the code to set and
				// string, anything else removes it.
				if (_kuldemenyEntity.EnyOsszeg > 0)
				{
					Kulonszolgaltatasok.Add("K_ENY");
					_kuldemenyEntity.Szolgaltatasok = appendKszolg(_kuldemenyEntity.Szolgaltatasok, "K_ENY");
				}
				else
				{
					Kulonszolgaltatasok.Remove("K_ENY");
					_kuldemenyEntity.Szolgaltatasok = removeKszolg(_kuldemenyEntity.Szolgaltatasok, "K_ENY");
				}
			}
		}

		public decimal FizDij
		{
			get { return _kuldemenyEntity.FizDij; }
		}

		public decimal AlapDij
		{
			get { return _kuldemenyEntity.AlapDij; }
		}

		public decimal KulonszolgDij
		{
			get
			{
				// With no stored KulonDij, the fee is derived as FizDij minus AlapDij: 1500 and
				// 1000 give 500.
				if (_kuldemenyEntity.KulonDij == null)
					return _kuldemenyEntity.FizDij - _kuldemenyEntity.AlapDij;
				return _kuldemenyEntity.KulonDij.Value;
			}
		}

		public double EUtDijSzazalek
		{
			get { return _kuldemenyEntity.EUtDijSzazalek; }
			set { _kuldemenyEntity.EUtDijSzazalek = value; }
		}

		public double EUtdij
		{
			get { return _kuldemenyEntity.EUtDij; }
		}

		public string OrzesiIdo
		{
			get { return _kuldemenyEntity.OrzIdo; }
			set
			{
				// The flag is raised before the value is stored, and it stays true even if the
				// same value is written again.
				_isOrzidoModified = true;
				_kuldemenyEntity.OrzIdo = value;
			}
		}

		public Kuldemeny KapcsolodoAlapKuldemeny
		{
			get
			{
				// Only an IsCsereInverz item has a base item: the non-inverse item in the list
				// with the same Ragszam. SingleOrDefault throws if more than one such item exists.
				if (!IsCsereInverz)
					return null;

				if (Feladojegyzek == null)
					return null;

				if (Feladojegyzek.Kuldemenyek == null)
					return null;

				return Feladojegyzek.Kuldemenyek.Where(k => k.Ragszam == Ragszam && !k.IsInverz).SingleOrDefault();
			}
		}

		public Kuldemeny KapcsolodoInverz
		{
			get
			{
				// Searches the list once for another item with the same Ragszam whose entity
				// IsInverz, then caches the result. An inverse added to the list later is not seen
				// by this instance.
				if (!_kapcsolodoInverzChecked)
				{
					_kapcsolodoInverz = Feladojegyzek.Kuldemenyek.Where(
						kuldemeny =>
						{
							KuldemenyEntity kuldemenyEntity = kuldemeny.GetEntity();
							return
								kuldemeny != this
								&& kuldemenyEntity.Ragszam == Ragszam
								&& kuldemenyEntity.IsInverz;
						}).FirstOrDefault();
					_kapcsolodoInverzChecked = true;
				}
				return _kapcsolodoInverz;
			}
		}

		public bool HasInverz
		{
			get { return KapcsolodoInverz != null; }
		}

		public bool IsUjKuldemeny
		{
			// An entity Id of 0 counts as new.
			get { return _kuldemenyEntity.Id == 0; }
		}

		public string Idoablak
		{
			get { return _kuldemenyEntity.IdoAblak; }
			set { _kuldemenyEntity.IdoAblak = value; }
		}

		public string IdoablakKezd
		{
			get
			{
				try
				{
					// Takes the hour before the first colon of the part before '-': "08:00-09:00"
					// gives "08". A null or malformed value throws inside the try and yields "".
					return Idoablak.Split('-')[0].Split(':')[0];
				}
				catch
				{
					return "";
				}
			}
		}

		public string IdoablakVeg
		{
			get
			{
				try
				{
					// Takes the hour of the part after '-': "08:00-09:00" gives "09". A value
					// without '-' throws IndexOutOfRange, which the catch turns into "".
					return (Idoablak.Split('-')[1]).Split(':')[0];
				}
				catch
				{
					return "";
				}
			}
		}

		public string Fixnap
		{
			get { return _kuldemenyEntity.DFixNapiKezb; }
			set { _kuldemenyEntity.DFixNapiKezb = value; }
		}

		public string FixnapText
		{
			get
			{
				// Reads an eight-digit stored value in three parts: "abcdefgh" becomes
				// "abcd.ef.gh.". FillEntityfromImportDataRow produces this stored form by removing
				// the dots.
				if (!string.IsNullOrEmpty(_kuldemenyEntity.DFixNapiKezb))
				{
					return string.Format("{0}.{1}.{2}.", _kuldemenyEntity.DFixNapiKezb.Substring(0, 4),
						_kuldemenyEntity.DFixNapiKezb.Substring(4, 2), _kuldemenyEntity.DFixNapiKezb.Substring(6, 2));
				}
				return "";
			}
		}

		public string Alapszolgaltatas
		{
			get { return _kuldemenyEntity.Alapszolgaltatas; }
			set { _kuldemenyEntity.Alapszolgaltatas = value; }
		}

		public string Hulladek
		{
			get { return _kuldemenyEntity.Hulladek; }
			set { _kuldemenyEntity.Hulladek = value; }
		}

		/// <summary>
		/// Csomagvezér küldemény
		/// </summary>
		public Kuldemeny Vezer
		{
			// Finds the first list item whose Id equals this entity's VezerId, or null if there is
			// none.
			get { return Feladojegyzek.Kuldemenyek.FirstOrDefault(k => k.Id == _kuldemenyEntity.VezerId); }
		}

		public long VezerId
		{
			get { return _kuldemenyEntity.VezerId; }
			set { _kuldemenyEntity.VezerId = value; }
		}

		public string CimadatMegnevezes
		{
			get { return _kuldemenyEntity.CimadatMegnevezes; }
			set { _kuldemenyEntity.CimadatMegnevezes = value; }
		}

		public decimal SzallitmanyOssztomeg
		{
			get
			{
				// Both shipment totals are 0 until LoadDijszamitas has loaded _briteviaVarazslo.
				if (_isBriteviaLoaded)
					return _briteviaVarazslo.dSzallitmanyOsszSuly;
				return 0;
			}
		}

		public decimal SzallitmanyDij
		{
			get
			{
				if (_isBriteviaLoaded)
					return _briteviaVarazslo.dSzallitmanyOsszDij;
				return 0;
			}
		}

		public string SzallitasiDijGridre
		{
			get
			{
				// Only for items with IsFizDijalNoveltUv and a shipment list. It shows
				// SzallitasiDij minus the cash-on-delivery amount minus EUtDij, in invariant
				// culture: 5000 - 4000 - 100 gives "900". Every other case is an empty string.
				if (IsFizDijalNoveltUv)
				{
					if (_kuldemenyEntity.Szallitmany != null && _kuldemenyEntity.Szallitmany.Kuldemenyek != null)
					{
						decimal szallitasiDij = _kuldemenyEntity.SzallitasiDij - _kuldemenyEntity.UvOsszeg;
						szallitasiDij -= (decimal) _kuldemenyEntity.EUtDij;
						return szallitasiDij.ToString(CultureInfo.InvariantCulture);
					}
					return "";
				}
				else
				{
					return "";
				}
			}
		}

		public decimal FizDijjalNoveltUv
		{
			get
			{
				// With IsFizDijalNoveltUv set, the collected amount is the whole SzallitasiDij;
				// TotalUv falls back to UvOsszeg when the flag is off.
				if (IsFizDijalNoveltUv)
				{
					return _kuldemenyEntity.SzallitasiDij;
				}
				return 0;
			}
		}

		public decimal TotalUv
		{
			get
			{
				if (IsFizDijalNoveltUv)
				{
					return _kuldemenyEntity.SzallitasiDij;
				}
				return _kuldemenyEntity.UvOsszeg;
			}
		}

		public int Sorszam
		{
			get { return _kuldemenyEntity.Sorszam; }
			set { _kuldemenyEntity.Sorszam = value; }
		}

		/// <summary>
		/// These two values live only on this wrapper, not in the entity, so they are lost when a
		/// new wrapper is built for the same entity; ToString includes them.
		/// </summary>
		public string KezeloAdat1 { get; set; }

		public string KezeloAdat2 { get; set; }

		private string mImportStatusz;

		/// <summary>
		/// Unlike the status setters above, this raises PropertyChanged on every set, even when the
		/// value is unchanged.
		/// </summary>
		public string ImportStatusz
		{
			get { return mImportStatusz; }
			set
			{
				mImportStatusz = value;
				OnPropertyChanged("ImportStatusz");
			}
		}

		private string mImportHibauzenet;

		public string ImportHibauzenet
		{
			get { return mImportHibauzenet; }
			set
			{
				mImportHibauzenet = value;
				OnPropertyChanged("ImportHibauzenet");
			}
		}

		public string UgyfelAdat1
		{
			get { return _kuldemenyEntity.Ugyfeladat1; }
			set { _kuldemenyEntity.Ugyfeladat1 = value; }
		}

		public string UgyfelAdat2
		{
			get { return _kuldemenyEntity.Ugyfeladat2; }
			set { _kuldemenyEntity.Ugyfeladat2 = value; }
		}

		public string Megjegyzes
		{
			get { return _kuldemenyEntity.Megjegyzes; }
			set { _kuldemenyEntity.Megjegyzes = value; }
		}

		public string KezbHely
		{
			get { return _kuldemenyEntity.KezbHely; }
			set { _kuldemenyEntity.KezbHely = value; }
		}

		public string CimzettCim
		{
			get
			{
				// Joins the non-empty parts with single spaces and skips empty ones: name "Fo",
				// type "utca", number "1", no label and no note give "Fo utca 1".
				StringBuilder sb = new StringBuilder();

				if (!string.IsNullOrEmpty(CimzettKozteruletNev))
				{
					sb.Append(CimzettKozteruletNev);
				}

				if (!string.IsNullOrEmpty(CimzettKozteruletJelleg))
				{
					if (sb.Length > 0)
					{
						sb.Append(" ");
					}
					sb.Append(CimzettKozteruletJelleg);
				}

				if (!string.IsNullOrEmpty(CimzettKozteruletHazszam))
				{
					if (sb.Length > 0)
					{
						sb.Append(" ");
					}
					sb.Append(CimzettKozteruletHazszam);
				}

				if (!string.IsNullOrEmpty(CimadatMegnevezes))
				{
					if (sb.Length > 0)
					{
						sb.Append(" ");
					}
					sb.Append(CimadatMegnevezes);
				}

				if (!string.IsNullOrEmpty(Megjegyzes))
				{
					if (sb.Length > 0)
					{
						sb.Append(" ");
					}
					sb.Append(Megjegyzes);
				}
				return sb.ToString();
			}
		}

		public string CimzettCimMegjegyzesNelkul
		{
			get
			{
				// Same joining as CimzettCim, without the trailing note.
				StringBuilder sb = new StringBuilder();

				if (!string.IsNullOrEmpty(CimzettKozteruletNev))
				{
					sb.Append(CimzettKozteruletNev);
				}

				if (!string.IsNullOrEmpty(CimzettKozteruletJelleg))
				{
					if (sb.Length > 0)
					{
						sb.Append(" ");
					}
					sb.Append(CimzettKozteruletJelleg);
				}

				if (!string.IsNullOrEmpty(CimzettKozteruletHazszam))
				{
					if (sb.Length > 0)
					{
						sb.Append(" ");
					}
					sb.Append(CimzettKozteruletHazszam);
				}

				if (!string.IsNullOrEmpty(CimadatMegnevezes))
				{
					if (sb.Length > 0)
					{
						sb.Append(" ");
					}
					sb.Append(CimadatMegnevezes);
				}

				return sb.ToString();
			}
		}

		public string CimzettTeljesCim
		{
			get
			{
				// Always inserts both spaces, so an empty postcode or town still leaves a leading
				// or doubled space before the street part.
				StringBuilder sb = new StringBuilder();

				sb.Append(CimzettIranyitoszam);
				sb.Append(" ");
				sb.Append(CimzettTelepules);
				sb.Append(" ");
				sb.Append(CimzettCim);

				return sb.ToString();
			}
		}

		public string GetSzolgaltatasokExportStr
		{
			get
			{
				// The export form removes every space from the display string: "UVT, ORZ_5, KH_HA"
				// becomes "UVT,ORZ_5,KH_HA".
				string szolg = GetSzolgaltatasokDisplayStr();
				if (!string.IsNullOrEmpty(szolg))
				{
					szolg = szolg.Replace(" ", "");
				}
				return szolg;
			}
		}

		public string Kulonszolgstring
		{
			get { return GetSzolgaltatasokDisplayStr(); }
		}

		public string CimzettPartnerkodDisplayText
		{
			// For inverse items the display swaps the parties: the list's sender data shows as
			// recipient and the entity's recipient data as sender, and the partner code is hidden.
			get { return _kuldemenyEntity.IsInverz ? string.Empty : _kuldemenyEntity.CimzettPartnerKod; }
		}

		public string CimzettNevDisplayText
		{
			get { return _kuldemenyEntity.IsInverz ? Feladojegyzek.FeladoNev : _kuldemenyEntity.CimzettNev; }
		}

		public string CimzettCimDisplayText
		{
			get { return _kuldemenyEntity.IsInverz ? Feladojegyzek.FeladoTeljesCime : CimzettTeljesCim; }
		}

		public string CimzettEmailDisplayText
		{
			get { return _kuldemenyEntity.IsInverz ? Feladojegyzek.FeladoEmail : CimzettEmail; }
		}

		public string CimzettTelefonDisplayText
		{
			get { return _kuldemenyEntity.IsInverz ? Feladojegyzek.FeladoTelefonszam : CimzettTelefon; }
		}

		public string FeladoNevDisplayText
		{
			get { return _kuldemenyEntity.IsInverz ? _kuldemenyEntity.CimzettNev : Feladojegyzek.FeladoNev; }
		}

		public string FeladoCimDisplayText
		{
			get { return _kuldemenyEntity.IsInverz ? CimzettTeljesCim : Feladojegyzek.FeladoTeljesCime; }
		}

		public string FeladoEmailDisplayText
		{
			get { return _kuldemenyEntity.IsInverz ? CimzettEmail : Feladojegyzek.FeladoEmail; }
		}

		public string FeladoTelefonDisplayText
		{
			get { return _kuldemenyEntity.IsInverz ? CimzettTelefon : Feladojegyzek.FeladoTelefonszam; }
		}

		public bool IsFNKEnabled
		{
			// Calls _briteviaVarazslo directly, so reading it before LoadDijszamitas throws
			// NullReferenceException.
			get { return _briteviaVarazslo.isFNKEnabled(); }
		}

		public int? KezelesiMod
		{
			get { return _kuldemenyEntity.KezelesiMod; }
		}

		#endregion üzleti metódusok, tulajdonságok

		#region IKuldemeny Members

		/// <summary> Küldemeny létrehozása</summary>
		public static Kuldemeny GetUjKuldemeny(Feladojegyzek feladojegyzek, KuldemenyEntity kuldemenyEntity = null)
		{
			// The constructor is private, so instances come only from this factory; a null entity
			// yields one with default values.
			return new Kuldemeny(feladojegyzek, kuldemenyEntity);
		}

		# endregion

		/// <summary>
		/// Küldemény entitás beállítása a migráció miatt... (az BRITEVIA-ban Repository hiányában nem tároltuk el még:-()
		/// </summary>
		/// <param name="pEntity"></param>
		public void SetUjKuldemenyEntitas(KuldemenyEntity pEntity)
		{
			// Keeps the current Sorszam on the incoming entity and stores its set as a comma
			// string, then sets the set to null. Kulonszolgaltatasok on the wrapper returns that
			// null afterwards.
			pEntity.Sorszam = _kuldemenyEntity.Sorszam;
			_kuldemenyEntity = pEntity;

			_kuldemenyEntity.Szolgaltatasok = string.Join(",", _kuldemenyEntity.Kulonszolgaltatasok);
			_kuldemenyEntity.Kulonszolgaltatasok = null;
		}

		private string appendKszolg(string mihez, string mit)
		{
			// Adds a code only if the string does not already contain it: ("K_ORZ", "K_UVT") gives
			// "K_ORZ,K_UVT", and repeating the call returns it unchanged. An empty base string
			// returns the code alone.
			if (string.IsNullOrEmpty(mit)) return mihez;
			if (string.IsNullOrEmpty(mihez)) return mit;
			if (mihez.Contains(mit)) return mihez;
			return string.Format("{0},{1}", mihez, mit);
		}

		private string removeKszolg(string mihez, string mit)
		{
			// Deletes the code and closes the gap: removing "K_UVT" from "K_ORZ,K_UVT,K_ENY"
			// leaves "K_ORZ,,K_ENY", which becomes "K_ORZ,K_ENY". Trim(',') drops a comma left at
			// either end.
			if (string.IsNullOrEmpty(mihez)) return string.Empty;
			return mihez.Replace(mit, "").Replace(",,", ",").Trim(',');
		}

		public List<string> GetIdoablakLista()
		{
			// Needs LoadDijszamitas first, as the call on _briteviaVarazslo has no null check; it
			// passes the recipient postcode.
			return _briteviaVarazslo.IDALista(_kuldemenyEntity.CimzettIrsz);
		}

		public IDictionary<string, string> GetHulladekLista()
		{
			return _briteviaVarazslo.HulladekLista();
		}

		public List<string> GetFixnapLista(DateTime dFeladas)
		{
			return _briteviaVarazslo.FNKLista(dFeladas);
		}

		/// <summary>
		/// Kiválasztott felesleges különszolgáltatások törlése
		/// </summary>
		public void KulonszolgTorles(HashSet<string> kiveveEzeket)
		{
			// Keeps only the codes found in kiveveEzeket and removes all others. The removals are
			// collected first because a HashSet cannot be changed while it is being enumerated.
			var cut = new HashSet<string>();
			foreach (var item in Kulonszolgaltatasok)
				if (!kiveveEzeket.Contains(item))
					cut.Add(item);

			foreach (var item in cut)
				Kulonszolgaltatasok.Remove(item);
		}


		/// <summary>
		/// Opens the list's fee wizard for this item, as NemzetkoziKuldemeny.LoadDijszamitas does: a
		/// new item, a new inverse item tied to the parent's tracking number, a further exchange
		/// parcel, or the modification of an existing item. Dijszamitas does nothing until this has run.
		/// </summary>
		public void LoadDijszamitas(bool isModositas, KuldemenyEntity kuldemenyEntity = null, bool plusInverz = false, bool tovabbiCsereCsomag = false)
		{
			// Without an explicit entity, the item's own entity is passed on.
			if (kuldemenyEntity == null)
				kuldemenyEntity = _kuldemenyEntity;

			var alapBeallitasok = new BeallitasokManager().GetAlapbeallitasok();
			// The NetCsomagDijazas setting counts as on only when it is exactly "1".
			bool netcsomagdijazas = alapBeallitasok.NetCsomagDijazas == "1";

			// The first true flag wins: isModositas over tovabbiCsereCsomag over plusInverz, and a
			// plain new item only when all three are false. The two inverse variants are tied to
			// the given entity's Ragszam.
			if (isModositas)
				_briteviaVarazslo = _feladojegyzek.DalvorixJegyzek.KuldemenyModositas(kuldemenyEntity, netcsomagdijazas);
			else if (tovabbiCsereCsomag)
				_briteviaVarazslo = _feladojegyzek.DalvorixJegyzek.UjCsereInverzKuldemeny(kuldemenyEntity.Ragszam);
			else if (plusInverz)
				_briteviaVarazslo = _feladojegyzek.DalvorixJegyzek.UjInverzKuldemeny(kuldemenyEntity.Ragszam, netcsomagdijazas);
			else
				_briteviaVarazslo = _feladojegyzek.DalvorixJegyzek.UjKuldemeny(netcsomagdijazas);

			_isBriteviaLoaded = true;
		}

		public string Dijszamitas(ref int iImport, bool csakTomeggel = false)
		{
			if (_isBriteviaLoaded)
			{
				string dijszamHibauzenet = string.Empty;

				// An inverse item is priced with zero weight in one pass. A normal item gets a
				// first pass with placeholder values, then its real values back before the second
				// pass.
				if (_kuldemenyEntity.IsInverz)
					_kuldemenyEntity.Suly = 0;
				else
				{
					decimal eredetiErtek = _kuldemenyEntity.EnyOsszeg;
					decimal eredetiSuly = _kuldemenyEntity.Suly;
					decimal eredetiUtanvet = _kuldemenyEntity.UvOsszeg;

					// Positive value and cash-on-delivery amounts become 1, and weight becomes 1
					// even when it was 0. For value 25000, cash on delivery 0 and weight 3.2, the
					// first pass sees 1, 0 and 1.
					if (_kuldemenyEntity.EnyOsszeg > 0)
						_kuldemenyEntity.EnyOsszeg = 1;

					if (_kuldemenyEntity.UvOsszeg > 0)
						_kuldemenyEntity.UvOsszeg = 1;

					_kuldemenyEntity.Suly = 1;

					// _kuldemenyEntity is passed by ref, so the call may replace the reference.
					// The restore below writes into whatever entity the field holds after the
					// call.
					dijszamHibauzenet = _briteviaVarazslo.SetKuldemenyAdatok(ref _kuldemenyEntity, ref iImport);

					_kuldemenyEntity.EnyOsszeg = eredetiErtek;
					_kuldemenyEntity.UvOsszeg = eredetiUtanvet;
					_kuldemenyEntity.Suly = eredetiSuly;
				}

				// The second pass is skipped only for a non-inverse item when csakTomeggel is true
				// and Suly is 0 or less. For example, an import row with no weight keeps the first
				// pass's message.
				if ((!csakTomeggel) || (csakTomeggel && _kuldemenyEntity.Suly > 0) || _kuldemenyEntity.IsInverz)
					dijszamHibauzenet = _briteviaVarazslo.SetKuldemenyAdatok(
						ref _kuldemenyEntity, ref iImport);

				// When the second pass runs, its message replaces the first's; an empty message
				// from a pass that ran means no error is returned.
				if (!string.IsNullOrEmpty(dijszamHibauzenet))
					return dijszamHibauzenet;
			}

			return string.Empty;
		}

		/// <summary> Kézbesítési cím beállítása fogadó képernyő után</summary>
		public string SetPreCimadat(Partner pPartner, ref bool isUjSzallitmany)
		{
			// Builds the call data from the partner's selected address, including its own delivery
			// mode. It returns the message from _briteviaVarazslo, which may set isUjSzallitmany
			// through the ref. Before LoadDijszamitas it returns an empty string and leaves the
			// flag untouched.
			if (_isBriteviaLoaded)
			{
				var cimadat = new ZallaZa.DralaTo.clsSzallitmanyCimadat()
				{
					sHazszam = pPartner.KivalasztottCim.Hazszam,
					sIrsz = pPartner.KivalasztottCim.Irsz,
					sKozteruletJelleg = pPartner.KivalasztottCim.Jelleg,
					sKozteruletNev = pPartner.KivalasztottCim.KozteruletNev,
					sNev = pPartner.Nev,
					sTelepules = pPartner.KivalasztottCim.Telepules,
					sTelvoTiaNev = pPartner.KivalasztottCim.Megnevezes,
					sKezbesitesHelye = pPartner.KivalasztottCim.KezbesitesiMod
				};

				return _briteviaVarazslo.PreSetCimadat(cimadat, ref isUjSzallitmany);
			}
			else
				return string.Empty;
		}

		/// <summary>
		/// Címadat átprogramozási kérdésre adott válasz kezelése
		/// </summary>
		public void AtvarazsolValasz(Partner pPartner, bool valasz)
		{
			// Sends the same address data as SetPreCimadat and picks the yes or no call from
			// valasz; nothing happens before LoadDijszamitas.
			if (_isBriteviaLoaded)
			{
				var cimadat = new ZallaZa.DralaTo.clsSzallitmanyCimadat()
				{
					sHazszam = pPartner.KivalasztottCim.Hazszam,
					sIrsz = pPartner.KivalasztottCim.Irsz,
					sKozteruletJelleg = pPartner.KivalasztottCim.Jelleg,
					sKozteruletNev = pPartner.KivalasztottCim.KozteruletNev,
					sNev = pPartner.Nev,
					sTelepules = pPartner.KivalasztottCim.Telepules,
					sTelvoTiaNev = pPartner.KivalasztottCim.Megnevezes,
					sKezbesitesHelye = pPartner.KivalasztottCim.KezbesitesiMod
				};

				if (valasz)
					_briteviaVarazslo.AtvarazsolValaszIgen(cimadat);
				else
					_briteviaVarazslo.AtvarazsolValaszNem(cimadat);
			}
		}

		///<summary> Címadat beállítása</summary>
		public void SetCimadat(Partner pPartner, bool isUjSzallitmany, string pKezbMod)
		{
			// Unlike SetPreCimadat, the delivery place sent here is the pKezbMod argument, not the
			// address's KezbesitesiMod.
			if (_isBriteviaLoaded)
			{
				var cimadat = new ZallaZa.DralaTo.clsSzallitmanyCimadat()
				{
					sHazszam = pPartner.KivalasztottCim.Hazszam,
					sIrsz = pPartner.KivalasztottCim.Irsz,
					sKozteruletJelleg = pPartner.KivalasztottCim.Jelleg,
					sKozteruletNev = pPartner.KivalasztottCim.KozteruletNev,
					sNev = pPartner.Nev,
					sTelepules = pPartner.KivalasztottCim.Telepules,
					sTelvoTiaNev = pPartner.KivalasztottCim.Megnevezes,
					sKezbesitesHelye = pKezbMod
				};

				_briteviaVarazslo.SetCimadat(cimadat, isUjSzallitmany);
			}

			// Telefonszám beállítása E-ÜZENET szolgáltatás esetén
			PartnerEllenorzes.FormazottTelefonszam telszam;
			// A valid number is stored in the formatted form. An invalid one clears the phone and,
			// when EEloj is 2, sets it back to 0.
			telszam = PartnerEllenorzes.TelefonszamFormazas(pPartner.Telefonszam);
			if (telszam.isValid)
			{
				_kuldemenyEntity.CimzettTelefon = telszam.BRITEVIAFormatumErtek;
			}
			else
			{
				if (_kuldemenyEntity.EEloj == 2)
				{
					_kuldemenyEntity.EEloj = 0;
				}
				_kuldemenyEntity.CimzettTelefon = "";
			}

			// E-Üzenet lehetőség törlése, ha nincs érvényes email cím
			if (string.IsNullOrEmpty(pPartner.Email) || pPartner.Email.Length > 60 ||
			    !new System.Text.RegularExpressions.Regex(
				    "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$")
					    .IsMatch(pPartner.Email))
			{
				// Only EEloj value 1 is cleared here, mirroring the phone branch that clears only
				// 2. The email itself is stored below whether or not it passed the 60-character
				// limit and the pattern.
				if (_kuldemenyEntity.EEloj == 1)
				{
					_kuldemenyEntity.EEloj = 0;
				}
			}

			_kuldemenyEntity.CimzettEmail = pPartner.Email;

			// These copies run whether or not LoadDijszamitas has been called, so the entity
			// always mirrors the chosen partner. GetPartner reads the same fields back in the
			// opposite direction.
			_kuldemenyEntity.CimzettPartnerKod = pPartner.PartnerKod;
			_kuldemenyEntity.Ugyfeladat1 = pPartner.Ugyfeladat1;
			_kuldemenyEntity.Ugyfeladat2 = pPartner.Ugyfeladat2;

			// Cím típusok beállítása
			_kuldemenyEntity.CimzettHazszam = pPartner.KivalasztottCim.Hazszam;
			_kuldemenyEntity.CimzettIrsz = pPartner.KivalasztottCim.Irsz;
			_kuldemenyEntity.CimzettKozteruletJelleg = pPartner.KivalasztottCim.Jelleg;
			_kuldemenyEntity.CimzettKozterulet = pPartner.KivalasztottCim.KozteruletNev;
			_kuldemenyEntity.CimzettNev = pPartner.Nev;
			_kuldemenyEntity.CimzettTelepules = pPartner.KivalasztottCim.Telepules;
			_kuldemenyEntity.Megjegyzes = pPartner.KivalasztottCim.Megjegyzes;
			_kuldemenyEntity.KezbHely = pKezbMod;
			_kuldemenyEntity.CimadatMegnevezes = pPartner.KivalasztottCim.Megnevezes;
		}

		public Partner GetPartner()
		{
			// Builds a Partner from the stored recipient fields, the inverse of SetCimadat's copy.
			// The phone is returned in whatever form was stored, formatted or empty.
			Partner pPartner = new Partner(null);
			pPartner.Nev = _kuldemenyEntity.CimzettNev;
			pPartner.PartnerKod = _kuldemenyEntity.CimzettPartnerKod;
			pPartner.Telefonszam = _kuldemenyEntity.CimzettTelefon;
			pPartner.Email = _kuldemenyEntity.CimzettEmail;
			pPartner.Ugyfeladat1 = _kuldemenyEntity.Ugyfeladat1;
			pPartner.Ugyfeladat2 = _kuldemenyEntity.Ugyfeladat2;

			pPartner.KivalasztottCim = new CimekEntity();
			pPartner.KivalasztottCim.Irsz = _kuldemenyEntity.CimzettIrsz;
			pPartner.KivalasztottCim.Telepules = _kuldemenyEntity.CimzettTelepules;
			pPartner.KivalasztottCim.KozteruletNev = _kuldemenyEntity.CimzettKozterulet;
			pPartner.KivalasztottCim.Jelleg = _kuldemenyEntity.CimzettKozteruletJelleg;
			pPartner.KivalasztottCim.Hazszam = _kuldemenyEntity.CimzettHazszam;
			pPartner.KivalasztottCim.Megnevezes = _kuldemenyEntity.CimadatMegnevezes;
			pPartner.KivalasztottCim.KezbesitesiMod = _kuldemenyEntity.KezbHely;
			pPartner.KivalasztottCim.Megjegyzes = _kuldemenyEntity.Megjegyzes;

			return pPartner;
		}

		/// <summary> Varázsló inicializálása</summary>
		public void ResetWizard()
		{
			// Passes the current IsInverz flag, so the reset matches the direction the item has at
			// that moment.
			if (_isBriteviaLoaded)
				_briteviaVarazslo.Reset(IsInverz);
		}

		public void HardReset()
		{
			// Reads NetCsomagDijazas again at call time, with the same "1" test as
			// LoadDijszamitas.
			if (_isBriteviaLoaded)
			{
				var beallitasManager = new BeallitasokManager();
				var alapBeallitasok = beallitasManager.GetAlapbeallitasok();

				bool netcsomagdijazas = false;
				if (!string.IsNullOrEmpty(alapBeallitasok.NetCsomagDijazas) &&
				    alapBeallitasok.NetCsomagDijazas == "1")
				{
					netcsomagdijazas = true;
				}

				_briteviaVarazslo.HardReset(netcsomagdijazas);
			}
		}

		/// <summary>
		/// Alapesetben igényelhető kötelező szolgáltatások kikérése
		/// </summary>
		public HashSet<string> GetIgenybevettAlapertelmezettKSzolgok()
		{
			// Before LoadDijszamitas, callers get an empty set rather than null.
			if (_isBriteviaLoaded)
				return _briteviaVarazslo.GetIgenybevettAlapertelmezettKSzolgok(_kuldemenyEntity);
			return new HashSet<string>();
		}

		/// <summary> Választható különszolgáltatások lekérése</summary>
		public List<string> GetValaszthatoSzolgaltatsok(ref int iImport)
		{
			// Has no _isBriteviaLoaded check, so LoadDijszamitas must run first; iImport is passed
			// through by ref.
			return _briteviaVarazslo.ValaszthatoKulonszolgok(ref iImport);
		}

		/// <summary> Választható örzési idők</summary>
		public List<string> GetValaszthatoOrzIdok()
		{
			// Returns null, not an empty list, before LoadDijszamitas, so callers must check for
			// it.
			if (_isBriteviaLoaded)
				return _briteviaVarazslo.ValaszthatoOrzIdok(_kuldemenyEntity);
			return null;
		}

		public List<string> GetInverzLehetsegesKezbhelyek()
		{
			// KH = Hagyományos küldemények, RA = Csak átvevővel, HA = TelvoTiaról is
			return new List<string>() {"HA", "RA"};
		}

		/// <summary> Küldemény bekérésének lezárása (varázsló 7-es lépése)</summary>
		public string Mentes(bool alapertelmezettEgyuttesKezb, string pSzolgValtozat = "", int masolat = 0,
			bool isUvMasol = false, bool isImport = false)
		{
			// The set is flattened into Szolgaltatasok before Lezar, so the stored string matches
			// the set even when _briteviaVarazslo is not loaded.
			string mentesHibauzenet = string.Empty;

			if (Kulonszolgaltatasok != null)
				_kuldemenyEntity.Szolgaltatasok = GetKulonszolgString();

			if (_isBriteviaLoaded)
			{
				mentesHibauzenet = _briteviaVarazslo.Lezar(pSzolgValtozat, masolat, isUvMasol, alapertelmezettEgyuttesKezb,
					isImport);

				// On success the entity is swapped for the list's oUtoljaraVarazsoltEntitas.
				// References obtained earlier from GetEntity then point at the old object.
				if (string.IsNullOrEmpty(mentesHibauzenet))
					_kuldemenyEntity = _feladojegyzek.DalvorixJegyzek.oUtoljaraVarazsoltEntitas;
			}

			return mentesHibauzenet;
		}

		public int MyGetHashCode()
		{
			// Hashes the ToString text, so two items count as equal under MyEquals when their 41
			// joined field values produce the same hash code.
			return this.ToString().GetHashCode();
		}

		public bool MyEquals(Kuldemeny obj)
		{
			return MyGetHashCode() == obj.MyGetHashCode();
		}

		public override string ToString()
		{
			// Reading these properties can do work: Irany may run the KapcsolodoInverz list search
			// and cache it, and OsszTomeg may compute and cache the weight sum.
			return string.Format(
				"{0}#{1}#{2}#{3}#{4}#{5}#{6}#{7}#{8}#{9}#{10}#{11}#{12}#{13}#{14}#{15}#{16}#{17}#{18}#{19}#{20}#{21}#{22}#{23}#{24}#{25}#{26}#{27}#{28}#{29}#{30}#{31}#{32}#{33}#{34}#{35}#{36}#{37}#{38}#{39}#{40}",
				Azonosito, AlapDij, Alapszolgaltatas, CimadatMegnevezes, CimiratStatusz, CimzettCim, DijTipus,
				EmailStatusz, Ertek, FizDij, Id, Idoablak, Irany, IsCimzettFizet, IsExtra, IsFizDijalNoveltUv,
				IsInverz, IsSzallitmanyKezelet, KezbHely, KezeloAdat1, KezeloAdat2, KulonszolgDij, Megjegyzes,
				MeretKategoria, MeretX, MeretY, MeretZ, OrzesiIdo, OsszTomeg, Partnerkod, Szolgaltatasok, Telefonszam,
				TertivevenyStatusz, Tipus, TobbletSzolgaltatasok, Tomeg, UgyfelAdat1, UgyfelAdat2, Utanvetel, VezerId,
				Hulladek);
		}

		public void Megsem()
		{
			// Does nothing before LoadDijszamitas.
			if (_isBriteviaLoaded)
				_briteviaVarazslo.Megsem();
		}

		public List<KuldemenyEntity> GetValasztahatoAlapszolgaltatasok()
		{
			// Returns null, not an empty list, before LoadDijszamitas.
			if (_isBriteviaLoaded)
				return _briteviaVarazslo.SzobajohetoAlapszolgok();
			return null;
		}

		public KuldemenyEntity GetEntity()
		{
			// Returns the live entity, not a copy; Mentes and SetUjKuldemenyEntitas can later
			// replace the object this wrapper uses.
			return _kuldemenyEntity;
		}

		public string GetKulonszolgString()
		{
			// Codes come in the set's enumeration order; the call needs a non-null set, which
			// SetUjKuldemenyEntitas and import leave null.
			return string.Join(",", _kuldemenyEntity.Kulonszolgaltatasok);
		}

		public string GetSzolgaltatasokDisplayStr()
		{
			// Builds the display from the codes without their "K_" prefix, skipping K_ORZ, K_EFF,
			// K_EFC and K_IDA. It then adds ORZ_ with the storage time, CN_EM when an e-mail
			// status is set, KH_ with the delivery place, SZK and UVSZ when flagged, and the time
			// window. For example, {K_ORZ, K_UVT, K_TEV} with storage "5" and place "HA" gives
			// "UVT, TEV, ORZ_5, KH_HA".
			string szolgaltatasok = string.Empty;
			string aszolg;

			string szolgaltatasok2 = GetKulonszolgString();

			if (!string.IsNullOrEmpty(szolgaltatasok2))
				foreach (var k in szolgaltatasok2.Split(','))
					if (!("K_ORZ,K_EFF,K_EFC,K_IDA").Contains(k))
					{
						// Substring(2) drops the "K_" prefix: "K_UVT" shows as "UVT".
						aszolg = k.Substring(2);
						szolgaltatasok = string.IsNullOrEmpty(szolgaltatasok) ? aszolg : szolgaltatasok + ", " + aszolg;
					}

			// ORZ_ is always appended, so the string is never empty from here on; that is why UVSZ
			// below can be added with a leading ", " and no check.
			string orz = "ORZ_" + OrzesiIdo;
			szolgaltatasok = string.IsNullOrEmpty(szolgaltatasok) ? orz : szolgaltatasok + ", " + orz;

			if (EmailStatusz > 0)
				szolgaltatasok = string.IsNullOrEmpty(szolgaltatasok) ? "CN_EM" : szolgaltatasok + ", CN_EM";

			string kh = "KH_" + KezbHely;
			szolgaltatasok = string.IsNullOrEmpty(szolgaltatasok) ? kh : szolgaltatasok + ", " + kh;

			if (IsSzallitmanyKezelet)
				szolgaltatasok = string.IsNullOrEmpty(szolgaltatasok) ? "SZK" : szolgaltatasok + ", SZK";

			if (IsFizDijalNoveltUv)
				szolgaltatasok += ", UVSZ";

			// The raw time window is shown only when K_IDA is in the set; a stored window without
			// the code stays hidden.
			if (!string.IsNullOrEmpty(Idoablak) && szolgaltatasok2.Contains("K_IDA"))
				szolgaltatasok = string.IsNullOrEmpty(szolgaltatasok) ? Idoablak : szolgaltatasok + ", " + Idoablak;

			return szolgaltatasok;
		}

		private void HozzaadHaVan(ref Dictionary<string, string> colksz, string item, string kulcs)
		{
			// Upper-cases the token before the test, and the first token containing a key claims
			// that key; later matches for the same key are ignored.
			if (item.ToUpper().Contains(kulcs) && !colksz.ContainsKey(kulcs))
				colksz.Add(kulcs, item);
		}

		private string IdoablakDekod(string idoablak)
		{
			string ido = "";

			// Turns four-digit codes into ranges: "0809" gives "08:00-09:00". Any code not listed
			// is returned unchanged.
			switch (idoablak)
			{
				case "0809":
					ido = "08:00-09:00";
					break;
				case "0913":
					ido = "09:00-13:00";
					break;
				case "1012":
					ido = "10:00-12:00";
					break;
				case "1214":
					ido = "12:00-14:00";
					break;
				case "1317":
					ido = "13:00-17:00";
					break;
				case "1416":
					ido = "14:00-16:00";
					break;
				case "0709":
					ido = "07:00-09:00";
					break;
				case "1620":
					ido = "16:00-20:00";
					break;
				default:
					ido = idoablak;
					break;
			}

			return ido;
		}

		private string KonvertImportKulonszolgToKulonSzolg(string szolgaltatasok, ref bool autoJavitas)
		{
			// Converts an import string, with spaces already removed, into K_ codes and sets the
			// related properties. For example, "UV,ORZ_10,KH_RA,IA_0809" gives
			// "K_UVT,K_ORZ,K_IDA", with OrzesiIdo "10", KezbHely "RA" and Idoablak "08:00-09:00".
			// autoJavitas is set when a token is blank or not recognized.
			string kszolg = string.Empty;

			var colksz = new Dictionary<string, string>();

			if (!string.IsNullOrEmpty(szolgaltatasok))
				foreach (var i in szolgaltatasok.Split(','))
				{
					// An empty slot, as in "UV,,TV", is dropped and counts as a correction.
					if (string.IsNullOrWhiteSpace(i))
					{
						autoJavitas = true;
						continue;
					}

					var s = i;
					// Short import aliases become the stored codes: UV to UVT, POR to BER, TV to
					// TEV, SK to SKZ. Other tokens pass through as given.
					switch (s.ToUpper())
					{
						case "UV":
							s = "UVT";
							break;
						case "POR":
							s = "BER";
							break;
						case "TV":
							s = "TEV";
							break;
						case "SK":
							s = "SKZ";
							break;
					}

					// Tokens containing ORZ, KH, SZK, UVSZ, CN_EM, IA_ or a colon set properties
					// rather than becoming codes, and they are collected for after the loop.
					if (!s.ToUpper().Contains("ORZ") && !s.ToUpper().Contains("KH") && !s.ToUpper().Contains("SZK")
					    && !s.ToUpper().Contains("UVSZ") && !s.ToUpper().Contains("CN_EM")
					    && !s.ToUpper().Contains("IA_") && !s.ToUpper().Contains(":"))
					{
						// A plain token is accepted when its upper-cased text occurs within this
						// comma-separated code list, and it is stored with a "K_" prefix. Anything
						// else is dropped and counts as a correction.
						if (("ALA,BER,DU,SZO,ENY,ESZ,IDO,MSZ,SKZ,TER,TEV,TOR,UVT,ZSK,EKE,AAT,AAA,DOK,TEP,RLC,PSZ,LEH,INV,FNK,EXT,KNY,HUL,CSE,CSA")
							.Contains(s.ToUpper()))
						{
							kszolg = string.IsNullOrEmpty(kszolg) ? "K_" + s.ToUpper() : kszolg + "," + "K_" + s.ToUpper();
						}
						else
						{
							autoJavitas = true;
						}
					}
					else
					{
						HozzaadHaVan(ref colksz, s, "ORZ");
						HozzaadHaVan(ref colksz, s, "KH");
						HozzaadHaVan(ref colksz, s, "SZK");
						HozzaadHaVan(ref colksz, s, "UVSZ");
						HozzaadHaVan(ref colksz, s, "CN_EM");
						HozzaadHaVan(ref colksz, s, ":");
						HozzaadHaVan(ref colksz, s, "IA_");
					}
				}

			// The collected tokens are applied after the loop, so their order in the input does
			// not matter. K_ORZ is appended last.
			if (colksz.ContainsKey("ORZ"))
			{
				// Drops the first four characters of the token: "ORZ_10" gives "10". Writing
				// through OrzesiIdo also raises OrzidoFirstModified.
				OrzesiIdo = colksz["ORZ"].Substring(4);
				kszolg = string.IsNullOrEmpty(kszolg) ? "K_ORZ" : kszolg + "," + "K_ORZ";
			}

			if (colksz.ContainsKey("SZK"))
				IsSzallitmanyKezelet = true;

			if (colksz.ContainsKey("KH"))
			{
				// Drops the first three characters: "KH_RA" gives KezbHely "RA".
				// FillEntityfromImportDataRow reads this value right afterwards.
				KezbHely = colksz["KH"].Substring(3);
			}

			if (colksz.ContainsKey("UVSZ"))
				IsFizDijalNoveltUv = true;

			if (colksz.ContainsKey("CN_EM"))
				EmailStatusz = CimiratEmailStatus.Jelolve;

			if (colksz.ContainsKey(":"))
			{
				// A token with a colon, such as "08:00-09:00", is stored as the window verbatim.
				// K_IDA is added once even if an IA_ token also appears; the IA_ token, applied
				// next, then overwrites the window.
				Idoablak = colksz[":"];
				if (!kszolg.Contains("K_IDA"))
					kszolg = string.IsNullOrEmpty(kszolg) ? "K_IDA" : kszolg + "," + "K_IDA";
			}

			if (colksz.ContainsKey("IA_"))
			{
				// Strips "IA_" and decodes the rest, so "IA_1317" gives "13:00-17:00".
				var ido = colksz["IA_"].Substring(3);
				Idoablak = IdoablakDekod(ido);
				if (!kszolg.Contains("K_IDA"))
					kszolg = string.IsNullOrEmpty(kszolg) ? "K_IDA" : kszolg + "," + "K_IDA";
			}

			return kszolg;
		}

		internal void SetCimzettHazszam(string cimzettKozteruletHazszam)
		{
			// Does nothing when there is no entity.
			if (_kuldemenyEntity != null)
				_kuldemenyEntity.CimzettHazszam = cimzettKozteruletHazszam;
		}

		private decimal stringTodecimal(string szam)
		{
			// An empty or unparsable text gives 0. TryParse uses the current culture, so a decimal
			// separator that does not match it makes the parse fail and yields 0.
			decimal d = new decimal();
			if (!string.IsNullOrEmpty(szam))
			{
				if (!decimal.TryParse(szam, out d))
				{
					d = new decimal(0);
				}
			}
			return d;
		}

		private double stringTodouble(string szam)
		{
			// Any text that IsDouble rejects becomes 0 rather than an error.
			if (!szam.IsDouble())
			{
				return 0;
			}
			return szam.GetDouble();
		}

		private int stringToint(string szam)
		{
			// An empty or non-integer text gives 0, so a missing dimension stays 0 and still
			// passes IsValidMeret if all three are missing.
			int i = 0;
			if (!string.IsNullOrEmpty(szam))
			{
				if (!Int32.TryParse(szam, out i))
				{
					i = 0;
				}
			}
			return i;
		}

		public void FillExportDataRow(ref DataRow dr, int iInd)
		{
			// Fills the export columns by name, so the row's table must define every column used
			// here. Numbers are written with ToString in the current culture, while services use
			// the space-free export form and the fixed day uses the dotted FixnapText.
			dr["sorszam"] = iInd.ToString();
			dr["nev"] = CimzettNev;
			dr["iranyitoszam"] = CimzettIranyitoszam;
			dr["telepules"] = CimzettTelepules;
			dr["tomeg"] = Tomeg.ToString();
			dr["alapdij"] = AlapDij.ToString();
			dr["erteknyilvanitas"] = Ertek.ToString();
			dr["arufizetes"] = Utanvetel.ToString();
			dr["szolgaltatasok"] = GetSzolgaltatasokExportStr;
			dr["dij"] = FizDij.ToString();
			dr["ragszam"] = Azonosito;
			dr["ugyfeladat1"] = UgyfelAdat1;
			dr["ugyfeladat2"] = UgyfelAdat2;
			dr["megjegyzes"] = Megjegyzes;
			dr["email"] = CimzettEmail;
			dr["telefon"] = Telefonszam;
			dr["partnerkod"] = Partnerkod;
			dr["jegyzeknev"] = Feladojegyzek.Nev;
			dr["cimzett_kozterulet_nev"] = CimzettKozteruletNev;
			dr["cimzett_kozterulet_jelleg"] = CimzettKozteruletJelleg;
			dr["cimzett_kozterulet_hsz"] = CimzettKozteruletHazszam;
			dr["kezbesito_hely"] = CimadatMegnevezes;
			dr["meretX"] = MeretX;
			dr["meretY"] = MeretY;
			dr["meretZ"] = MeretZ;
			dr["fix_kezbesitesi_nap"] = FixnapText;
			dr["hulladek"] = Hulladek;
		}

		/// <summary>
		/// Ellenőrzi, hogy van-e benne control karakter, ha van akkor törli és visszatér a javításról
		/// </summary>
		public static string RemoveControlChars(string sIn, ref bool javitva)
		{
			// Removes every character for which Char.IsControl is true. The flag is only ever set
			// to true, never cleared, so one shared flag collects changes over many calls.
			var output = new string(sIn.Where(c => !Char.IsControl(c)).ToArray());
			if (output != sIn) javitva = true;
			return output;
		}

		public void FillEntityfromImportDataRow(DataRow dr, ref bool autojavitas)
		{
			// The flag is cleared once at the start; each cleaning or conversion step below can
			// only set it. After the row is read, it says whether any field was altered.
			autojavitas = false;
			var telszam = PartnerEllenorzes.TelefonszamFormazas(
				RemoveControlChars(dr["telefon"].ToString(), ref autojavitas));

			_kuldemenyEntity.CimzettNev = RemoveControlChars(dr["nev"].ToString(), ref autojavitas);
			_kuldemenyEntity.CimzettIrsz = RemoveControlChars(dr["iranyitoszam"].ToString().Trim(), ref autojavitas);
			_kuldemenyEntity.CimzettTelepules = RemoveControlChars(dr["telepules"].ToString().Trim(), ref autojavitas);
			// Weight, value and cash-on-delivery go through the double parser and are converted to
			// decimal; unparsable text becomes 0.
			_kuldemenyEntity.Suly = Convert.ToDecimal(stringTodouble(dr["tomeg"].ToString()));
			_kuldemenyEntity.AlapDij = stringTodecimal(dr["alapdij"].ToString());
			_kuldemenyEntity.EnyOsszeg = Convert.ToDecimal(stringTodouble(dr["erteknyilvanitas"].ToString()));
			_kuldemenyEntity.UvOsszeg = Convert.ToDecimal(stringTodouble(dr["arufizetes"].ToString()));
			// The set is cleared to null both before and after the string is replaced, so no
			// earlier code set remains alongside the converted string.
			_kuldemenyEntity.Kulonszolgaltatasok = null;
			_kuldemenyEntity.Szolgaltatasok = KonvertImportKulonszolgToKulonSzolg(
				dr["szolgaltatasok"].ToString().Replace(" ", ""), ref autojavitas);
			_kuldemenyEntity.Kulonszolgaltatasok = null;
			_kuldemenyEntity.Ugyfeladat1 = RemoveControlChars(dr["ugyfeladat1"].ToString(), ref autojavitas);
			_kuldemenyEntity.Ugyfeladat2 = RemoveControlChars(dr["ugyfeladat2"].ToString(), ref autojavitas);
			_kuldemenyEntity.Megjegyzes = RemoveControlChars(dr["megjegyzes"].ToString().Trim(), ref autojavitas);
			_kuldemenyEntity.CimzettEmail = RemoveControlChars(dr["email"].ToString(), ref autojavitas);
			_kuldemenyEntity.CimzettTelefon = (telszam.isValid) ? telszam.BRITEVIAFormatumErtek : telszam.EredetiErtek;
			_kuldemenyEntity.CimzettPartnerKod = RemoveControlChars(dr["partnerkod"].ToString(), ref autojavitas);

			// This test sees the KezbHely that the service conversion just set from a KH_ token.
			// With KH_PM, KH_PP or KH_CS, the street fields are blanked rather than imported, so
			// the conversion must stay above this check.
			if (!NEMKELLCIMZETTCIM.Contains(_kuldemenyEntity.KezbHely))
			{
				_kuldemenyEntity.CimzettKozterulet =
					RemoveControlChars(dr["cimzett_kozterulet_nev"].ToString().Trim(), ref autojavitas);
				_kuldemenyEntity.CimzettKozteruletJelleg =
					RemoveControlChars(dr["cimzett_kozterulet_jelleg"].ToString().Trim(), ref autojavitas);
				_kuldemenyEntity.CimzettHazszam =
					RemoveControlChars(dr["cimzett_kozterulet_hsz"].ToString().Trim(), ref autojavitas);
			}
			else
			{
				_kuldemenyEntity.CimzettKozterulet = string.Empty;
				_kuldemenyEntity.CimzettKozteruletJelleg = string.Empty;
				_kuldemenyEntity.CimzettHazszam = string.Empty;
			}

			_kuldemenyEntity.CimadatMegnevezes = RemoveControlChars(dr["kezbesito_hely"].ToString().Trim(), ref autojavitas);
			_kuldemenyEntity.MeretX = stringToint(dr["meretX"].ToString());
			_kuldemenyEntity.MeretY = stringToint(dr["meretY"].ToString());
			_kuldemenyEntity.MeretZ = stringToint(dr["meretZ"].ToString());
			_kuldemenyEntity.DFixNapiKezb = dr["fix_kezbesitesi_nap"].ToString().Replace(".", "");
			_kuldemenyEntity.Feladojegyzek = this.Feladojegyzek.Entity;
			_kuldemenyEntity.FeladojegyzekId = this.Feladojegyzek.Id;

			// An imported K_INV marks the item as inverse through the entity flag directly,
			// without the IsInverz setter's reset of amounts and codes.
			if (Szolgaltatasok.Contains("K_INV"))
			{
				_kuldemenyEntity.IsInverz = true;
				_kuldemenyEntity.IsSzallitmanyKezelt = false;
			}

			// Runs after the inverse branch, so on a IsPostaszolgalati agreement the flag ends up
			// true even for inverse items.
			if (_feladojegyzek.Megallapodas.IsPostaszolgalati)
				_kuldemenyEntity.IsSzallitmanyKezelt = true;

			// An item with no delivery place from the codes or the entity defaults to "HA".
			if (string.IsNullOrEmpty(_kuldemenyEntity.KezbHely))
				_kuldemenyEntity.KezbHely = "HA";

			_kuldemenyEntity.Hulladek = dr["hulladek"].ToString();
		}

		public string GetTagoltAzonosito()
		{
			// Only identifiers longer than 24 characters are grouped. Each Insert shifts the later
			// positions, which yields groups of 2, 3, 8, 3 and 4 characters followed by the rest;
			// shorter identifiers give an empty string.
			if (!string.IsNullOrEmpty(Azonosito) && Azonosito.Length > 24)
				return Azonosito.Insert(2, " ").Insert(6, " ").Insert(15, " ").Insert(19, " ").Insert(24, " ");
			return string.Empty;
		}

		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

		protected virtual void OnPropertyChanged(string propertyName)
		{
			// Raises the event only when some handler is attached.
			if (PropertyChanged != null)
			{
				PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
			}
		}

		internal void SetCimzettTelepules(string javitottTelepules)
		{
			if (_kuldemenyEntity != null)
				_kuldemenyEntity.CimzettTelepules = javitottTelepules;
		}

		internal void SetCimzettKozteruletJelleg(string javitottKozteruletJelleg)
		{
			if (_kuldemenyEntity != null)
				_kuldemenyEntity.CimzettKozteruletJelleg = javitottKozteruletJelleg;
		}

		/// <summary>
		/// The numbers match the ints stored in the entity's CimiratEmailStatusz field and the
		/// cases in KuldemenyStatusText.
		/// </summary>
		public enum CimiratEmailStatus
		{
			Nincs = 0,
			Jelolve = 1,
			Folyamatban = 2,
			Elkuldve = 3,
			Sikertelen = 4
		}

		/// <summary>
		/// The same 0 to 2 values drive the print branch of KuldemenyStatusText.
		/// </summary>
		public enum CimiratNyomtatasiStatus
		{
			NincsNyomtatva = 0,
			Nyomtatva = 1,
			UjraNyomtatando = 2
		}

		/// <summary>
		/// The same 0 to 2 values drive TertivevenyStatusText, which shows them only when K_TEV is
		/// present.
		/// </summary>
		public enum TertivevenyNyomtatasiStatus
		{
			NincsNyomtatva = 0,
			Nyomtatva = 1,
			UjraNyomtatando = 2
		}
	}
}
