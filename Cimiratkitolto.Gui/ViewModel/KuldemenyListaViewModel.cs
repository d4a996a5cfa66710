/*
 * Backs a WPF list screen for the Kuldemeny items of one Feladojegyzek. It loads and refreshes
 * those items, exposes counters and header texts for binding, and offers RelayCommands to edit,
 * copy, delete, print, export and close the jegyzek. The view model never touches the grid itself.
 * It asks the view for the current selection through SelectedItemsRequested, and it pushes
 * selection changes back through SelectionChangeRequested; the nested weak event managers can
 * carry both. In multi-user mode most commands first call LoadKuldemenyek and stop if it returns
 * false. Work that changes shared data takes an ILock from LockManager through
 * App.Current.TryAquireLock, and longer jobs run on BackgroundWorker or Task threads whose
 * completion code runs back on the UI thread.
 */
#region using directives
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Data;
using System.Collections.ObjectModel;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Globalization;
using System.Drawing.Printing;
using Telerik.Windows.Controls;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Gui.ViewModel.Kereses;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using ClsStr1;
using Cimiratkitolto.Logic.Nyomtatvanyok;
using ZallaZa.DralaTo;
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Logic.Cimirat;
using Cimiratkitolto.DataRepository;
using MvvmValidation;
#endregion

namespace Cimiratkitolto.Gui.ViewModel
{
	partial class KuldemenyListaViewModel : ViewModelBase
	{

		#region Ctors

		/// <summary>
		/// Holds the result of the last RagszamEllenorzes call. Modositas, Torles, UjKuldemeny,
		/// Masolas, PluszInverz, PluszCsomag and PluszCsereCsomag all need it to be true before
		/// they are enabled. It starts true, and LoadKuldemenyek sets it again on every successful
		/// load.
		/// </summary>
		private bool _vanElerhetoRagszam = true;
		/// <summary>
		/// Starts true, matching the rule in KuldemenySelectionChanged that the group-selection
		/// control is visible while at most one item is selected.
		/// </summary>
		private bool csoportosKijelolesVisible = true;
		/// <summary>
		/// Passing null makes the main constructor look up the currently open jegyzek with
		/// pIsLehivasos left false.
		/// </summary>
		public KuldemenyListaViewModel()
			: this(null) { }

		/// <summary>
		/// One lock instance per view model, built from pIsLehivasos. JegyzekEldobas,
		/// JegyzekLezarasExecute and JegyzekLezarasPDFExecute all take and release this same
		/// object.
		/// </summary>
		private readonly ILock _jegyzekZarasLock;
		private bool refreshEnabled = true;
		/// <summary>
		/// LoadKuldemenyek runs inside the constructor, before any caller can subscribe to
		/// SelectedItemsRequested. GetSelectedItems therefore returns an empty list here, so the
		/// last item becomes selected and no SelectionChangeRequested is raised. When no jegyzek is
		/// found, the load shows the JEGYZEK_VALTOZOTT alert and maximizes the main tile while the
		/// object is still being built.
		/// </summary>
		public KuldemenyListaViewModel(Feladojegyzek jegyzek, bool pIsLehivasos = false)
			: base(false)
		{
			// If the request doesn't come with a jegyzek, display the currently open one
			if (jegyzek == null)
			{
				jegyzek = FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(pIsLehivasos);
			}

			this.feladoJegyzek = jegyzek;
			this.vanFeladoJegyzek = jegyzek != null;
			// A closed (IsLezart) jegyzek opens read-only. The editing command predicates all
			// check isReadOnly.
			this.isReadOnly = jegyzek != null && jegyzek.IsLezart;
			LoadKuldemenyek();

			// The lock is created after the first load, so nothing in LoadKuldemenyek may touch
			// _jegyzekZarasLock.
			_jegyzekZarasLock = LockManager.createjegyzekZarasLock(pIsLehivasos);
		}

		#endregion

		#region Data

		private Feladojegyzek feladoJegyzek;

		/// <summary>
		/// Swapping the jegyzek drops the item list without reloading it. Kuldemenyek stays null
		/// until LoadKuldemenyek runs, and the next load skips the change comparison because there
		/// is no earlier list to compare with.
		/// </summary>
		public Feladojegyzek FeladoJegyzek
		{
			get { return this.feladoJegyzek; }
			set
			{
				if (this.feladoJegyzek != value)
				{
					this.feladoJegyzek = value;
					this.kuldemenyek = null;

					if (this.feladoJegyzek != null)
					{
						this.vanFeladoJegyzek = true;
						this.isReadOnly = this.feladoJegyzek.IsLezart;
					}
					else
					{
						// When set to null only vanFeladoJegyzek changes; isReadOnly keeps the
						// value it had for the previous jegyzek.
						this.vanFeladoJegyzek = false;
					}

					OnPropertyChanged("FeladoJegyzek");
				}
			}
		}

		public DateTime FeladasiDatum
		{
			get { return feladoJegyzek.Feladas; }
			set
			{
				// A new date is stored and saved only if it differs and is today or later. A past
				// date is ignored.
				if (feladoJegyzek.Feladas != value && DateTime.Today <= value)
				{
					feladoJegyzek.Feladas = value;
					feladoJegyzek.Save();
				}

				// PropertyChanged is raised even when the value was rejected, so a bound control
				// re-reads Feladas and shows the stored date again instead of the refused one.
				OnPropertyChanged("FeladasiDatum");
			}
		}

		public string JegyzekNev
		{
			get { return feladoJegyzek.Nev; }
			set
			{
				// The name is saved straight away on every real change. Setting the same text
				// again does not raise PropertyChanged and does not save.
				if (feladoJegyzek.Nev != value)
				{
					feladoJegyzek.Nev = value;
					OnPropertyChanged("JegyzekNev");
					feladoJegyzek.Save();
				}
			}
		}

		public string ArufizetesText
		{
			get
			{
				string uv_mod;
				// An empty or null Szamlaszam gives the cash text. Otherwise the result is the
				// bank text followed by the number in brackets, for example "<UV_FIZ_MOD_BANKI
				// text> (12345678)". The format uses index 2, so the empty second argument never
				// appears in the output.
				if (String.IsNullOrEmpty(this.feladoJegyzek.Szamlaszam))
				{
					uv_mod = Lokalizacio.Instance.GetUIString("UV_FIZ_MOD_KESZPENZ");
				}
				else
				{
					uv_mod = string.Format("{0} ({2})", Lokalizacio.Instance.GetUIString("UV_FIZ_MOD_BANKI"), "", this.feladoJegyzek.Szamlaszam);
				}
				return uv_mod;
			}
		}

		/// <summary>
		/// Read straight from the jegyzek. The value only changes for the view when
		/// UpdateDarabszamok refreshes the counts and raises KuldemenyekSzama.
		/// </summary>
		public int KuldemenyekSzama
		{
			get
			{
				return this.feladoJegyzek.KuldemenyekSzama;
			}
		}

		public int InverzKuldemenyekSzama
		{
			get
			{
				return this.feladoJegyzek.InverzKuldemenyekSzama;
			}
		}

		private int felhasznalhatoRagszam;
		/// <summary>
		/// Filled by UpdateDarabszamok from the local database count, so it reflects the last load
		/// and not live data.
		/// </summary>
		public int FelhasznalhatoRagszam
		{
			get
			{
				return this.felhasznalhatoRagszam;
			}
			set
			{
				if (this.felhasznalhatoRagszam != value)
				{
					this.felhasznalhatoRagszam = value;
					OnPropertyChanged("FelhasznalhatoRagszam");
				}
			}
		}

		private int felhasznalhatoRagszamok;
		public int FelhasznalhatoRagszamok
		{
			get
			{
				return this.felhasznalhatoRagszamok;
			}
			set
			{
				if (this.felhasznalhatoRagszamok != value)
				{
					this.felhasznalhatoRagszamok = value;
					OnPropertyChanged("FelhasznalhatoRagszamok");
				}
			}
		}

		/// <summary>
		/// Joins postcode and name with " - ", for example "1234 - &lt;FelvevoHelyMegnevezes&gt;".
		/// </summary>
		public string FelvevoHely
		{
			get { return String.Format("{0} - {1}", this.feladoJegyzek.FelvevoHelyIrsz, this.feladoJegyzek.FelvevoHelyMegnevezes); }
		}


		/// <summary>
		/// Each LoadKuldemenyek replaces this collection with a new instance ordered by Sorszam and
		/// then raises Kuldemenyek. Bindings never see items being added or removed one by one.
		/// </summary>
		private ObservableCollection<Kuldemeny> kuldemenyek { get; set; }

		public ObservableCollection<Kuldemeny> Kuldemenyek
		{
			get
			{
				return this.kuldemenyek;
			}
		}

		/// <summary>
		/// Holds the single current item that the Modositas, Masolas and Plusz commands act on. It
		/// can differ from the multi-selection that the view returns through GetSelectedItems.
		/// </summary>
		private Kuldemeny _kivalasztottKuldemeny;

		public Kuldemeny KivalasztottKuldemeny
		{
			get
			{
				return this._kivalasztottKuldemeny;
			}

			set
			{
				if (this._kivalasztottKuldemeny != value)
				{
					this._kivalasztottKuldemeny = value;
					OnPropertyChanged("KivalasztottKuldemeny");
				}
			}
		}

		/// <summary>
		/// Set by the view through KuldemenySelectionChanged. Modositas and Masolas require exactly
		/// 1, and Torles requires at least 1.
		/// </summary>
		private int _kivalasztottKuldemenyekSzama;
		public int KivalasztottKuldemenyekSzama
		{
			get
			{
				return this._kivalasztottKuldemenyekSzama;
			}

			set
			{
				if (_kivalasztottKuldemenyekSzama != value)
				{
					_kivalasztottKuldemenyekSzama = value;
					OnPropertyChanged("KivalasztottKuldemenyekSzama");
				}
			}
		}
		/// <summary>
		/// When not null, LoadKuldemenyek restores this list as the selection instead of asking the
		/// view. ModositasExecute fills it just before opening the wizard, so the selection made
		/// before editing survives the reload that follows.
		/// </summary>
		public IList<Kuldemeny> _selectedItems;

		private bool isReadOnly;

		public bool IsReadOnly
		{
			get
			{
				return this.isReadOnly;
			}

			set
			{
				if (this.isReadOnly != value)
				{
					this.isReadOnly = value;
					OnPropertyChanged("IsReadOnly");
				}
			}
		}

		/// <summary>
		/// Mirrors whether feladoJegyzek is non-null, for binding. The constructor and the
		/// FeladoJegyzek setter write the field directly, without raising PropertyChanged.
		/// </summary>
		private bool vanFeladoJegyzek;

		public bool VanFeladoJegyzek
		{
			get
			{
				return this.vanFeladoJegyzek;
			}

			set
			{
				if (this.vanFeladoJegyzek != value)
				{
					this.vanFeladoJegyzek = value;
					OnPropertyChanged("VanFeladoJegyzek");
				}
			}
		}

		#endregion

		#region Betoltes

		/// <summary>
		/// Raises SelectedItemsRequested so the view can add its selected rows to the list in the
		/// event args. With no subscriber the result is an empty list, never null.
		/// </summary>
		private IList<Kuldemeny> GetSelectedItems()
		{
			var args = new SelectedItemsRequestedEventArgs();
			OnSelectedItemsRequested(args);
			return args.SelectedItems;
		}

		/// <summary>
		/// Returns false and leaves the screen when the jegyzek is missing or has changed state in
		/// the database; otherwise it rebuilds Kuldemenyek, refreshes the counters and restores the
		/// selection. Callers treat false as "stop the command".
		/// </summary>
		public bool LoadKuldemenyek(bool pRagszamCheckIsSilent = true)
		{
			Logolas.Instance.Debug("Küldeménylista - A küldemények betöltése elkezdődött");

			// The tile header is chosen in order: a closed jegyzek shows KERESES, then a lehivasos
			// one shows LEHIVAS, and any other case, including no jegyzek, shows ROGZITES.
			if (feladoJegyzek != null && feladoJegyzek.IsLezart)
			{
				App.Current.ActiveTileHeader = Lokalizacio.Instance.GetUIString("KERESES");
			}
			else if (feladoJegyzek != null && feladoJegyzek.IsLehivasos)
			{
				App.Current.ActiveTileHeader = Lokalizacio.Instance.GetUIString("LEHIVAS");
			}
			else
			{
				App.Current.ActiveTileHeader = Lokalizacio.Instance.GetUIString("ROGZITES");
			}

			if (feladoJegyzek != null)
			{
				// The selection is captured before the list is rebuilt, because rebuilding
				// replaces every item instance in the grid.
				IList<Kuldemeny> kijeloltek = _selectedItems;
				if (kijeloltek == null)
				{
					kijeloltek = GetSelectedItems();
				}

				ObservableCollection<Kuldemeny> frissKuldemenyek = null;
				// A database check runs when items were already loaded, or when the jegyzek is not
				// Lezart. Only a closed jegyzek being loaded for the first time skips it.
				if (kuldemenyek != null || feladoJegyzek.Allapot != FeladojegyzekAllapot.Lezart)
				{
					using (var uow = new UnitOfWorkLocalDb())
					{
						// The database comparison only happens while SessionManager reports
						// another logged-in user for the same company. With a single user,
						// frissKuldemenyek stays null and no Reset happens.
						if (SessionManager.Instance.VanMasEbbeACegbeBejelentkezettFelhasznalo())
						{
							var jegyzekEntity = uow.JegyzekRepo.Get(feladoJegyzek.Id);
							// A deleted jegyzek, or one whose Allapot in the database no longer
							// matches the loaded entity, ends the load through JegyzekValtozott
							// and returns false.
							if (jegyzekEntity == null || feladoJegyzek.Entity.Allapot != jegyzekEntity.Allapot)
							{
								JegyzekValtozott();
								return false;
							}
							// A fresh Feladojegyzek built from the same Id reads the current item
							// set, to compare it with what this screen shows.
							frissKuldemenyek = new Feladojegyzek(feladoJegyzek.Entity.Id).Kuldemenyek;
						}
					}
				}

				if (frissKuldemenyek != null && kuldemenyek != null)
				{
					// A different count means something changed. With equal counts both lists are
					// sorted by Id and compared pair by pair with MyEquals. For example, old ids
					// 1,2,3 and new ids 1,2,4 give equal counts, but the third pair differs, so
					// the list counts as changed.
					bool valtozott = kuldemenyek.Count != frissKuldemenyek.Count;
					if (!valtozott)
					{
						var regiKuldemenyek = kuldemenyek.OrderBy(k => k.Id).ToList();
						var ujKuldemenyek = frissKuldemenyek.OrderBy(k => k.Id).ToList();
						for (int i = 0; i < kuldemenyek.Count; i++)
						{
							if (!ujKuldemenyek[i].MyEquals(regiKuldemenyek[i]))
							{
								valtozott = true;
								break;
							}
						}
					}

					// Reset is called only on a detected change. feladoJegyzek.LoadKuldemenyek
					// then runs in both cases.
					if (valtozott)
					{
						feladoJegyzek.Reset();
					}
				}

				feladoJegyzek.LoadKuldemenyek();
				// The shown list is always ordered by Sorszam, whatever order the jegyzek holds
				// its items in.
				kuldemenyek = new ObservableCollection<Kuldemeny>(feladoJegyzek.Kuldemenyek.OrderBy(k => k.Sorszam));
				OnPropertyChanged("Kuldemenyek");
				UpdateDarabszamok();

				// With items present and nothing selected, the last item by Sorszam becomes
				// current. Otherwise the view is asked to reselect the captured items in Egyedi
				// mode, which also happens when the list is empty.
				if (kuldemenyek.Count > 0 && kijeloltek.Count == 0)
				{
					KivalasztottKuldemeny = kuldemenyek.Last();
					OnPropertyChanged("KivalasztottKuldemeny");
				}
				else
				{
					OnSelectionChangeRequested(CsoportosKijelolesMode.Egyedi, 0, 0, kijeloltek);
				}
			}
			else
			{
				// A missing jegyzek is handled like a changed one: an alert, the main tile and a
				// false result.
				JegyzekValtozott();
				return false;
			}

			Logolas.Instance.Debug("Küldeménylista - Küldemények betöltve.");
			// The silent ragszam check runs after every successful load, so each command predicate
			// that reads _vanElerhetoRagszam sees a fresh value.
			SetVanElerhetoRagszam(true);
			return true;
		}

		/// <summary>
		/// Clearing feladoJegyzek makes every later member that reads it see no jegyzek. The alert
		/// comes first, then the main tile is maximized so the user leaves this list.
		/// </summary>
		private void JegyzekValtozott()
		{
			feladoJegyzek = null;
			MainWindow.Alert(new DialogParameters
			{
				Header = Lokalizacio.Instance.GetUIString("HIBA"),
				Content = Lokalizacio.Instance.GetUIString("JEGYZEK_VALTOZOTT")
			});
			App.Current.MaximizeTile(App.TileTipusok.Fokepernyo, false);
		}

		/// <summary>
		/// Called by the view with the number of selected rows. For example, 3 rows hide the
		/// group-selection control and show the clear-selection control, while 0 or 1 row does the
		/// reverse.
		/// </summary>
		public void KuldemenySelectionChanged(int pKuldemenyekDarabszama)
		{
			KivalasztottKuldemenyekSzama = pKuldemenyekDarabszama;
			CsoportosKijelolesVisible = pKuldemenyekDarabszama <= 1;
			KijelolesFeloldasaVisible = !csoportosKijelolesVisible;
		}

		/// <summary>
		/// Prints one item on its own only when automatic printing is on, the item has not been
		/// printed and its email has not been sent. IsWithLock false is passed to CimiratNyomtatas.
		/// </summary>
		public void KuldemenyAutomatikusNyomtatasa(Kuldemeny kuldemeny)
		{
			if (mCimiratNyomtatasBeallitas.bAutomatikusNyomtatas
				&& kuldemeny.CimiratStatusz == Kuldemeny.CimiratNyomtatasiStatus.NincsNyomtatva
				&& kuldemeny.EmailStatusz != Kuldemeny.CimiratEmailStatus.Elkuldve)
			{
				var nyomtatandok = new List<Kuldemeny>();
				nyomtatandok.Add(kuldemeny);
				CimiratNyomtatas(nyomtatandok, false);
			}
		}

		/// <summary>
		/// Takes the current selection, keeps only items not yet printed, and starts one print job
		/// with the lock. An empty result starts nothing.
		/// </summary>
		public void VonalkodOlvasoAutomatikusNyomtatasa()
		{
			if (mCimiratNyomtatasBeallitas.bAutomatikusNyomtatasBCR)
			{
				var nyomtatandok = GetSelectedItems().Where(x => x.CimiratStatusz == Kuldemeny.CimiratNyomtatasiStatus.NincsNyomtatva).ToList();
				if (nyomtatandok != null && nyomtatandok.Count > 0)
				{
					CimiratNyomtatas(nyomtatandok, true);
				}
			}
		}

		/// <summary>
		/// Recounts on the jegyzek first so the two count properties read fresh values, then
		/// reloads the available ragszam figure.
		/// </summary>
		private void UpdateDarabszamok()
		{
			feladoJegyzek.UpdateKuldemenyDarabSzamok();
			OnPropertyChanged("KuldemenyekSzama");
			OnPropertyChanged("InverzKuldemenyekSzama");
			FelhasznalhatoRagszam = GetFelhasznalhatoragszam();
		}

		private int GetFelhasznalhatoragszam()
		{
			return new UnitOfWorkLocalDb().Ragszamok.GetFelhasznalhatoRagszamok(1);
		}

		/// <summary>
		/// Writes the shared flag that gates the editing commands. IsSilent is passed through to
		/// RagszamEllenorzes, whose other arguments here are fixed.
		/// </summary>
		private void SetVanElerhetoRagszam(bool IsSilent)
		{
			_vanElerhetoRagszam = App.Current.RagszamEllenorzes(false, IsSilent, 1, 1);
		}

		/// <summary>
		/// Same check as SetVanElerhetoRagszam but for pMennyiseg numbers. The result is returned
		/// and _vanElerhetoRagszam is left unchanged.
		/// </summary>
		private bool VanElegRegszam(bool pIsSilent, int pMennyiseg)
		{
			return App.Current.RagszamEllenorzes(false, pIsSilent, pMennyiseg, 1);
		}

		#endregion

		#region VisszaCommand

		private ICommand visszaCommand;

		public ICommand VisszaCommand
		{
			get
			{
				if (this.visszaCommand == null)
				{
					// Always enabled. It only raises ExitRequested and does not touch the jegyzek
					// or any lock.
					this.visszaCommand = new RelayCommand(OnExitRequested, () => true);
				}

				return this.visszaCommand;
			}
		}

		#endregion

		#region UgyfelRendelkezesCommand

		private RelayCommand ugyfelRendelkezesCommand;

		public RelayCommand UgyfelRendelkezesCommand
		{
			get
			{
				if (this.ugyfelRendelkezesCommand == null)
				{
					this.ugyfelRendelkezesCommand = new RelayCommand(UgyfelRendelkezesExecute, UgyfelRendelkezesCanExecute);
				}

				return this.ugyfelRendelkezesCommand;
			}
		}

		/// <summary>
		/// In multi-user mode a failed reload stops the command. The event then carries the first
		/// selected item, which UgyfelRendelkezesCanExecute requires to be the only one.
		/// </summary>
		private void UgyfelRendelkezesExecute()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}
			OnUgyfelRendelkezesRequested(GetSelectedItems()[0]);
		}

		/// <summary>
		/// Enabled only for a closed jegyzek with exactly one selected row.
		/// </summary>
		private bool UgyfelRendelkezesCanExecute()
		{
			return feladoJegyzek != null && feladoJegyzek.IsLezart && GetSelectedItems().Count == 1;
		}

		public event EventHandler<KeresesViewModel.UgyfelRendelkezesEventArgs> UgyfelRendelkezesRequested;
		protected virtual void OnUgyfelRendelkezesRequested(Kuldemeny k)
		{
			if (this.UgyfelRendelkezesRequested != null)
			{
				UgyfelRendelkezesRequested(this, new KeresesViewModel.UgyfelRendelkezesEventArgs(k));
			}
		}
		#endregion

		#region ExportCommand

		RelayCommand exportCommand;
		public RelayCommand ExportCommand
		{
			get
			{
				if (exportCommand == null)
				{
					exportCommand = new RelayCommand(ExportExecute, ExportCanExecute);
				}

				return exportCommand;
			}
		}

		/// <summary>
		/// Raises ExportImportRequested with true. When fewer than two rows are selected the whole
		/// list is sent, so a single selected row still exports everything. The selection is
		/// cleared afterwards in Semelyik mode.
		/// </summary>
		void ExportExecute()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}

			var selected = GetSelectedItems();
			if (selected == null || selected.Count < 2)
				selected = this.Kuldemenyek;

			OnExportImportRequested(selected, true);

			//Kijelölés visszaállítása
			OnSelectionChangeRequested(CsoportosKijelolesMode.Semelyik, 0, 0);
		}

		/// <summary>
		/// Needs at least one loaded item.
		/// </summary>
		bool ExportCanExecute()
		{
			return this.Kuldemenyek.Count > 0;
		}

		#endregion

		#region ImportCommand

		RelayCommand importCommand;
		public RelayCommand ImportCommand
		{
			get
			{
				if (importCommand == null)
				{
					importCommand = new RelayCommand(ImportExecute, ImportCanExecute);
				}
				return importCommand;
			}
		}

		/// <summary>
		/// Same flow as ExportExecute but passes false in ExportImportRequested, and the command is
		/// always enabled.
		/// </summary>
		void ImportExecute()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}

			var selected = GetSelectedItems();
			if (selected == null || selected.Count < 2)
				selected = this.Kuldemenyek;

			OnExportImportRequested(selected, false);

			//Kijelölés visszaállítása
			OnSelectionChangeRequested(CsoportosKijelolesMode.Semelyik, 0, 0);
		}

		bool ImportCanExecute()
		{
			return true;
		}


		#endregion

		#region ModositasCommand

		RelayCommand modositasCommand;
		public RelayCommand ModositasCommand
		{
			get
			{
				if (modositasCommand == null)
				{
					// Editing needs an editable jegyzek, exactly one selected row with a current
					// item, and available ragszam numbers.
					modositasCommand = new RelayCommand(ModositasExecute,
						() => !isReadOnly && KivalasztottKuldemeny != null && KivalasztottKuldemenyekSzama == 1 && _vanElerhetoRagszam);
				}

				return modositasCommand;
			}
		}

		void ModositasExecute()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}

			// The selection is stored before the wizard opens, so the reload after editing
			// restores it (see _selectedItems).
			_selectedItems = GetSelectedItems();
			OnKuldemenyVarazsloRequested(KuldemenyWizardMode.Modositas, _kivalasztottKuldemeny.GetEntity());
		}

		#endregion

		#region TorlesCommand

		RelayCommand torlesCommand;
		public RelayCommand TorlesCommand
		{
			get
			{
				if (torlesCommand == null)
				{
					// Deletion works on any selection of one or more rows, but also needs a
					// current item and available ragszam numbers.
					torlesCommand = new RelayCommand(Torles,
						() => !isReadOnly && KivalasztottKuldemeny != null && KivalasztottKuldemenyekSzama >= 1 && _vanElerhetoRagszam);
				}

				return torlesCommand;
			}
		}

		/// <summary>
		/// Wraps a single item in a list so both commands share one check.
		/// </summary>
		private bool CheckJegyzekAndKuldemenyAfterReload(Kuldemeny vizsgaltKuldemeny)
		{
			return CheckJegyzekAndKuldemenyAfterReload(new List<Kuldemeny>() { vizsgaltKuldemeny });
		}

		/// <summary>
		/// Run after a reload to see whether the planned operation still makes sense. A jegyzek
		/// closed meanwhile gives an alert and then the main tile; an item that is no longer in
		/// Kuldemenyek gives a different alert. Both return false.
		/// </summary>
		private bool CheckJegyzekAndKuldemenyAfterReload(List<Kuldemeny> vizsgaltKuldemenyek)
		{
			var dp = new DialogParameters();
			if (feladoJegyzek.Allapot == FeladojegyzekAllapot.Lezart)
			{
				dp = new DialogParameters();
				dp.Content = Lokalizacio.Instance.GetUIString("CONCURR_JEGYZEK_LEZARVA");
				App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, (o) =>
				{
					App.Current.MaximizeTile(App.TileTipusok.Fokepernyo);
				});
				return false;
			}
			// An item counts as gone when no loaded row has its Id. A null entry in the list
			// always counts as gone, because the predicate rejects it before comparing Ids.
			if (vizsgaltKuldemenyek.Any(k => Kuldemenyek.FirstOrDefault(kk => k != null && kk.Id == k.Id) == null))
			{
				dp = new DialogParameters();
				dp.Content = Lokalizacio.Instance.GetUIString("CONCURR_MARTOROLTEK");
				App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, (o) => { });
				return false;
			}
			return true;
		}

		/// <summary>
		/// Flow: optional reload, take the torles lock, confirm, reload again, match the chosen ids
		/// to the fresh objects, check them, then delete on a worker task. The lock is released on
		/// refusal, on a failed reload or check, and in the task continuation.
		/// </summary>
		void Torles()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}

			bool megerositve = false;
			ILock torlesLock = LockManager.createTorlesLock(feladoJegyzek.IsLehivasos);

			// A failed lock attempt returns without releasing, because nothing was acquired.
			if (!App.Current.TryAquireLock(torlesLock))
			{
				return;
			}

			var dp = new DialogParameters()
			{
				Content = Lokalizacio.Instance.GetUIString("KULDEMENY_TORLES_MEGEROSITES"),
				Closed = (object o, WindowClosedEventArgs args) =>
				{
					// megerositve is read as soon as Confirm returns, so it stays false unless the
					// Closed callback has already set it by then.
					megerositve = args.DialogResult.HasValue && args.DialogResult.Value;
				}
			};

			MainWindow.Confirm(dp);
			if (megerositve)
			{
				App.Current.IsBusy = true;
				App.Current.IsBusyText = Lokalizacio.Instance.GetUIString("Torles");

				// Ids are taken before the reload because the reload replaces every item instance.
				// They are then matched back to the fresh objects in kuldemenyek.
				var TorlendoIds = GetSelectedItems().Select(k => k.Id).ToList();
				if (!LoadKuldemenyek())
				{
					App.Current.IsBusy = false;
					torlesLock.release();
					return;
				}
				// Ids selected earlier but missing after the reload simply drop out here.
				// CheckJegyzekAndKuldemenyAfterReload then checks only the items that were found.
				var Torlendo = kuldemenyek.Where(k => TorlendoIds.Contains(k.Id)).ToList();
				if (!CheckJegyzekAndKuldemenyAfterReload(Torlendo))
				{
					App.Current.IsBusy = false;
					torlesLock.release();
					return;
				}
				// The delete runs off the UI thread. The continuation is scheduled on the captured
				// synchronization context, so its dialogs, reloads and selection change run on the
				// UI thread.
				Task.Factory.StartNew(() => { feladoJegyzek.Delete(Torlendo); }).ContinueWith(res =>
				{
					// Only a faulted task whose inner exception is clsCimadatLockException shows
					// the SZALLITMANY_LOCKOLT alert. Any other outcome goes straight on to the
					// refresh.
					if (res.IsFaulted && res.Exception.InnerException is clsCimadatLockException)
					{
						dp = new DialogParameters();
						dp.Content = Lokalizacio.Instance.GetUIString("SZALLITMANY_LOCKOLT");
						App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, (o) => { });
					}
					UpdateDarabszamok();
					LoadKuldemenyek();
					// After the refresh the view is asked to select the range from Sorszam 0 to 1
					// within the new list.
					OnSelectionChangeRequested(CsoportosKijelolesMode.SorszamTartomany, 0, 1, kuldemenyek);

					App.Current.IsBusy = false;

					// Lock eldobása
					torlesLock.release();
				}, TaskScheduler.FromCurrentSynchronizationContext());

				// ensure the UI is repainted now, not after the async task is finished
				App.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background,
									 new Action(() => { }));

				return;
			}
			else
			{
				torlesLock.release();
			}
		}

		#endregion

		#region CsoportosKijelolesCommand

		/// <summary>
		/// Updated together with KijelolesFeloldasaVisible by KuldemenySelectionChanged; the two
		/// are always set to opposite values there.
		/// </summary>
		public bool CsoportosKijelolesVisible
		{
			get { return this.csoportosKijelolesVisible; }
			set
			{
				if (this.csoportosKijelolesVisible != value)
				{
					this.csoportosKijelolesVisible = value;
					OnPropertyChanged("CsoportosKijelolesVisible");
				}
			}
		}

		private RelayCommand csoportosKijelolesCommand;
		public RelayCommand CsoportosKijelolesCommand
		{
			get
			{
				if (this.csoportosKijelolesCommand == null)
				{
					this.csoportosKijelolesCommand = new RelayCommand(this.CsoportosKijelolesExecute, this.CsoportosKijelolesCanExecute);
				}

				return this.csoportosKijelolesCommand;
			}
		}

		/// <summary>
		/// Only an OK result acts. Input that is not a number becomes 0, and a reversed range is
		/// swapped: "10" and "4" give 4..10, and "abc" and "7" give 0..7. The chosen Mode is passed
		/// through unchanged.
		/// </summary>
		private void CsoportosKijelolesExecute()
		{
			var viewModel = new KuldemenyListaCsoportosKijelolesViewModel();
			Cimiratkitolto.Gui.Services.DialogService.DialogService.Current.DisplayDialog<KuldemenyListaCsoportosKijelolesViewModel>(viewModel);

			if (viewModel.DialogResult != null)
			{
				if (viewModel.DialogResult.Value)
				{
					int kezdoSorszam = 0;
					int zaroSorszam = 0;

					if (!Int32.TryParse(viewModel.KezdoSorszamStr, out kezdoSorszam))
					{
						kezdoSorszam = 0;
					}

					if (!Int32.TryParse(viewModel.ZaroSorszamStr, out zaroSorszam))
					{
						zaroSorszam = 0;
					}

					if (zaroSorszam < kezdoSorszam)
					{
						int tmpSorszam = zaroSorszam;
						zaroSorszam = kezdoSorszam;
						kezdoSorszam = tmpSorszam;
					}

					OnSelectionChangeRequested(viewModel.Mode, kezdoSorszam, zaroSorszam);
				}
			}
		}
		/// <summary>
		/// Needs at least one loaded item.
		/// </summary>
		private bool CsoportosKijelolesCanExecute()
		{
			return Kuldemenyek.Count > 0;
		}


		#endregion

		#region KijelolesFeloldasCommand

		private bool kijelolesfeloldasaVisible;

		public bool KijelolesFeloldasaVisible
		{
			get { return this.kijelolesfeloldasaVisible; }
			set
			{
				if (this.kijelolesfeloldasaVisible != value)
				{
					this.kijelolesfeloldasaVisible = value;
					OnPropertyChanged("KijelolesFeloldasaVisible");
				}
			}
		}

		private RelayCommand kijelolesFeloldasCommand;
		public RelayCommand KijelolesFeloldasCommand
		{
			get
			{
				if (this.kijelolesFeloldasCommand == null)
				{
					this.kijelolesFeloldasCommand = new RelayCommand(this.KijelolesFeloldasExecute, this.KijelolesFeloldasCanExecute);
				}

				return this.kijelolesFeloldasCommand;
			}
		}

		private void KijelolesFeloldasExecute()
		{
		}

		private bool KijelolesFeloldasCanExecute()
		{
			return true;
		}
		#endregion

		#region HeaderText

		/// <summary>
		/// An open jegyzek shows the ROGZITES text and a closed one shows FELADOJEGYZEK.
		/// </summary>
		public string HeaderText
		{
			get
			{

				if (!feladoJegyzek.IsLezart)
					return Lokalizacio.Instance.GetUIString("ROGZITES");
				else
					return Lokalizacio.Instance.GetUIString("FELADOJEGYZEK");
			}
		}

		#endregion

		#region UjKuldemenyCommand

		RelayCommand ujKuldemenyCommand;
		public RelayCommand UjKuldemenyCommand
		{
			get
			{
				if (ujKuldemenyCommand == null)
				{
					ujKuldemenyCommand = new RelayCommand(UjKuldemenyExecute, UjKuldemenyCanExecute);
				}

				return ujKuldemenyCommand;
			}
		}

		/// <summary>
		/// The ragszam check here is not silent, so the user may see its message before the wizard
		/// opens. The counters are refreshed after the event handlers return.
		/// </summary>
		void UjKuldemenyExecute()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}

			SetVanElerhetoRagszam(false);
			OnKuldemenyVarazsloRequested(KuldemenyWizardMode.Uj);
			UpdateDarabszamok();
		}

		/// <summary>
		/// Needs an editable jegyzek and available ragszam numbers. No selection is required.
		/// </summary>
		bool UjKuldemenyCanExecute()
		{
			return !isReadOnly && _vanElerhetoRagszam;
		}

		/// <summary>
		/// Raised by the Uj, Modositas, PlusInverz, TovabbiCsomag and TovabbiCsereCsomag flows.
		/// Handlers get the mode and, except for Uj, the entity of the current item.
		/// </summary>
		public event KuldemenyVarazsloRequestHandler KuldemenyVarazsloRequested;

		/// <summary>
		///     Raises the <see cref="KuldemenyVarazsloRequested" /> event.
		/// </summary>
		void OnKuldemenyVarazsloRequested(KuldemenyWizardMode pType, KuldemenyEntity pItem = null)
		{
			if (this.KuldemenyVarazsloRequested != null)
			{
				this.KuldemenyVarazsloRequested(this, new KuldemenyWizardModel.KuldemenyWizardRequestArgs
				{
					Item = pItem,
					Type = pType
				});
			}
		}

		#endregion

		#region MasolasCommand

		RelayCommand masolasCommand;
		public RelayCommand MasolasCommand
		{
			get
			{
				if (masolasCommand == null)
				{
					// Copying needs one editable current item with ragszam numbers available, and
					// it is refused when the item's Kulonszolgaltatasok contains K_CSA or K_CSE.
					masolasCommand = new RelayCommand(MasolasExecute,
						() => !isReadOnly
						&&KivalasztottKuldemeny != null
						&& KivalasztottKuldemenyekSzama == 1
						&& _vanElerhetoRagszam
					&&!KivalasztottKuldemeny.Kulonszolgaltatasok.Contains("K_CSA")
					&&!KivalasztottKuldemeny.Kulonszolgaltatasok.Contains("K_CSE"));
				}

				return masolasCommand;
			}
		}

		/// <summary>
		/// Flow: optional reload, check the item, take the torles lock, ask for a count, check that
		/// enough ragszam numbers exist, then copy on a BackgroundWorker. The lock is released on a
		/// cancelled dialog, on too few numbers, or in RunWorkerCompleted.
		/// </summary>
		private void MasolasExecute()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}

			ILock torlesLock = LockManager.createTorlesLock(feladoJegyzek.IsLehivasos);

			string sErr;

			// This check runs before the lock is taken, so a failure here returns with nothing to
			// release.
			if (!CheckJegyzekAndKuldemenyAfterReload(KivalasztottKuldemeny))
			{
				return;
			}

			if (!App.Current.TryAquireLock(torlesLock))
			{
				return;
			}

			// The prompt defaults to "1", is validated by ValidateDarabszamString, and passes 3 as
			// its last argument.
			AdatBekeresViewModel vm = new AdatBekeresViewModel(Lokalizacio.Instance.GetUIString("PROMPT_DARAB"), "1",
				ValidateDarabszamString, Lokalizacio.Instance.GetUIString("MASOLAS"), true, 3);

			Services.DialogService.DialogService.Current.DisplayDialog(vm);
			if (vm.DialogResult.HasValue && vm.DialogResult.Value)
			{
				// Parse is safe here only because the validator already rejected empty,
				// non-numeric and below-one input.
				var darab = Int32.Parse(vm.InputStr);

				// The non-silent check asks for the full copy count. For example, copying 5 items
				// needs 5 free numbers, not 1.
				if (!VanElegRegszam(false, darab))
				{
					MainWindow.Alert(new DialogParameters
					{
						Content=Services.DialogService.HyperlinkDialogs.TrackingNumber(Lokalizacio.Instance.GetUIString("RAGSZAM_ELFOGYOTT"))
					});
					torlesLock.release();
					return;
				}

				//Háttérben futtatjuk

				App.Current.IsBusy = true;
				App.Current.IsBusyText = "Másolás...";

				// The UI dispatcher is captured while still on the UI thread, because inside
				// DoWork CurrentDispatcher would return the worker thread's own dispatcher.
				var uiDispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher;
				BackgroundWorker oWorker = new BackgroundWorker();
				sErr = null;
				oWorker.DoWork += (o, a) =>
				{
					// sErr is the text returned by KuldemenyMasolasManager.Masolas.
					// RunWorkerCompleted reads it after the work ends and shows it only when it is
					// not empty.
					sErr = KuldemenyMasolasManager.Masolas(feladoJegyzek,
						KivalasztottKuldemeny, darab, mAlapbeallitasok.SzallitmanyEgyuttesKezbesitese, true, (msg) =>
						{
							//BackgroundWorker nem lehet STA szálon, ezért nem hívhat ablakot, azt át kell toerálni UI szálra!
							bool result = false;
							uiDispatcher.Invoke(new Action(() =>
							{
								MainWindow.Confirm(new DialogParameters
								{
									Header = Lokalizacio.Instance.GetUIString("KERDES"),
									Content=Lokalizacio.Instance.GetUIString(msg),
									Closed = (s, args) =>
									{
										if (args.DialogResult.HasValue)
										{
											if (args.DialogResult.Value)
											{
												result = true;
											}
										}
									}
								});
							}));
							// Dispatcher.Invoke is synchronous, so result already holds the answer
							// from the Closed callback when the question callback returns it to
							// the copy routine.
							return result;
						});
				};

				// Runs on the thread that started the worker. It frees the lock first, then
				// reloads the list and counters, so the new copies appear even when an error text
				// follows.
				oWorker.RunWorkerCompleted += (s, o) =>
				{
					// Lock eldobása
					torlesLock.release();

					LoadKuldemenyek();
					UpdateDarabszamok();

					if (!String.IsNullOrEmpty(sErr))
						System.Windows.Forms.MessageBox.Show(sErr, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

					App.Current.IsBusy = false;
					App.Current.IsBusyText = "Betöltés...";
				};

				oWorker.RunWorkerAsync();

				return;
			}
			torlesLock.release();
		}

		/// <summary>
		/// Returns a RuleResult with at most one error. For example, "" gives INVALID_NO_VALUE,
		/// "abc" or a number too large for Int32 gives INVALID_NEM_SZAM, "0" gives
		/// INVALID_KISEBB_EGYNEL, and "3" gives no error.
		/// </summary>
		private RuleResult ValidateDarabszamString(string darabszamStr)
		{
			var result = new RuleResult();

			if (String.IsNullOrEmpty(darabszamStr))
			{
				result.AddError(Lokalizacio.Instance.GetUIString("INVALID_NO_VALUE"));
			}
			else
			{
				int darab;
				if (!Int32.TryParse(darabszamStr, out darab))
				{
					result.AddError(Lokalizacio.Instance.GetUIString("INVALID_NEM_SZAM"));
				}
				else if (darab < 1)
				{
					result.AddError(Lokalizacio.Instance.GetUIString("INVALID_KISEBB_EGYNEL"));
				}
			}

			return result;
		}

		#endregion

		#region PluszInverzCommand

		RelayCommand pluszInverzCommand;
		public RelayCommand PluszInverzCommand
		{
			get
			{
				if (pluszInverzCommand == null)
				{
					pluszInverzCommand = new RelayCommand(PluszInverzExecute, PluszInverzCanExecute);
				}

				return pluszInverzCommand;
			}
		}

		/// <summary>
		/// The ragszam check here is silent, unlike PluszCsomag and PluszCsereCsomag. The wizard
		/// gets the current item's entity in PlusInverz mode.
		/// </summary>
		void PluszInverzExecute()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}

			SetVanElerhetoRagszam(true);
			OnKuldemenyVarazsloRequested(KuldemenyWizardMode.PlusInverz, _kivalasztottKuldemeny.GetEntity());
			UpdateDarabszamok();
		}

		bool PluszInverzCanExecute()
		{
			// Needs an agreement that allows inverz, an editable non-lehivasos jegyzek, exactly
			// one selected row, and a current item that is not inverz itself, has no inverz yet
			// and is not A_176_NET. The "HA,RA".Contains test works on substrings of the literal
			// text, so any KezbHely that occurs inside it, such as HA or RA, passes.
			return feladoJegyzek != null
				&& feladoJegyzek.Megallapodas.IsInverzIgenybeveheto
				&& !isReadOnly
				&& _kivalasztottKuldemeny != null
				&& GetSelectedItems().Count == 1
				&& !_kivalasztottKuldemeny.IsInverz
				&& "HA,RA".Contains(_kivalasztottKuldemeny.KezbHely)
				&& !_kivalasztottKuldemeny.HasInverz
				&& !feladoJegyzek.IsLehivasos
				&& _kivalasztottKuldemeny.Alapszolgaltatas != "A_176_NET"
				&& _vanElerhetoRagszam;
		}

		#endregion

		#region PluszCsomagCommand

		RelayCommand pluszCsomagCommand;
		public RelayCommand PluszCsomagCommand
		{
			get
			{
				if (pluszCsomagCommand == null)
				{
					pluszCsomagCommand = new RelayCommand(PluszCsomagExecute, PluszCsomagCanExecute);
				}

				return pluszCsomagCommand;
			}
		}

		void PluszCsomagExecute()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}

			SetVanElerhetoRagszam(false);
			OnKuldemenyVarazsloRequested(KuldemenyWizardMode.TovabbiCsomag, _kivalasztottKuldemeny.GetEntity());
			UpdateDarabszamok();
		}

		/// <summary>
		/// Like Masolas: one editable current item with ragszam numbers available and no K_CSA or
		/// K_CSE in its Kulonszolgaltatasok.
		/// </summary>
		bool PluszCsomagCanExecute()
		{
			return !isReadOnly
				&& _kivalasztottKuldemeny != null
				&& GetSelectedItems().Count == 1
				&& _vanElerhetoRagszam
				&& !KivalasztottKuldemeny.Kulonszolgaltatasok.Contains("K_CSA")
				&& !KivalasztottKuldemeny.Kulonszolgaltatasok.Contains("K_CSE");
		}

		#endregion

		#region PluszCsereCsomagCommand

		RelayCommand pluszCsereCsomagCommand;
		public RelayCommand PluszCsereCsomagCommand
		{
			get
			{
				if (pluszCsereCsomagCommand == null)
				{
					pluszCsereCsomagCommand = new RelayCommand(PluszCsereCsomagExecute, PluszCsereCsomagCanExecute);
				}

				return pluszCsereCsomagCommand;
			}
		}

		void PluszCsereCsomagExecute()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}

			SetVanElerhetoRagszam(false);
			OnKuldemenyVarazsloRequested(KuldemenyWizardMode.TovabbiCsereCsomag, _kivalasztottKuldemeny.GetEntity());
			UpdateDarabszamok();
		}

		bool PluszCsereCsomagCanExecute()
		{
			// Adds to the PluszInverz rules: the agreement must also allow csere, the literal is
			// "HA,PM", K_CSE must not be excluded by any service already chosen, the item's Tomeg
			// must be within the K_CSE limit for group A_175, and the item must not be
			// IsSzallitmanyKezelet and must be alone in its shipment (SzallitmanyKuldemenyekSzama
			// == 1).
			return feladoJegyzek != null
				&& feladoJegyzek.Megallapodas.IsInverzIgenybeveheto
				&& feladoJegyzek.Megallapodas.IsCsereIgenybeveheto
				&& !isReadOnly
				&& _kivalasztottKuldemeny != null
				&& GetSelectedItems().Count == 1
				&& !_kivalasztottKuldemeny.IsInverz
				&& "HA,PM".Contains(_kivalasztottKuldemeny.KezbHely)
				&& !_kivalasztottKuldemeny.HasInverz
				&& !feladoJegyzek.IsLehivasos
				&& _kivalasztottKuldemeny.Alapszolgaltatas != "A_176_NET"
				&& _vanElerhetoRagszam
				&& IsKulonszolgValaszthato("K_CSE", _kivalasztottKuldemeny.Kulonszolgaltatasok.ToList())
				&& IsKulonszolgValaszthatoByTomeg("K_CSE", _kivalasztottKuldemeny.KezbHely, "A_175", _kivalasztottKuldemeny.Tomeg)
				&& !_kivalasztottKuldemeny.IsSzallitmanyKezelet
				&& _kivalasztottKuldemeny.SzallitmanyKuldemenyekSzama == 1;
		}

		#endregion

		#region BackgroundWorker pdf készítés

		/// <summary>
		/// One worker per view model, so only one PDF job can run at a time. PDFKeszites checks
		/// IsBusy before it starts another.
		/// </summary>
		BackgroundWorker PDFBackgroundWorker = new BackgroundWorker();

		private RelayCommand pdfKeszitesCommand;
		public RelayCommand PDFKeszitesCommand
		{
			get
			{
				if (pdfKeszitesCommand == null)
				{
					pdfKeszitesCommand = new RelayCommand(PDFKeszitesExecute, PDFKeszitesCanExecute);
				}

				return pdfKeszitesCommand;
			}
		}

		/// <summary>
		/// Needs loaded items and a current item. The PDF itself is made from the multi-selection
		/// captured in PDFKeszitesExecute.
		/// </summary>
		private bool PDFKeszitesCanExecute()
		{
			return Kuldemenyek.Count > 0 && KivalasztottKuldemeny != null;
		}

		/// <summary>
		/// The selection and the configured save folder are both read before the folder dialog
		/// opens. The selection is passed to PDFKeszites only when the user confirms with OK, and
		/// the chosen folder is not written back to the setting.
		/// </summary>
		private void PDFKeszitesExecute()
		{

			List<Kuldemeny> pKuldemenyek = GetSelectedItems().ToList();
			string savePath;
			// Kimenteni mielőtt indítjuk a feléletet, mivel fő thead context!!!!!!!!!!!
			using (UnitOfWorkLocalDb repo = new UnitOfWorkLocalDb())
			{
				savePath = repo.Beallitasok.GetErtek<string>("CIBEALL_CIMIRATMENTESIUTVONAL", @"C:\Címiratképek");
			}

			var folderDlg = new System.Windows.Forms.FolderBrowserDialog();

			folderDlg.Description = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("CEL_MAPPA");
			folderDlg.SelectedPath = savePath;

			App.Current.SharedDialogService.ShowFolderDialog(folderDlg,
				(dlg, res) =>
				{
					if (res == System.Windows.Forms.DialogResult.OK)
					{
						PDFKeszites(dlg.SelectedPath, pKuldemenyek);
					}
				});

		}
		bool PDFBackgroundWorkerInitialized = false;
		/// <summary>
		/// Hooks PDFWorker and PDFWorkerCompleted only once. The flag stops repeat calls from
		/// adding the handlers again, which would run the job more than once per start.
		/// </summary>
		private void InitPDFBackgroundWorker()
		{
			if (PDFBackgroundWorkerInitialized == false)
			{
				PDFBackgroundWorker.WorkerReportsProgress = false;
				PDFBackgroundWorker.WorkerSupportsCancellation = false;

				PDFBackgroundWorker.DoWork += new DoWorkEventHandler(PDFWorker);
				PDFBackgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(PDFWorkerCompleted);

				PDFBackgroundWorkerInitialized = true;
			}
		}

		/// <summary>
		/// Reads the result but takes no further action with it.
		/// </summary>
		void PDFWorkerCompleted(object sender, RunWorkerCompletedEventArgs eventArgs)
		{
			var result = eventArgs.Result;
		}

		/// <summary>
		/// The worker gets a PrintEventArgs snapshot of the list, lock flag, current jegyzek,
		/// settings and target folder. Later changes to the view model's fields do not reach a job
		/// that is already running.
		/// </summary>
		void PDFKeszites(String path, List<Kuldemeny> pKuldemenyek, bool IsWithLock = true)
		{
			InitPDFBackgroundWorker();

			// While a job is still running, a fixed-text warning is shown and the request is
			// dropped, not queued.
			if (PDFBackgroundWorker.IsBusy)
			{
				MainWindow.Alert(new DialogParameters()
				{
					Content = "Az előző PDF készítés még folyamatban van! Kérem próbálja újra később!",
					Header = "Figyelmeztetés!"
				});

				return;
			}

			PrintEventArgs oParam = new PrintEventArgs();
			oParam.pKuldemenyek = pKuldemenyek;
			oParam.IsWithLock = IsWithLock;
			oParam.feladoJegyzek = feladoJegyzek;
			oParam.mAlapbeallitasok = mAlapbeallitasok;
			oParam.path = path;

			PDFBackgroundWorker.RunWorkerAsync(oParam);
		}

		#endregion


		#region CimiratNyomtatasCommand

		RelayCommand cimiratNyomtatasCommand;

		public RelayCommand CimiratNyomtatasCommand
		{
			get
			{
				if (cimiratNyomtatasCommand == null)
				{
					cimiratNyomtatasCommand = new RelayCommand(CimiratNyomtatasExecute, CimiratNyomtatasCanExecute);
				}

				return cimiratNyomtatasCommand;
			}
		}

		/// <summary>
		/// Prints the current multi-selection with the lock.
		/// </summary>
		void CimiratNyomtatasExecute()
		{
			List<Kuldemeny> pKuldemenyek = GetSelectedItems().ToList();
			CimiratNyomtatas(pKuldemenyek, true);
		}



		#endregion

		#region backgroundPrintWorker cimirat nyomtatás
		BackgroundWorker BackgroundPrintWorker = new BackgroundWorker();
		/// <summary>
		/// Carries everything a print or PDF job needs into DoWork. path is only filled by
		/// PDFKeszites.
		/// </summary>
		private class PrintEventArgs
		{
			public List<Kuldemeny> pKuldemenyek;
			public bool IsWithLock;
			public Feladojegyzek feladoJegyzek;
			public Alapbeallitasok mAlapbeallitasok;
			public String path;
		}
		/// <summary>
		/// Defaults to success (bRes true) with an empty message until changed.
		/// </summary>
		private class PrintResultArgs
		{
			public Exception exRes;
			public bool bRes = true;
			public String sRes = "";
		}
		private class NyomtatasException : ApplicationException
		{
		}

		/// <summary>
		/// Same one-time hookup as InitPDFBackgroundWorker, for PrintWorker and
		/// PrintWorkerCompleted, guarded by bBackgroundWorkerInitialized.
		/// </summary>
		void InitBackgroundPrintWorker()
		{
			if (bBackgroundWorkerInitialized == false)
			{
				BackgroundPrintWorker.WorkerReportsProgress = false;
				BackgroundPrintWorker.WorkerSupportsCancellation = false;

				BackgroundPrintWorker.DoWork += new DoWorkEventHandler(PrintWorker);
				BackgroundPrintWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(PrintWorkerCompleted);

				bBackgroundWorkerInitialized = true;
			}
		}
		void PrintWorkerCompleted(object sender, RunWorkerCompletedEventArgs eventArgs)
		{
			var result = eventArgs.Result;
		}

		private bool bBackgroundWorkerInitialized = false;

		/// <summary>
		/// Shares the busy rule with PDFKeszites: a second request while printing is running is
		/// refused with a warning. Unlike the PDF path, no folder is set.
		/// </summary>
		void CimiratNyomtatas(List<Kuldemeny> pKuldemenyek, bool IsWithLock = true)
		{
			InitBackgroundPrintWorker();
			if (BackgroundPrintWorker.IsBusy)
			{
				MainWindow.Alert(new DialogParameters()
				{
					Content = "Az előző nyomtatás még folyamatban van! Kérem próbálja újra később!",
					Header = "Figyelmeztetés!"
				});

				return;
			}

			PrintEventArgs oParam = new PrintEventArgs();
			oParam.pKuldemenyek = pKuldemenyek;
			oParam.IsWithLock = IsWithLock;
			oParam.feladoJegyzek = feladoJegyzek;
			oParam.mAlapbeallitasok = mAlapbeallitasok;

			BackgroundPrintWorker.RunWorkerAsync(oParam);
		}

		/// <summary>
		/// Saves the jegyzek, optionally reloads the list, and clears the busy indicator. Any
		/// failure is logged and rethrown. The finally block releases nyomtatasLock, and a null
		/// lock is allowed.
		/// </summary>
		void NyomtatasElinditva(ILock nyomtatasLock, bool isNeedReload = true)
		{
			try
			{
				feladoJegyzek.Save();
				if (isNeedReload)
					LoadKuldemenyek();

				App.Current.IsBusy = false;
				App.Current.IsBusyText = "Betöltés...";
			}
			catch (Exception ex)
			{
				Logolas.Instance.Error("Nyomtatás", ex);
				throw;
			}
			finally
			{
				if (nyomtatasLock != null)
				{
					nyomtatasLock.release();
				}
			}
		}

		/// <summary>
		/// Needs loaded items and a current item.
		/// </summary>
		bool CimiratNyomtatasCanExecute()
		{
			return Kuldemenyek.Count > 0 && KivalasztottKuldemeny != null;
		}
		#endregion backgroundPrintWorker cimirat nyomtatás

		#region TertivevenyNyomtatasCommand

		RelayCommand tertivevenyNyomtatasCommand;
		public RelayCommand TertivevenyNyomtatasCommand
		{
			get
			{
				if (tertivevenyNyomtatasCommand == null)
				{
					tertivevenyNyomtatasCommand = new RelayCommand(TertivevenyNyomtatasExecute, TertivevenyNyomtatasCanExecute);
				}

				return tertivevenyNyomtatasCommand;
			}
		}

		/// <summary>
		/// The nyomtatas lock is taken before the dialog model prints. The finally block releases
		/// it even when printing throws, after the exception has been logged.
		/// </summary>
		void TertivevenyNyomtatasExecute()
		{
			ILock nyomtatasLock = LockManager.createNyomtatasLock(feladoJegyzek.IsLehivasos);

			//Ha nem sikerült megszerezni akkor visszatérünk
			if (!App.Current.TryAquireLock(nyomtatasLock))
			{
				return;
			}
			try
			{
				var tertiNyom = new TertivevenyDialogModel();
				tertiNyom.Nyomtatas(GetSelectedItems());

				// After printing, the list is reloaded and the selection cleared in Semelyik mode.
				LoadKuldemenyek();
				OnSelectionChangeRequested(CsoportosKijelolesMode.Semelyik, 0, 0);
			}
			catch (Exception ex)
			{
				Logolas.Instance.Error("TertivevenyNyomtatas", ex);
				throw;
			}
			finally
			{
				nyomtatasLock.release();
			}
		}

		/// <summary>
		/// Enabled when at least one selected row has K_TEV among its Kulonszolgaltatasok.
		/// </summary>
		bool TertivevenyNyomtatasCanExecute()
		{
			var selectedItems = GetSelectedItems();

			if (selectedItems != null)
			{
				return selectedItems.Where(k => k.Kulonszolgaltatasok.Contains("K_TEV")).Count() >= 1;
			}
			return false;
		}

		#endregion

		#region SzallitasMegrendelésCommand

		RelayCommand szallitasMegrendelesCommand;
		public RelayCommand SzallitasMegrendelesCommand
		{
			get
			{
				if (szallitasMegrendelesCommand == null)
				{
					szallitasMegrendelesCommand = new RelayCommand(SzallitasMegrendelesExecute, SzallitasMegrendelesCanExecute);
				}

				return szallitasMegrendelesCommand;
			}
		}

		/// <summary>
		/// A Nyitott jegyzek raises SzallitasElorejelzesRequested, and any other state that passes
		/// the can-execute check raises SzallitasMegrendelesRequested.
		/// </summary>
		void SzallitasMegrendelesExecute()
		{
			if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				if (!LoadKuldemenyek())
				{
					return;
				}
			}

			if (FeladoJegyzek.Allapot == FeladojegyzekAllapot.Nyitott)
			{
				OnSzallitasElorejelzesRequested();
				return;
			}

			OnSzallitasMegrendelesRequested();
		}

		public event EventHandler SzallitasMegrendelesRequested;
		void OnSzallitasMegrendelesRequested()
		{
			if (this.SzallitasMegrendelesRequested != null)
			{
				this.SzallitasMegrendelesRequested(this, EventArgs.Empty);
			}
		}

		public event EventHandler SzallitasElorejelzesRequested;
		void OnSzallitasElorejelzesRequested()
		{
			if (this.SzallitasElorejelzesRequested != null)
			{
				this.SzallitasElorejelzesRequested(this, EventArgs.Empty);
			}
		}

		/// <summary>
		/// Needs a jegyzek that is not closed, loaded items and a current item.
		/// </summary>
		bool SzallitasMegrendelesCanExecute()
		{
			return feladoJegyzek != null && !feladoJegyzek.IsLezart && Kuldemenyek.Count > 0 && KivalasztottKuldemeny != null;
		}

		#endregion

		#region JegyzekEldobas

		private ICommand jegyzekEldobasCommand;
		public ICommand JegyzekEldobasCommand
		{
			get
			{
				if (jegyzekEldobasCommand == null)
				{
					// Enabled only while IsReadOnly is false.
					jegyzekEldobasCommand = new RelayCommand(() => { JegyzekEldobas(); }, () => !this.IsReadOnly);
				}
				return this.jegyzekEldobasCommand;
			}
		}

		/// <summary>
		/// The zaras lock is taken before reloading. A jegyzek with items needs confirmation, while
		/// an empty one is discarded straight away. Eldob runs before the lock is released and the
		/// screen is left. The finally block releases the lock on every other path, including a
		/// failed reload.
		/// </summary>
		private void JegyzekEldobas()
		{
			if (!App.Current.TryAquireLock(_jegyzekZarasLock))
			{
				return;
			}
			try
			{
				if (!LoadKuldemenyek())
				{
					return;
				}

				var eldobjam = true;
				if (kuldemenyek != null && kuldemenyek.Count > 0)
				{
					eldobjam = false;
					MainWindow.Confirm(new DialogParameters
					{
						Content = Lokalizacio.Instance.GetUIString("JEGYZEK_BIZTOSAN_ELDOBJA"),
						Closed = (object o, WindowClosedEventArgs args) =>
						{
							eldobjam = args.DialogResult.HasValue && args.DialogResult.Value;
						}
					});
				}
				if (eldobjam)
				{
					FeladojegyzekManager.Instance.Eldob(this.FeladoJegyzek);
					_jegyzekZarasLock.release();
					OnExitRequested();
				}
			}
			finally
			{
				//Ha nincs elengedve elengedjük
				if (_jegyzekZarasLock.isLocked())
				{
					_jegyzekZarasLock.release();
				}
			}
		}

		#endregion

		/// <summary>
		/// Builds the Raklapos form from the jegyzek header fields. It only lists items that are
		/// not inverz and have KezbHely "RA" or K_EKE or K_EXT. It reads Zaras.Value, so the
		/// jegyzek must already have a Zaras time.
		/// </summary>
		void RaklaposJegyzekNyomtatasa(bool toPDF = false, String filename = null)
		{
			var nyomtatvany = new RaklaposJegyzekNyomtatvanyManager()
			{
				Felado = feladoJegyzek.FeladoNev,
				FeladoTeljesCim = string.Format("{0} {1} {2}", feladoJegyzek.FeladoIranyitoszam, feladoJegyzek.FeladoTelepules, feladoJegyzek.FeladoTeljeKozelebbiCim),
				FelvevoPostahelyNev = feladoJegyzek.FelvevoHelyMegnevezes,
				FizMod = feladoJegyzek.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes",
			};
			nyomtatvany.Idoszak = string.Format("{0} - {1}", feladoJegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"), feladoJegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm"));
			nyomtatvany.MegallapodasAzonosito = feladoJegyzek.Megallapodas.Azonosito;
			nyomtatvany.VevoKod = App.Current.AktualisFelhasznalo.Azonosito;
			nyomtatvany.Datum = feladoJegyzek.Feladas.ToString("yyyy.MM.dd");

			var tempManager = nyomtatvany;
			// Uses the same filter that JegyzekLezarasExecute and JegyzekLezarasPDFExecute apply
			// when deciding whether to produce this form at all.
			tempManager.Setkuldemenyek(feladoJegyzek.Kuldemenyek.Where(k => !k.IsInverz && (k.KezbHely == "RA" || k.Kulonszolgaltatasok.Contains("K_EKE") || k.Kulonszolgaltatasok.Contains("K_EXT"))).ToList());

			if (toPDF)
			{
				// Without a filename the file goes to C:\Jegyzékzárás, into a folder named after
				// the opening time in yyyyMMdd_HHmmss format, as Raklapos_<Id>.pdf.
				var path = !string.IsNullOrWhiteSpace(filename) ? filename : String.Format("C:\\Jegyzékzárás\\{0}\\Raklapos_{1}.pdf", feladoJegyzek.Nyitas.ToString("yyyyMMdd_HHmmss"), feladoJegyzek.Id);
				tempManager.MentesEgyPdfbe(path);
			}
			else
			{
				// A null printerSettings prints nothing. A configured copy count above 0 replaces
				// the printer's own Copies, and the page orientation follows the printer's default
				// page settings.
				var printerSettings = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Feladojegyzek, null, true, 1);

				if (printerSettings != null)
				{
					if (App.Current.AutomatikusNyomtatasRaklaposPeldany() > 0)
					{
						printerSettings.Copies = (short)App.Current.AutomatikusNyomtatasRaklaposPeldany();
					}

					tempManager.Landscape = printerSettings.DefaultPageSettings.Landscape;
					tempManager.Nyomtatas(printerSettings);
				}
			}
		}

		/// <summary>
		/// Same layout as RaklaposJegyzekNyomtatasa but lists every item that is not inverz. It
		/// writes Összesítő_&lt;Id&gt;.pdf and uses the összesítő copy count.
		/// </summary>
		void OsszesitoJegyzekNyomtatasa(bool toPDF = false, String filename = null)
		{
			var nyomtatvany = new JegyzekOsszesitoNyomtatvanyManager()
			{
				Felado = feladoJegyzek.FeladoNev,
				FeladoTeljesCim = string.Format("{0} {1} {2}", feladoJegyzek.FeladoIranyitoszam, feladoJegyzek.FeladoTelepules, feladoJegyzek.FeladoTeljeKozelebbiCim),
				FelvevoPostahelyNev = feladoJegyzek.FelvevoHelyMegnevezes,
				FizMod = feladoJegyzek.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes",
			};
			nyomtatvany.Idoszak = string.Format("{0} - {1}", feladoJegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"), feladoJegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm"));
			nyomtatvany.MegallapodasAzonosito = feladoJegyzek.Megallapodas.Azonosito;
			nyomtatvany.VevoKod = App.Current.AktualisFelhasznalo.Azonosito;
			nyomtatvany.Datum = feladoJegyzek.Feladas.ToString("yyyy.MM.dd");

			var tempManager = nyomtatvany;
			tempManager.Setkuldemenyek(feladoJegyzek.Kuldemenyek.Where(k => !k.IsInverz).ToList());

			if (toPDF)
			{
				var path = !string.IsNullOrWhiteSpace(filename) ? filename : String.Format("C:\\Jegyzékzárás\\{0}\\Összesítő_{1}.pdf", feladoJegyzek.Nyitas.ToString("yyyyMMdd_HHmmss"), feladoJegyzek.Id);
				tempManager.MentesEgyPdfbe(path);
			}
			else
			{
				var printerSettings = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Feladojegyzek, null, true, 1);

				if (printerSettings != null)
				{
					if (App.Current.AutomatikusNyomtatasFeladasOsszesitoPeldany() > 0)
					{
						printerSettings.Copies = (short)App.Current.AutomatikusNyomtatasFeladasOsszesitoPeldany();
					}
					tempManager.Landscape = printerSettings.DefaultPageSettings.Landscape;
					tempManager.Nyomtatas(printerSettings);
				}
			}
		}

		/// <summary>
		/// Same as OsszesitoJegyzekNyomtatasa except for the form class, the Jegyzék_&lt;Id&gt;.pdf
		/// name, the jegyzek copy count and the last argument 2 passed to GetPrinterSettings.
		/// </summary>
		void JegyzekNyomtatasa(bool toPDF = false, String filename = null)
		{
			var nyomtatvany = new JegyzekNyomtatvanyManager()
			{
				Felado = feladoJegyzek.FeladoNev,
				FeladoTeljesCim = string.Format("{0} {1} {2}", feladoJegyzek.FeladoIranyitoszam, feladoJegyzek.FeladoTelepules, feladoJegyzek.FeladoTeljeKozelebbiCim),
				FelvevoPostahelyNev = feladoJegyzek.FelvevoHelyMegnevezes,
				FizMod = feladoJegyzek.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes",
			};
			nyomtatvany.Idoszak = string.Format("{0} - {1}", feladoJegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"), feladoJegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm"));
			nyomtatvany.MegallapodasAzonosito = feladoJegyzek.Megallapodas.Azonosito;
			nyomtatvany.VevoKod = App.Current.AktualisFelhasznalo.Azonosito;
			nyomtatvany.Datum = feladoJegyzek.Feladas.ToString("yyyy.MM.dd");

			var tempManager = nyomtatvany;
			tempManager.Setkuldemenyek(feladoJegyzek.Kuldemenyek.Where(k => !k.IsInverz).ToList());

			if (toPDF)
			{
				var path = !string.IsNullOrWhiteSpace(filename) ? filename : String.Format("C:\\Jegyzékzárás\\{0}\\Jegyzék_{1}.pdf", feladoJegyzek.Nyitas.ToString("yyyyMMdd_HHmmss"), feladoJegyzek.Id);

				tempManager.MentesEgyPdfbe(path);
			}
			else
			{
				var printerSettings = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Feladojegyzek, null, true, 2);

				if (printerSettings != null)
				{
					if (App.Current.AutomatikusNyomtatasJegyzekPeldany() > 0)
					{
						printerSettings.Copies = (short)App.Current.AutomatikusNyomtatasJegyzekPeldany();
					}
					tempManager.Landscape = printerSettings.DefaultPageSettings.Landscape;
					tempManager.Nyomtatas(printerSettings);
				}
			}
		}

		#region JegyzekLezarasCommand

		RelayCommand jegyzekLezarasCommand;
		public RelayCommand JegyzekLezarasCommand
		{
			get
			{
				if (jegyzekLezarasCommand == null)
				{
					jegyzekLezarasCommand = new RelayCommand(JegyzekLezarasExecute, JegyzekLezarasCanExecute);
				}

				return jegyzekLezarasCommand;
			}
		}

		RelayCommand jegyzekLezarasPDFCommand;
		public RelayCommand JegyzekLezarasPDFCommand
		{
			get
			{
				if (jegyzekLezarasPDFCommand == null)
				{
					jegyzekLezarasPDFCommand = new RelayCommand(JegyzekLezarasPDFExecute, JegyzekLezarasCanExecute);
				}

				return jegyzekLezarasPDFCommand;
			}
		}

		/// <summary>
		/// Küldemények adatai;
		/// </summary>
		/// <returns>amely a nyomtatasi oszlopokat tartalmazza</returns>
		private DataTable KuldemenyAdatok(ObservableCollection<OszlopHelper> OszlopLista)
		{
			// One column per OszlopHelper in list order, named by OszlopAzon, and one row per
			// item, which the item fills itself through FillExportDataRow.
			DataTable dt = new DataTable("export");
			// Oszlopok létrehozása
			foreach (var header in OszlopLista)
			{
				dt.Columns.Add(header.OszlopAzon);
			}
			// A running 1-based number is handed to each row. Three items get 1, 2 and 3 in the
			// order of feladoJegyzek.Kuldemenyek.
			int csn = 0;
			if (feladoJegyzek.Kuldemenyek != null)
			{
				foreach (var item in feladoJegyzek.Kuldemenyek)
				{
					DataRow row = dt.NewRow();
					csn++;
					item.FillExportDataRow(ref row, csn);
					dt.Rows.Add(row);
				}
			}


			return dt;
		}


		/// <summary>
		/// Küldemények mentése
		/// </summary>
		/// <param name="AllomanyTipus">kiválasztott állományfajta</param>
		/// <param name="FileNev">állomány mentési nevének elérési útjával</param>
		private Exception KuldemenyekMentese(GlobalStatic.KivalaszthatoTipus AllomanyTipus, string FileNev)
		{
			// Returns the exception reported by the chosen save method, or null when nothing
			// failed or no case matched.
			Exception ExpEx = null;

			IList<OszlopHelper> l_SourceCollection = GlobalStatic.GetKuldemenyOszlopok();

			// Mentett oszlopsorrend átvétele
			ObservableCollection<OszlopHelper> mOszlopSorrendExp = ImpSzerkezet.GetExpOszlopSorrendMent(ImpSzerkezet.ImportTipus.Kuldemeny);

			// The saved column order is used only when it has as many entries as the full column
			// list. Otherwise the default order from GetKuldemenyOszlopok is used.
			if (mOszlopSorrendExp.Count != l_SourceCollection.Count)
			{
				mOszlopSorrendExp = new ObservableCollection<OszlopHelper>();
				foreach (var item in l_SourceCollection)
				{
					mOszlopSorrendExp.Add(item);
				}
			}

			KuldemenyExp nyomtatas = new KuldemenyExp(Lokalizacio.Instance.GetUIString("DOCWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"));

			// Mentés fájlba állomány típus szerint
			switch (AllomanyTipus)
			{
				case GlobalStatic.KivalaszthatoTipus.XML:
					// Each format gets the same table plus a map from OszlopAzon to OszlopTipus.
					// ToDictionary throws if two columns share an OszlopAzon.
					ExpEx = nyomtatas.MentesXML(KuldemenyAdatok(mOszlopSorrendExp), FileNev, mOszlopSorrendExp.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus));
					break;
				case GlobalStatic.KivalaszthatoTipus.CSV:
					ExpEx = nyomtatas.MentesCSV(KuldemenyAdatok(mOszlopSorrendExp), FileNev, mOszlopSorrendExp.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus));
					break;
				case GlobalStatic.KivalaszthatoTipus.XLS:
					ExpEx = nyomtatas.MentesXLS(KuldemenyAdatok(mOszlopSorrendExp), FileNev, mOszlopSorrendExp.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus));
					break;
				case GlobalStatic.KivalaszthatoTipus.XLSX:
					ExpEx = nyomtatas.MentesXLSX(KuldemenyAdatok(mOszlopSorrendExp), FileNev, mOszlopSorrendExp.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus));
					break;
			}

			// Felszabadit is called whichever case ran, including UNKNOW, which matches no case,
			// writes nothing and leaves ExpEx null.
			nyomtatas.Felszabadit();

			return ExpEx;

		}


		/// <summary>
		/// Jegyzék lezárása és nyomtatása
		/// </summary>
		void JegyzekLezarasExecute()
		{
			// A read-only jegyzek makes the whole command do nothing.
			if (!isReadOnly)
			{
				try
				{
					// The reload runs only in multi-user mode; a false result stops the close
					// before any lock is taken.
					if (mAlapbeallitasok.TobbFelhasznalosUzemmod && !LoadKuldemenyek())
					{
						return;
					}

					// IsLezarhato must pass before the lock and the question. When it fails, the
					// user gets NINCS_KINYOMTATVA_AZ_OSSZES_CIMIRAT.
					if (feladoJegyzek.IsLezarhato())
					{
						//Ha nem sikerült megszerezni akkor visszatérünk
						if (!App.Current.TryAquireLock(_jegyzekZarasLock))
						{
							return;
						}

						bool canel = false;

						var dp = new DialogParameters
						{
							Header=Lokalizacio.Instance.GetUIString("KERDES"),
							Content=Lokalizacio.Instance.GetUIString("JEGYZEK_LEZARAS_MEGEROSITES"),
							OkButtonContent=Lokalizacio.Instance.GetUIString("IGEN"),
							Closed = (object s, WindowClosedEventArgs args) =>
							{
								// Anything but an explicit yes, including closing the dialog,
								// counts as cancel.
								canel = !args.DialogResult.HasValue || !args.DialogResult.Value;
							}
						};

						MainWindow.Confirm(dp);
						if (canel)
						{
							_jegyzekZarasLock.release();
							return;
						}

						var beallitasokMgr = new BeallitasokManager();

						// The informational email goes out before Lezar, using the item list as it
						// was loaded.
						TajekoztatoEmailKuldes(beallitasokMgr);

						// Lezar may throw Feladojegyzek.JegyzekZarasException. The catch below
						// then releases the still-held lock and shows the exception's message key.
						feladoJegyzek.Lezar();

						// Lock eldobása
						_jegyzekZarasLock.release();

						// The lock is already released here, so the address-email sending and the
						// printing below run without it.
						var oCimiratManager = new CimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc)) { Kuldemenyek = Kuldemenyek };
						oCimiratManager.EmailKuldes(feladoJegyzek);

						// Each printout runs only when at least one item is not inverz. With a
						// configured copy count of 0 the user is asked first; otherwise it prints
						// without asking.
						if (Kuldemenyek.Any(k => !k.IsInverz))
						{
							if (App.Current.AutomatikusNyomtatasFeladasOsszesitoPeldany() == 0)
							{
								MainWindow.Confirm(new DialogParameters
								{
									Header=Lokalizacio.Instance.GetUIString("KERDES"),
									Content=Lokalizacio.Instance.GetUIString("JEGYZEK_OSSZESITO_NYOMTATAS_KERDES"),
									OkButtonContent=Lokalizacio.Instance.GetUIString("IGEN"),
									CancelButtonContent=Lokalizacio.Instance.GetUIString("NEM"),
									Closed = (s, args) =>
									{
										if (args.DialogResult.HasValue)
										{
											if (args.DialogResult.Value)
											{
												OsszesitoJegyzekNyomtatasa();
											}
										}
									}
								});
							}
							else
							{
								OsszesitoJegyzekNyomtatasa();
							}
						}

						if (Kuldemenyek.Any(k => !k.IsInverz))
						{
							if (App.Current.AutomatikusNyomtatasJegyzekPeldany() == 0)
							{
								MainWindow.Confirm(new DialogParameters
								{
									Header = Lokalizacio.Instance.GetUIString("KERDES"),
									Content = Lokalizacio.Instance.GetUIString("JEGYZEK_NYOMTATAS_KERDES"),
									OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
									CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
									Closed = (s, args) =>
									{
										if (args.DialogResult.HasValue)
										{
											if (args.DialogResult.Value)
											{
												JegyzekNyomtatasa();
											}
										}
									}
								});
							}
							else
							{
								JegyzekNyomtatasa();
							}
						}

						// The Raklapos printout also needs a matching item: not inverz, with
						// KezbHely "RA" or K_EKE or K_EXT.
						if (Kuldemenyek.Any(k => !k.IsInverz && (k.KezbHely == "RA" || k.Kulonszolgaltatasok.Contains("K_EKE") || k.Kulonszolgaltatasok.Contains("K_EXT"))))
						{
							if (App.Current.AutomatikusNyomtatasRaklaposPeldany() == 0)
							{
								MainWindow.Confirm(new DialogParameters
								{
									Header=Lokalizacio.Instance.GetUIString("KERDES"),
									Content=Lokalizacio.Instance.GetUIString("JEGYZEK_EXTRA_NYOMTATAS_KERDES"),
									OkButtonContent=Lokalizacio.Instance.GetUIString("IGEN"),
									CancelButtonContent=Lokalizacio.Instance.GetUIString("NEM"),
									Closed = (s, args) =>
									{
										if (args.DialogResult.HasValue)
										{
											if (args.DialogResult.Value)
											{
												RaklaposJegyzekNyomtatasa();
											}
										}
									}
								});
							}
							else
							{
								RaklaposJegyzekNyomtatasa();
							}
						}

						// Completed and Canceled both lead to JegyzekZarasCompletedRequested, so
						// listeners learn that closing has finished either way. WizardRequested is
						// passed on as EfjVarazsloRequested.
						var efjGenerator = new Cimiratkitolto.Logic.Efj.Generator(feladoJegyzek);
						efjGenerator.WizardRequested += new EventHandler<Cimiratkitolto.Logic.Efj.WizardRequestedEventArgs>(efjGenerator_WizardRequested);
						efjGenerator.Completed += new EventHandler(efjGenerator_Completed);
						efjGenerator.Canceled += new EventHandler(efjGenerator_Completed);
						efjGenerator.Start();

						//Ha van beállítva automata mentés akkor végrehajtjuk
						if (mAlapbeallitasok.AutoJegyzekExport && !String.IsNullOrEmpty(mAlapbeallitasok.AutoJegyzekExportMappa))
						{
							// The file type comes from the extension of the configured path,
							// compared without regard to case. ".xls" is tested before ".xlsx",
							// but "a.xlsx" does not end in ".xls", so each type is found
							// correctly. Any other ending gives UNKNOW.
							GlobalStatic.KivalaszthatoTipus allomanyTipus = GlobalStatic.KivalaszthatoTipus.XLS;

							if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xls", true, CultureInfo.InvariantCulture))
								allomanyTipus = GlobalStatic.KivalaszthatoTipus.XLS;
							else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xlsx", true, CultureInfo.InvariantCulture))
								allomanyTipus = GlobalStatic.KivalaszthatoTipus.XLSX;
							else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xml", true, CultureInfo.InvariantCulture))
								allomanyTipus = GlobalStatic.KivalaszthatoTipus.XML;
							else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".csv", true, CultureInfo.InvariantCulture))
								allomanyTipus = GlobalStatic.KivalaszthatoTipus.CSV;
							else
								allomanyTipus = GlobalStatic.KivalaszthatoTipus.UNKNOW;


							var filename = mAlapbeallitasok.AutoJegyzekExportMappa;
							var autoFilenamePart = feladoJegyzek.Megallapodas.Azonosito + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss");
							// Every "[auto]" in the path becomes the agreement's Azonosito, an
							// underscore and the current time in yyyyMMdd_HHmmss format.
							filename = filename.Replace("[auto]", autoFilenamePart);

							// The returned exception is not inspected here.
							KuldemenyekMentese(allomanyTipus, filename);
						}
					}
					else
					{
						ShowErrorWindow(Lokalizacio.Instance.GetUIString("NINCS_KINYOMTATVA_AZ_OSSZES_CIMIRAT"));
					}
				}
				catch (Exception e)
				{
					//Ha nincs elengedve elengedjük
					if (_jegyzekZarasLock.isLocked())
					{
						_jegyzekZarasLock.release();
					}

					// Only JegyzekZarasException becomes a message, with its Message used as a
					// localization key. Any other exception is thrown on after the lock has been
					// released.
					if (e is Feladojegyzek.JegyzekZarasException)
					{
						ShowErrorWindow(Lokalizacio.Instance.GetUIString(e.Message));
					}
					else throw e;
				}
			}
		}

		/// <summary>
		/// Follows JegyzekLezarasExecute step by step, but saves the three forms as PDF files
		/// instead of printing or asking, and asks for a folder after the jegyzek is closed.
		/// </summary>
		void JegyzekLezarasPDFExecute()
		{
			if (!isReadOnly)
			{
				try
				{
					if (mAlapbeallitasok.TobbFelhasznalosUzemmod && !LoadKuldemenyek())
					{
						return;
					}

					if (feladoJegyzek.IsLezarhato())
					{
						//Ha nem sikerült megszerezni akkor visszatérünk
						if (!App.Current.TryAquireLock(_jegyzekZarasLock))
						{
							return;
						}
						bool canel = false;
						MainWindow.Confirm(new DialogParameters
						{
							Header=Lokalizacio.Instance.GetUIString("KERDES"),
							Content=Lokalizacio.Instance.GetUIString("JEGYZEK_LEZARAS_MEGEROSITES"),
							OkButtonContent=Lokalizacio.Instance.GetUIString("IGEN"),
							Closed = (s, args) =>
							{
								canel = !args.DialogResult.HasValue || !args.DialogResult.Value;
							}
						});
						if (canel)
						{
							_jegyzekZarasLock.release();
							return;
						}

						var beallitasokMgr = new BeallitasokManager();
						TajekoztatoEmailKuldes(beallitasokMgr);

						feladoJegyzek.Lezar();

						// Lock eldobása
						_jegyzekZarasLock.release();

						var oCimiratManager = new CimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc)) { Kuldemenyek = Kuldemenyek };
						oCimiratManager.EmailKuldes(feladoJegyzek);

						// Stays empty when the folder dialog is not confirmed. Each form then
						// falls back to its default path under C:\Jegyzékzárás.
						String selectedPath = String.Empty;

						{
							string savePath;
							using (var repo = new UnitOfWorkLocalDb())
							{
								// The last folder used is stored under LEZARAS_PDF_MENTESIUTVONAL.
								// It is preselected in the dialog and updated only when a
								// different, non-empty folder is chosen.
								savePath = repo.Beallitasok.GetErtek<string>("LEZARAS_PDF_MENTESIUTVONAL", string.Empty);
								var folderDlg = new System.Windows.Forms.FolderBrowserDialog();
								folderDlg.Description = Lokalizacio.Instance.GetUIString("CEL_MAPPA");
								folderDlg.SelectedPath = savePath;
								App.Current.SharedDialogService.ShowFolderDialog(folderDlg,
									(dlg, res) =>
									{
										if (res == System.Windows.Forms.DialogResult.OK)
										{
											selectedPath = dlg.SelectedPath;
										}
									});

								if (!String.IsNullOrEmpty(selectedPath) && !savePath.Equals(selectedPath))
								{
									repo.Beallitasok.InsertOrUpdate("LEZARAS_PDF_MENTESIUTVONAL", selectedPath);
									repo.Commit();
								}
							}
						}

						// One timestamp is shared by all three files, so they land in the same
						// subfolder of the chosen folder.
						DateTime now = DateTime.Now;

						if (Kuldemenyek.Any(k => !k.IsInverz))
						{
							// Paths look like <folder>\<yyyyMMdd_HHmmss>\Összesítő_<Id>.pdf, where
							// the timestamp is the current time and not the jegyzek opening time
							// used by the defaults.
							OsszesitoJegyzekNyomtatasa(true, String.IsNullOrEmpty(selectedPath) ? null : String.Format("{0}\\{1}\\Összesítő_{2}.pdf", selectedPath, now.ToString("yyyyMMdd_HHmmss"), feladoJegyzek.Id));
						}

						if (Kuldemenyek.Any(k => !k.IsInverz))
						{
							JegyzekNyomtatasa(true, String.IsNullOrEmpty(selectedPath) ? null : String.Format("{0}\\{1}\\Jegyzék_{2}.pdf", selectedPath, now.ToString("yyyyMMdd_HHmmss"), feladoJegyzek.Id));
						}

						if (Kuldemenyek.Any(k => !k.IsInverz && (k.KezbHely == "RA" || k.Kulonszolgaltatasok.Contains("K_EKE") || k.Kulonszolgaltatasok.Contains("K_EXT"))))
						{
							RaklaposJegyzekNyomtatasa(true, String.IsNullOrEmpty(selectedPath) ? null : String.Format("{0}\\{1}\\Raklapos_{2}.pdf", selectedPath, now.ToString("yyyyMMdd_HHmmss"), feladoJegyzek.Id));
						}

						var efjGenerator = new Cimiratkitolto.Logic.Efj.Generator(feladoJegyzek);
						efjGenerator.WizardRequested += new EventHandler<Cimiratkitolto.Logic.Efj.WizardRequestedEventArgs>(efjGenerator_WizardRequested);
						efjGenerator.Completed += new EventHandler(efjGenerator_Completed);
						efjGenerator.Canceled += new EventHandler(efjGenerator_Completed);
						efjGenerator.Start();

						//Ha van beállítva automata mentés akkor végrehajtjuk
						if (mAlapbeallitasok.AutoJegyzekExport && !String.IsNullOrEmpty(mAlapbeallitasok.AutoJegyzekExportMappa))
						{
							GlobalStatic.KivalaszthatoTipus allomanyTipus = GlobalStatic.KivalaszthatoTipus.XLS;

							if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xls", true, CultureInfo.InvariantCulture))
								allomanyTipus = GlobalStatic.KivalaszthatoTipus.XLS;
							else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xlsx", true, CultureInfo.InvariantCulture))
								allomanyTipus = GlobalStatic.KivalaszthatoTipus.XLSX;
							else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xml", true, CultureInfo.InvariantCulture))
								allomanyTipus = GlobalStatic.KivalaszthatoTipus.XML;
							else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".csv", true, CultureInfo.InvariantCulture))
								allomanyTipus = GlobalStatic.KivalaszthatoTipus.CSV;
							else
								allomanyTipus = GlobalStatic.KivalaszthatoTipus.UNKNOW;


							var filename = mAlapbeallitasok.AutoJegyzekExportMappa;
							var autoFilenamePart = feladoJegyzek.Megallapodas.Azonosito + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss");
							filename = filename.Replace("[auto]", autoFilenamePart);

							KuldemenyekMentese(allomanyTipus, filename);
						}
					}
					else
					{
						ShowErrorWindow(Lokalizacio.Instance.GetUIString("NINCS_KINYOMTATVA_AZ_OSSZES_CIMIRAT"));
					}
				}
				catch (Exception e)
				{
					//Ha nincs elengedve elengedjük
					if (_jegyzekZarasLock.isLocked())
					{
						_jegyzekZarasLock.release();
					}

					if (e is Feladojegyzek.JegyzekZarasException)
					{
						ShowErrorWindow(Lokalizacio.Instance.GetUIString(e.Message));
					}
					else throw e;
				}
			}
		}

		/// <summary>
		/// Passes message through GetUIString as a key and shows it under the HIBA header.
		/// </summary>
		private void ShowErrorWindow(string message)
		{
			MainWindow.Alert(new DialogParameters
			{
				Header=Lokalizacio.Instance.GetUIString("HIBA"),
				Content=Lokalizacio.Instance.GetUIString(message)
			});
		}

		/// <summary>
		/// Sends only while the setting's Aktiv flag is on, and uses a copy of the current item
		/// list.
		/// </summary>
		private void TajekoztatoEmailKuldes(BeallitasokManager beallitasokMgr)
		{
			if (beallitasokMgr.GetTajekoztatoEmailBeallitas().Aktiv)
			{
				new TajekoztatoEmail(Kuldemenyek.ToList(), App.Current.EmailManager).EmailKuldes();
			}
		}

		/// <summary>
		/// Handles both Completed and Canceled from the EFJ generator.
		/// </summary>
		private void efjGenerator_Completed(object sender, EventArgs e)
		{
			OnJegyzekZarasCompletedRequested();
		}

		/// <summary>
		/// Passes the sender's generator to EfjVarazsloRequested; the cast gives null if it is
		/// another type.
		/// </summary>
		private void efjGenerator_WizardRequested(object sender, Cimiratkitolto.Logic.Efj.WizardRequestedEventArgs e)
		{
			OnEfjVarazsloRequested(e.Generator as Cimiratkitolto.Logic.Efj.Generator);
		}

		public event EventHandler<Cimiratkitolto.Logic.Efj.WizardRequestedEventArgs> EfjVarazsloRequested;

		private void OnEfjVarazsloRequested(Cimiratkitolto.Logic.Efj.Generator gen)
		{
			if (this.EfjVarazsloRequested != null)
			{
				this.EfjVarazsloRequested(this, new Cimiratkitolto.Logic.Efj.WizardRequestedEventArgs(gen));
			}
		}

		/// <summary>
		/// Always true. The read-only guard sits inside both execute methods.
		/// </summary>
		bool JegyzekLezarasCanExecute()
		{
			return true;
		}
		#endregion

		#region JegyzekZarasCompletedRequested

		/// <summary>
		/// Raised once per close, when the EFJ generator completes or is canceled.
		/// </summary>
		public event EventHandler JegyzekZarasCompletedRequested;

		private void OnJegyzekZarasCompletedRequested()
		{
			if (this.JegyzekZarasCompletedRequested != null)
			{
				this.JegyzekZarasCompletedRequested(this, EventArgs.Empty);
			}
		}

		#endregion

		#region RefreshCommand

		private RelayCommand refreshCommand;
		public RelayCommand RefreshCommand
		{
			get
			{
				if (refreshCommand == null)
					refreshCommand = new RelayCommand(Refresh);
				return refreshCommand;
			}
		}

		/// <summary>
		/// Raises PropertyChanged on every set, even when the value does not change.
		/// </summary>
		public bool RefreshEnabled
		{
			get { return refreshEnabled; }
			set
			{
				refreshEnabled = value;
				OnPropertyChanged("RefreshEnabled");
			}
		}

		/// <summary>
		/// Manual refresh uses the full load, including the multi-user comparison and selection
		/// restore, and ignores the result.
		/// </summary>
		private void Refresh()
		{
			LoadKuldemenyek();
		}

		#endregion

		#region ExitRequested

		public event EventHandler ExitRequested;

		protected void OnExitRequested()
		{
			if ((this.ExitRequested != null))
			{
				this.ExitRequested(this, EventArgs.Empty);
			}
		}
		#endregion

		#region SelectionChangeRequested

		public event EventHandler<SelectionChangeRequestedEventArgs> SelectionChangeRequested;

		/// <summary>
		/// Immutable request for the view. KezdoSorszam and ZaroSorszam give a range, and
		/// Kuldemenyek optionally names the list or items to select.
		/// </summary>
		public class SelectionChangeRequestedEventArgs : System.EventArgs
		{
			private readonly CsoportosKijelolesMode _mode;
			private readonly int _kezdo;
			private readonly int _zaro;
			private readonly IList<Kuldemeny> _kuldemenyek;

			public SelectionChangeRequestedEventArgs(CsoportosKijelolesMode mode, int kezdoSorszam, int zaroSorszam, IList<Kuldemeny> kuldemenyek = null)
			{
				_mode = mode;
				_kezdo = kezdoSorszam;
				_zaro = zaroSorszam;
				// A null list leaves the field null, so handlers must accept a missing
				// Kuldemenyek.
				if (kuldemenyek != null)
					_kuldemenyek = kuldemenyek;
			}

			public CsoportosKijelolesMode Mode { get { return _mode; } }

			public int KezdoSorszam { get { return _kezdo; } }
			public IList<Kuldemeny> Kuldemenyek { get { return _kuldemenyek; } }
			public int ZaroSorszam { get { return _zaro; } }
		}

		/// <summary>
		/// Standard WPF WeakEventManager for SelectionChangeRequested. Listeners are held weakly,
		/// so a subscribed view can still be garbage-collected.
		/// </summary>
		public class SelectionChangeRequestedEventManager : WeakEventManager
		{
			/// <summary>
			/// Gets the one manager registered for this type, creating and registering it on first
			/// use.
			/// </summary>
			static SelectionChangeRequestedEventManager Current
			{
				get
				{
					Type managerType = typeof(SelectionChangeRequestedEventManager);

					SelectionChangeRequestedEventManager manager =
						(SelectionChangeRequestedEventManager)GetCurrentManager(managerType);
					if (manager == null)
					{
						manager = new SelectionChangeRequestedEventManager();
						SetCurrentManager(managerType, manager);
					}
					return manager;
				}
			}

			public static void AddListener(
				object source, System.Windows.IWeakEventListener listener)
			{
				Current.ProtectedAddListener(source, listener);
			}

			public static void RemoveListener(
				object source, System.Windows.IWeakEventListener listener)
			{
				Current.ProtectedRemoveListener(source, listener);
			}

			/// <summary>
			/// The manager subscribes its own handler to the view model and hands each event to the
			/// registered weak listeners through DeliverEvent.
			/// </summary>
			protected override void StartListening(object source)
			{
				KuldemenyListaViewModel vm = (KuldemenyListaViewModel)source;
				vm.SelectionChangeRequested +=
					new EventHandler<SelectionChangeRequestedEventArgs>(
						vm_SelectionChangeRequested);
			}

			protected override void StopListening(object source)
			{
				KuldemenyListaViewModel vm = (KuldemenyListaViewModel)source;
				vm.SelectionChangeRequested -=
					new EventHandler<SelectionChangeRequestedEventArgs>(
						vm_SelectionChangeRequested);
			}

			void vm_SelectionChangeRequested(object sender, SelectionChangeRequestedEventArgs e)
			{
				DeliverEvent(sender, e);
			}
		}

		/// <summary>
		/// Raised with no effect when nobody listens. Sorszam values default to 0 and the list to
		/// null.
		/// </summary>
		protected void OnSelectionChangeRequested(CsoportosKijelolesMode mode, int kezdoSorszam = 0, int zaroSorszam = 0, IList<Kuldemeny> kuldemenyek = null)
		{
			if (this.SelectionChangeRequested != null)
			{
				SelectionChangeRequested(this, new SelectionChangeRequestedEventArgs(mode, kezdoSorszam, zaroSorszam, kuldemenyek));
			}
		}
		#endregion

		#region SelectedItemsRequested

		public event EventHandler<SelectedItemsRequestedEventArgs> SelectedItemsRequested;

		protected void OnSelectedItemsRequested(SelectedItemsRequestedEventArgs e)
		{
			if (this.SelectedItemsRequested != null)
			{
				SelectedItemsRequested(this, e);
			}
		}

		/// <summary>
		/// The view answers by adding its selected items to SelectedItems. The setter is private,
		/// so handlers fill the existing list instead of replacing it.
		/// </summary>
		public class SelectedItemsRequestedEventArgs : System.EventArgs
		{
			public SelectedItemsRequestedEventArgs()
			{
				// Starts as an empty list so GetSelectedItems has a non-null result even when no
				// handler is attached.
				this.SelectedItems = new List<Kuldemeny>();
			}

			public IList<Kuldemeny> SelectedItems { get; private set; }
		}

		/// <summary>
		/// Same weak-event pattern as SelectionChangeRequestedEventManager, for
		/// SelectedItemsRequested.
		/// </summary>
		public class SelectedItemsRequestedEventManager : WeakEventManager
		{

			static SelectedItemsRequestedEventManager Current
			{
				get
				{
					Type managerType = typeof(SelectedItemsRequestedEventManager);

					SelectedItemsRequestedEventManager manager =
						(SelectedItemsRequestedEventManager)GetCurrentManager(managerType);
					if (manager == null)
					{
						manager = new SelectedItemsRequestedEventManager();
						SetCurrentManager(managerType, manager);
					}
					return manager;
				}
			}

			public static void AddListener(
				object source, System.Windows.IWeakEventListener listener)
			{
				Current.ProtectedAddListener(source, listener);
			}

			public static void RemoveListener(
				object source, System.Windows.IWeakEventListener listener)
			{
				Current.ProtectedRemoveListener(source, listener);
			}

			protected override void StartListening(object source)
			{
				KuldemenyListaViewModel vm = (KuldemenyListaViewModel)source;
				vm.SelectedItemsRequested +=
					new EventHandler<SelectedItemsRequestedEventArgs>(
						vm_SelectedItemsRequested);
			}

			protected override void StopListening(object source)
			{
				KuldemenyListaViewModel vm = (KuldemenyListaViewModel)source;
				vm.SelectedItemsRequested -=
					new EventHandler<SelectedItemsRequestedEventArgs>(
						vm_SelectedItemsRequested);
			}

			void vm_SelectedItemsRequested(object sender, SelectedItemsRequestedEventArgs e)
			{
				DeliverEvent(sender, e);
			}
		}
		#endregion

		#region ExportImportRequested

		public event EventHandler<KuldemenyListaEventArgs> ExportImportRequested;

		/// <summary>
		/// The flag is true for export and false for import; the current jegyzek is attached too.
		/// </summary>
		protected void OnExportImportRequested(IList<Kuldemeny> kuldemenyek, bool exportImport)
		{
			if (this.ExportImportRequested != null)
			{
				ExportImportRequested(this, new KuldemenyListaEventArgs(kuldemenyek, FeladoJegyzek, exportImport));
			}
		}

		public class KuldemenyListaEventArgs : EventArgs
		{
			public KuldemenyListaEventArgs(IList<Kuldemeny> kuldemenyek, Feladojegyzek feladojegyzek, bool exportImport)
			{
				this.FeladoJegyzek = feladojegyzek;
				this.Kuldemenyek = kuldemenyek;
				this.ExportImport = exportImport;
			}

			public IList<Kuldemeny> Kuldemenyek { get; private set; }
			public Feladojegyzek FeladoJegyzek { get; private set; }
			public bool ExportImport { get; private set; }
		}
		#endregion

		Cimiratkitolto.Logic.BeallitasokManager _mBeallitasokManager;
		/// <summary>
		/// Created on first use and then reused by the three cached settings properties below.
		/// </summary>
		Cimiratkitolto.Logic.BeallitasokManager mBeallitasokManager
		{
			get
			{
				if (_mBeallitasokManager == null)
				{
					_mBeallitasokManager = new Cimiratkitolto.Logic.BeallitasokManager();
				}
				return _mBeallitasokManager;
			}
		}

		Cimiratkitolto.Model.CimiratNyomtatasBeallitas _mNyomtatasiBeallitasok;
		/// <summary>
		/// Loaded once per view model, so settings changed later are not seen by this instance.
		/// </summary>
		Cimiratkitolto.Model.CimiratNyomtatasBeallitas mNyomtatasiBeallitasok
		{
			get
			{
				if (_mNyomtatasiBeallitasok == null)
				{
					_mNyomtatasiBeallitasok = mBeallitasokManager.GetCimiratNyomtatasBeallitas();
				}
				return _mNyomtatasiBeallitasok;
			}
		}


		Cimiratkitolto.Model.Alapbeallitasok _mAlapbeallitasok;
		/// <summary>
		/// Read once and cached. Every TobbFelhasznalosUzemmod and AutoJegyzekExport check in this
		/// class uses this copy.
		/// </summary>
		Cimiratkitolto.Model.Alapbeallitasok mAlapbeallitasok
		{
			get
			{
				if (_mAlapbeallitasok == null)
				{
					_mAlapbeallitasok = mBeallitasokManager.GetAlapbeallitasok();
				}
				return _mAlapbeallitasok;
			}
		}


		Cimiratkitolto.Model.CimiratNyomtatasBeallitas _mCimiratNyomtatasBeallitas;
		/// <summary>
		/// Cached like the other settings. Its bAutomatikusNyomtatas and bAutomatikusNyomtatasBCR
		/// flags drive the two automatic print paths.
		/// </summary>
		Cimiratkitolto.Model.CimiratNyomtatasBeallitas mCimiratNyomtatasBeallitas
		{
			get
			{
				if (_mCimiratNyomtatasBeallitas == null)
				{
					_mCimiratNyomtatasBeallitas = mBeallitasokManager.GetCimiratNyomtatasBeallitas();
				}
				return _mCimiratNyomtatasBeallitas;
			}
		}

		/// <summary>
		/// Reference lists loaded once on first use and kept for the life of the view model.
		/// </summary>
		private IList<ClsStr1.sclsKulonSzolg> listKulonSzolg;
		private IList<ClsStr1.sclsSzolgFelt> listSzolgFelt;

		/// <summary>
		/// Returns false only when a weight limit applies and Tomeg exceeds it. A missing list, no
		/// matching entry or no matching slot all give true.
		/// </summary>
		private bool IsKulonszolgValaszthatoByTomeg(String sKulonszolg, String sKezbMod, String sSzolgCsopKod, decimal dTomeg)
		{
			var result = true;

			// The delivery code is prefixed with "KEZ" before comparing it with the sFKod slots.
			// For example, HA becomes KEZHA.
			sKezbMod = "KEZ" + sKezbMod;

			if (this.listSzolgFelt == null)
			{
				var torzsadatRepo = new UnitOfWorkLocalDb().TorzsadatRepo;
				this.listSzolgFelt = torzsadatRepo.ListSclsSzolgFelt();
			}

			if (this.listSzolgFelt != null)
			{
				// Only the first entry with the given service, the given group code and sRelacio
				// "B" is used.
				var szolgFelt = this.listSzolgFelt.FirstOrDefault(o => o.sSzolg == sKulonszolg && o.sSzolgCsopKod == sSzolgCsopKod && o.sRelacio == "B");

				if (szolgFelt != null)
				{
					// The slots are tried in order 1 to 5, and only the first slot whose code
					// matches is tested. For example, with sFKod2 = KEZHA and dFS2 = 20, a Tomeg
					// of 25 gives false, while 20 gives true because the limit must be strictly
					// smaller. A limit of 0 means no limit.
					if (!String.IsNullOrEmpty(szolgFelt.sFKod1) && szolgFelt.sFKod1 == sKezbMod)
					{
						if (szolgFelt.dFS1 > 0 && szolgFelt.dFS1 < dTomeg)
						{
							result = false;
						}
					}
					else if (!String.IsNullOrEmpty(szolgFelt.sFKod2) && szolgFelt.sFKod2 == sKezbMod)
					{
						if (szolgFelt.dFS2 > 0 && szolgFelt.dFS2 < dTomeg)
						{
							result = false;
						}
					}
					else if (!String.IsNullOrEmpty(szolgFelt.sFKod3) && szolgFelt.sFKod3 == sKezbMod)
					{
						if (szolgFelt.dFS3 > 0 && szolgFelt.dFS3 < dTomeg)
						{
							result = false;
						}
					}
					else if (!String.IsNullOrEmpty(szolgFelt.sFKod4) && szolgFelt.sFKod4 == sKezbMod)
					{
						if (szolgFelt.dFS4 > 0 && szolgFelt.dFS4 < dTomeg)
						{
							result = false;
						}
					}
					else if (!String.IsNullOrEmpty(szolgFelt.sFKod5) && szolgFelt.sFKod5 == sKezbMod)
					{
						if (szolgFelt.dFS5 > 0 && szolgFelt.dFS5 < dTomeg)
						{
							result = false;
						}
					}
				}
			}

			return result;
		}

		/// <summary>
		/// Returns false when any already chosen service appears in the comma-separated
		/// sKizartKSzolgok of the requested one. For example, an exclusion list "X,Y" and a chosen
		/// list containing Y give false. An unknown service or an empty exclusion list gives true.
		/// </summary>
		private bool IsKulonszolgValaszthato(String sKulonszolg, List<string> listValasztottKulonszolgok)
		{
			var result = true;

			if (this.listKulonSzolg == null)
			{
				var alapadatok = new UnitOfWorkGlobalDb().Alapadatok;
				this.listKulonSzolg = alapadatok.ListsclsKulonSzolg();
			}

			if (this.listKulonSzolg != null)
			{
				var kulonSzolg = this.listKulonSzolg.FirstOrDefault(o => o.sKSzolgId == sKulonszolg);

				if (kulonSzolg != null && !String.IsNullOrEmpty(kulonSzolg.sKizartKSzolgok))
				{
					// Split does not trim, so each entry must match the chosen code exactly,
					// including any spaces.
					var kizartSzolgok = kulonSzolg.sKizartKSzolgok.Split(',').ToList();

					if (listValasztottKulonszolgok != null)
					{
						foreach (var szolg in listValasztottKulonszolgok)
						{
							if (kizartSzolgok.Contains(szolg))
							{
								result = false;
								break;
							}
						}
					}
				}
			}

			return result;
		}

		#region CimiratKuldes

		private RelayCommand cimiratKuldesCommand;

		public RelayCommand CimiratKuldesCommand
		{
			get
			{
				if (cimiratKuldesCommand == null)
				{
					cimiratKuldesCommand = new RelayCommand(CimiratKuldesExecute, CimiratKuldesCanExecute);
				}
				return cimiratKuldesCommand;
			}
		}

		private void CimiratKuldesExecute()
		{

		}

		private bool CimiratKuldesCanExecute()
		{
			return false;
		}

		#endregion
	}
}
