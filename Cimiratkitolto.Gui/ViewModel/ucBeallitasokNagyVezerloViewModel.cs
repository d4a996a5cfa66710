using System;
using Cimiratkitolto.Gui.ViewModel.Beallitasok;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Model;
using System.Windows;
using Telerik.Windows.Controls;
using Cimiratkitolto.Gui.Wizard.Alapbeallitasok;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;
using Cimiratkitolto.DataRepository;
using Telerik.Windows.Documents.Layout;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
	/// <summary>
	/// Nagy vezérlelő ucControl viewmodel osztálya
	/// </summary>
	internal class ucBeallitasokNagyVezerloViewModel : ViewModelBase
	{
		/// <summary>
		/// Created only when setup is not yet complete (state below 3); otherwise it stays null,
		/// and KezdetiBeallitasokLezarult relies on reaching it only from state 2.
		/// </summary>
		private readonly ActionChainItem KezdetiBeallitasAction;
		
		#region Private fields

		private readonly BeallitasokMenuViewModel _menu;

		private ViewModelBase _currentView;
		private bool isNavigatingForward;
		private string sTransition;

		// a kezdő beállításokat fogja bemutatni ha a kezdetibeallitasszukseges értéke 0 vagy -1 akkor a
		// kezdő alapbeállításokra kell kattintani, ha 1 akkor az e-mail beállítások helyére, ha 2 akkor
		// pedig az EFJ-re. ha a értéke 3 akkor pedig a ActionChain-ben adja meg a következő akciót
		int KezdetiBeallitasSzukseges = -1;
		// menük 

		readonly string sAdatbazistorlese = Lokalizacio.Instance.GetUIString("ADATBAZIS_TORLESE_TITLE");
		readonly string sAlapbeallitasok = Lokalizacio.Instance.GetUIString("ALAPBEALLITASOK_KARBANTARTASA");
		readonly string sArchivalas = Lokalizacio.Instance.GetUIString("ARCHIVALAS");
		readonly string sBeallitasok = Lokalizacio.Instance.GetUIString("BEALLITASOK");
		readonly string sCimiratNyomtatas = Lokalizacio.Instance.GetUIString("CIMIRAT_NYOMTATAS_BEALLITASOK");
		string sMasolat = Lokalizacio.Instance.GetUIString("BIZTONSAGI_MASOLAT_KESZITESE");
		readonly string sEFJ = Lokalizacio.Instance.GetUIString("EFJ_KULDES_BEALLITASA");
		readonly string sEmail = Lokalizacio.Instance.GetUIString("EMAIL_KULDES_BEALLITASA");
		readonly string sFigylmezteto = Lokalizacio.Instance.GetUIString("FIGYELMEZTETO_UZENET_BEALLITASA");
		readonly string sJelszo = Lokalizacio.Instance.GetUIString("JELSZO_VALTOZTATAS");
		string sSzeparator = " / ";
		readonly string sTajekoztatoEmail = Lokalizacio.Instance.GetUIString("TAJEKOZTATO_EMAIL_BEALLITASA");
		string sVisszaallitas = Lokalizacio.Instance.GetUIString("VISSZAALLITAS_BIZTONSAGI_MASOLATBOL");

		#endregion

		/// <summary>
		/// Nagy vezérlőgombos ucControl osztály konstruktora
		/// </summary>
		public ucBeallitasokNagyVezerloViewModel()
			: base(false)
		{
			// In design mode nothing is wired up and storage is not read, so _menu and CurrentView
			// remain null.
			if(!DesignMode)
			{
				_menu = new BeallitasokMenuViewModel();
				_menu.SmtpBeallitasSelected += _menu_SmtpBeallitasSelected;
				_menu.FigyUzBeallitasSelected += _menu_FigyUzBeallitasSelected;
				_menu.EfjKuldesBeallitasSelected += _menu_EfjKuldesBeallitasSelected;
				_menu.CimiratNyomtatasBeallitasSelected += _menu_CimiratNyomtatasBeallitasSelected;
				_menu.TajekoztatoEmailBeallitasSelected += _menu_TajekoztatoEmailBeallitasSelected;
				_menu.AlapBeallitasSelected += _menu_AlapBeallitasSelected;
				_menu.DelDBCommandSelected += _menu_AdatbazisTorleseSelected;
				_menu.ArchivalasSelected += _menu_ArchivalasSelected;
				_menu.JelszoSelected += _menu_JelszoSelected;

				// lekérdezzük hogy van-e kezdő beállítás szükséges
				using (BeallitasokManager bm = new BeallitasokManager())
				{
					KezdetiBeallitasSzukseges = bm.GetKezdetiBeallitasok();
				}

				// Setup state read from storage: 0 or -1 means the basic settings are still due, 1
				// e-mail, 2 EFJ, and any other value opens the plain menu.
				if (KezdetiBeallitasSzukseges == 0 || KezdetiBeallitasSzukseges == -1)
				{
					ShowAlapbeallitasok();
				}
				else if(KezdetiBeallitasSzukseges == 1)
				{
					ShowEmail();
				}
				else if(KezdetiBeallitasSzukseges == 2)
				{
					ShowEFJ();
				}
				else
				{
					// No setup pending: the plain menu is set directly in the field, without a
					// property change notice, since the view is still being built.
					App.Current.ActiveTileHeader = sBeallitasok;
					_currentView = _menu;
				}

				// kettő értéknél ez az action ki kell, hogy fusson mielőtt befejezi a beállításokat, mert a készüléket is ellenőrzi
				if(KezdetiBeallitasSzukseges < 3)
				{
					// Registered as an after-login action with 20 as its first argument, so the
					// first-start message runs on login. It stays pending until the EFJ save at
					// state 2 calls finished().
					KezdetiBeallitasAction = new ActionChainItem(KezdetiBeallitasokEventHandler);
					App.Current.AddAfterLoiginAction(20,KezdetiBeallitasAction);
				}
			}
		}

		#region Properties

		/// <summary>
		/// Az aktuálisan megjelenített nézet
		/// </summary>
		public ViewModelBase CurrentView
		{
			get { return _currentView; }
			set
			{
				// Notifies only on a real change, so re-assigning the same view does not re-run
				// the transition.
				if (_currentView != value)
				{
					_currentView = value;
					OnPropertyChanged("CurrentView");
				}
			}
		}

		/// <summary>
		/// Előre navigálás jelzése
		/// </summary>
		public bool IsNavigatingForward
		{
			get { return isNavigatingForward; }
			set
			{
				if (isNavigatingForward != value)
				{
					isNavigatingForward = value;
					OnPropertyChanged("IsNavigatingForward");
				}
			}
		}

		/// <summary>
		/// Az átmenet típusa
		/// </summary>
		public string STransition
		{
			get { return sTransition; }
			set
			{
				if (sTransition != value)
				{
					sTransition = value;
					OnPropertyChanged("STransition");
				}
			}
		}

		#endregion

		#region Eszközök

		/// <summary>
		/// Jelszó beállítás hívása
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void _menu_JelszoSelected(object sender, EventArgs e)
		{
			ucJelszoViewModel av = new ucJelszoViewModel();
			IsNavigatingForward = true;
			// Transition name passed by string to the view, so it must match a transition the view
			// can resolve.
			STransition = "MotionBlurredZoom"; 
			App.Current.ActiveTileHeader =sBeallitasok + sSzeparator + sJelszo;
			CurrentView = av;
			av.BackSelected += vm_BackSelected;
		}

		/// <summary>
		/// Archiválási beállítások hívása
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void _menu_ArchivalasSelected(object sender, EventArgs e)
		{
			ucArchivalasViewModel av = new ucArchivalasViewModel();
			IsNavigatingForward = true;
			STransition = "MotionBlurredZoom";
			App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sArchivalas;
			CurrentView = av;
			av.Visszalepes += vm_BackSelected;
		}

		#endregion

		#region Beállítások

		/// <summary>
		/// Alapbeállítások hívása
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void _menu_AlapBeallitasSelected(object sender, EventArgs e)
		{
			AlapbeallitasokWizardViewModel av = new AlapbeallitasokWizardViewModel();
			IsNavigatingForward = true;
			STransition = "MotionBlurredZoom";
			App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sAlapbeallitasok;
			CurrentView = av;
			// The wizard opened from the menu returns to the menu on both cancel and finish, and
			// never changes the setup state; the setup-time handlers are wired only in
			// ShowAlapbeallitasok.
			av.AlapbeallitasokWizVM.CancelEvent += vm_BackSelected;
			av.AlapbeallitasokWizVM.FinishEvent += vm_BackSelected;
		}

		/// <summary>
		/// Tájékoztató E-mail beállítások hívása
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void _menu_TajekoztatoEmailBeallitasSelected(object sender, EventArgs e)
		{
			// One shared instance is kept for the informative e-mail screen and created on first
			// use, so edits persist between visits.
			ucTajekoztatoEmailBeallitasViewModel tv = ucTajekoztatoEmailBeallitasViewModel.GetInstance(ucTajekoztatoEmailBeallitasViewModel.TajekoztatoBeallitasTipus.Email);
			if (tv == null)
			{
				tv = new ucTajekoztatoEmailBeallitasViewModel(ucTajekoztatoEmailBeallitasViewModel.TajekoztatoBeallitasTipus.Email);
				ucTajekoztatoEmailBeallitasViewModel.SetInstance(tv);
			}

            IsNavigatingForward = true;
            STransition = "MotionBlurredZoom";
            App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sTajekoztatoEmail;
            CurrentView = tv;
			tv.BackSelected += vm_BackSelectedInTajekoztatoEmail;
		}

		/// <summary>
		/// Ha visszalépünk a TajekoztatoEmail beállításokból akkor biztonságból visszatöltjük az email beállítások fülre a régi jó értékeket.
		/// Ha csak visszalépünk és mégsem mentünk el
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void vm_BackSelectedInTajekoztatoEmail(object sender, EventArgs e)
		{
			// Backing out without saving restores the shared instance's earlier values, so unsaved
			// edits do not show up on the next visit.
			ucTajekoztatoEmailBeallitasViewModel.GetInstance(ucTajekoztatoEmailBeallitasViewModel.TajekoztatoBeallitasTipus.Email).Restore();

			IsNavigatingForward = false;
			App.Current.ActiveTileHeader = sBeallitasok;
			CurrentView = _menu;
		}

		/// <summary>
		/// Címirat nyomtatás hívása
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void _menu_CimiratNyomtatasBeallitasSelected(object sender, EventArgs e)
		{
			ucCimiratNyomtatasBeallitasViewModel av = new ucCimiratNyomtatasBeallitasViewModel(this);
			IsNavigatingForward = true;
			STransition = "MotionBlurredZoom";
			App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sCimiratNyomtatas;
			CurrentView = av;
			av.BackSelected += vm_BackSelected;
		}

		/// <summary>
		/// Elektronikus után jelentkezési füzet beállításainak hívása
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void _menu_EfjKuldesBeallitasSelected(object sender, EventArgs e)
		{
			ucEfjKuldesBeallitasViewModel av = new ucEfjKuldesBeallitasViewModel();
            IsNavigatingForward = true;
            STransition = "MotionBlurredZoom";
            App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sEFJ;
            CurrentView = av;
            av.BackSelected += vm_BackSelectedInEFJ;
			av.SaveSelected += vm_SaveSelectedInEFJ;
		}

		/// <summary>
		/// Figyelemeztető üzenetek beállításainak hívása
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void _menu_FigyUzBeallitasSelected(object sender, EventArgs e)
		{
			FigyUzViewModel av = new FigyUzViewModel();
			IsNavigatingForward = true;
			STransition = "MotionBlurredZoom";
			App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sFigylmezteto;
			CurrentView = av;
			av.BackSelected += vm_BackSelected;
        }

		/// <summary>
		/// Adatbázis törlése
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void _menu_AdatbazisTorleseSelected(object sender, EventArgs e)
		{
			ucAdatbazisTorlesViewModel av = new ucAdatbazisTorlesViewModel();
			IsNavigatingForward = true;
			STransition = "MotionBlurredZoom";
			App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sAdatbazistorlese;
			CurrentView = av;
			av.BackSelected += vm_BackSelected;
		}

		/// <summary>
		/// SMTP beállítások hívása
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void _menu_SmtpBeallitasSelected(object sender, EventArgs e)
		{
			ucBeallitasokEmailViewModel av = new ucBeallitasokEmailViewModel();
			IsNavigatingForward = true;
			STransition = "MotionBlurredZoom";
			App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sEmail;
            CurrentView = av;
            av.BackSelected += vm_BackSelectedInEmail;
            av.SaveSelected += vm_SaveSelectedInEmail;
        }

		#endregion

		#region Visszalépés bejelenítő eseményei

		/// <summary>
		/// Eszközoket visszalépő event
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void vm_BackSelected(object sender, EventArgs e)
		{
			IsNavigatingForward = false;
			App.Current.ActiveTileHeader = sBeallitasok;
			CurrentView = _menu;
		}

		/// <summary>
		/// Az alapbeállítások megszakítása esetén kezdeti beállításnál újra az alapbeállításokat mutatja,
		/// egyébként a menüre lép vissza
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void vm_CancelSelectedInAlapbeallitasok(object sender, EventArgs e)
		{
			IsNavigatingForward = false;
			// During setup, cancelling the basic settings wizard opens it again instead of leaving
			// it.
			if (KezdetiBeallitasSzukseges == 0 || KezdetiBeallitasSzukseges == -1)
			{
				ShowAlapbeallitasok();
			}
			else
			{
				App.Current.ActiveTileHeader = sBeallitasok;
				CurrentView = _menu;
			}
		}



		/// <summary>
		/// Az alapbeállítások befejezése esetén kezdeti beállításnál elmenti az állapotot és az e-mail beállításokra lép,
		/// egyébként a menüre lép vissza
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void vm_FinishSelectedInAlapbeallitasok(object sender, EventArgs e)
		{
			IsNavigatingForward = false;
			// Only during first-time setup does finishing the basic settings advance the state to
			// 1 and persist it. This way a restart resumes at the e-mail step.
			if (KezdetiBeallitasSzukseges == 0 || KezdetiBeallitasSzukseges == -1)
			{
				// itt kell o legyen mert a finishbe nem biztos megjelennek a lokalizációk, és a következő kezdő beállítások lokalizált
				// felderdítése során fix értékek jelennek meg
				KezdetiBeallitasSzukseges = 1;
				using (BeallitasokManager bm = new BeallitasokManager())
				{
					bm.SaveKezdetiBeallitasok(KezdetiBeallitasSzukseges);
				}
				ShowEmail();
			}
			else
			{
				App.Current.ActiveTileHeader = sBeallitasok;
				CurrentView = _menu;
			}
		}

		/// <summary>
		/// Az E-mail beállításokból való visszatérésnél ha kezdő beállítás volt akkor az alapbeállításokra kell ugrani, ha 
		/// viszont nem akkor a fő menüre
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void vm_BackSelectedInEmail(object sender, EventArgs e)
		{
			IsNavigatingForward = false;
			// Back from e-mail during setup re-opens the screen for the current state, so the user
			// cannot leave the required steps for the menu.
			if (KezdetiBeallitasSzukseges == 0 || KezdetiBeallitasSzukseges == -1)
			{
				ShowAlapbeallitasok();
			}
			else if (KezdetiBeallitasSzukseges == 1)
			{
				ShowEmail();
			}
			else if (KezdetiBeallitasSzukseges == 2)
			{
				ShowEFJ();
			}
			else
			{
				App.Current.ActiveTileHeader = sBeallitasok;
				CurrentView = _menu;
			}
		}

		/// <summary>
		/// Az e-mail beállítások elmentése után lezárja azt, és meghívja a következő felugrást
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void vm_SaveSelectedInEmail(object sender, EventArgs e)
		{
			IsNavigatingForward = false;
			// Only state 1 advances to 2 on save. Outside first-time setup, saving e-mail settings
			// just returns to the menu.
			if (KezdetiBeallitasSzukseges == 1)
			{
				KezdetiBeallitasSzukseges = 2;
				using (BeallitasokManager bm = new BeallitasokManager())
				{
					bm.SaveKezdetiBeallitasok(KezdetiBeallitasSzukseges);
				}
				ShowEFJ();
			}
			else
			{
				App.Current.ActiveTileHeader = sBeallitasok;
				CurrentView = _menu;
			}
		}

		/// <summary>
		/// Az EFJ elementése esetén módosítani kell a kezdetibeallitasszukseges értékét, hogy a program tudja hogy nem a kezdeti beállítások vannak
		/// most
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void vm_SaveSelectedInEFJ(object sender, EventArgs e)
		{
			IsNavigatingForward = false;
			// Saving EFJ at state 2 marks setup as done (3), persists it and completes the pending
			// after-login action; in every state the view then returns to the menu.
			if (KezdetiBeallitasSzukseges == 2)
			{
				KezdetiBeallitasSzukseges = 3;
				using (BeallitasokManager bm = new BeallitasokManager())
				{
					bm.SaveKezdetiBeallitasok(KezdetiBeallitasSzukseges);
				}
				KezdetiBeallitasokLezarult();
			}
			App.Current.ActiveTileHeader = sBeallitasok;
			CurrentView = _menu;
		}


		/// <summary>
		/// Az efj-ből való visszalépés esetén attól függően, hogy melyik beállítás volt utoljára amit megadtunk és választottunk,
		/// kell a visszalépés irányát meghatározni
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void vm_BackSelectedInEFJ(object sender, EventArgs e)
		{
			IsNavigatingForward = false;
			// Same routing as back from e-mail: during setup, stepping back re-shows the step the
			// current state points to.
			if (KezdetiBeallitasSzukseges == 0 || KezdetiBeallitasSzukseges == -1)
			{
				ShowAlapbeallitasok();
			}
			else if (KezdetiBeallitasSzukseges == 1)
			{
				ShowEmail();
			}
			else if (KezdetiBeallitasSzukseges == 2)
			{
				ShowEFJ();
			}
			else
			{
				App.Current.ActiveTileHeader = sBeallitasok;
				CurrentView = _menu;
			}
		}

		#endregion

		#region Specifkus hívások

		/// <summary>
		/// Alapbeállítások hívása
		/// </summary>
		private void ShowAlapbeallitasok()
		{
			// Does nothing once the basic step is passed (state 1 or higher), leaving the current
			// view unchanged.
			if (KezdetiBeallitasSzukseges == 0 || KezdetiBeallitasSzukseges == -1)
			{
				AlapbeallitasokWizardViewModel av = new AlapbeallitasokWizardViewModel();
				IsNavigatingForward = true;
				STransition = "MotionBlurredZoom";
				App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sAlapbeallitasok;
				CurrentView = av;
				av.AlapbeallitasokWizVM.CancelEvent += vm_CancelSelectedInAlapbeallitasok;
				av.AlapbeallitasokWizVM.FinishEvent += vm_FinishSelectedInAlapbeallitasok;

			}
		}

		/// <summary>
		/// E-mail beállítás hívása
		/// </summary>
		private void ShowEmail()
		{
			// Falls back to the basic settings wizard while that step is still due, so the steps
			// cannot be taken out of order.
			if (KezdetiBeallitasSzukseges == 0 || KezdetiBeallitasSzukseges == -1)
			{
				AlapbeallitasokWizardViewModel av = new AlapbeallitasokWizardViewModel();
				IsNavigatingForward = true;
				STransition = "MotionBlurredZoom";
				App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sAlapbeallitasok;
				CurrentView = av;
				av.AlapbeallitasokWizVM.CancelEvent += vm_CancelSelectedInAlapbeallitasok;
				av.AlapbeallitasokWizVM.FinishEvent += vm_FinishSelectedInAlapbeallitasok;
			}
			else
			{
				ucBeallitasokEmailViewModel bv = new ucBeallitasokEmailViewModel();
				IsNavigatingForward = true;
				STransition = "MotionBlurredZoom";
				App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sEmail;
				CurrentView = bv;
				bv.BackSelected += vm_BackSelectedInEmail;
				bv.SaveSelected += vm_SaveSelectedInEmail;
			}
		}

		/// <summary>
		/// EFJ hívása
		/// </summary>
		private void ShowEFJ()
		{
			// Shows the earliest step still due: basic settings at 0 or -1, e-mail at 1, and EFJ
			// otherwise.
			if (KezdetiBeallitasSzukseges == 0 || KezdetiBeallitasSzukseges == -1)
			{
				AlapbeallitasokWizardViewModel av = new AlapbeallitasokWizardViewModel();
				IsNavigatingForward = true;
				STransition = "MotionBlurredZoom";
				App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sAlapbeallitasok;
				CurrentView = av;
				av.AlapbeallitasokWizVM.CancelEvent += vm_CancelSelectedInAlapbeallitasok;
				av.AlapbeallitasokWizVM.FinishEvent += vm_FinishSelectedInAlapbeallitasok;
			}
			else if (KezdetiBeallitasSzukseges == 1)
			{
				ucBeallitasokEmailViewModel bv = new ucBeallitasokEmailViewModel();
				IsNavigatingForward = true;
				STransition = "MotionBlurredZoom";
				App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sEmail;
				CurrentView = bv;
				bv.BackSelected += vm_BackSelectedInEmail;
				bv.SaveSelected += vm_SaveSelectedInEmail;
			}
			else
			{
				ucEfjKuldesBeallitasViewModel av = new ucEfjKuldesBeallitasViewModel();
				IsNavigatingForward = true;
				STransition = "MotionBlurredZoom";
				App.Current.ActiveTileHeader = sBeallitasok + sSzeparator + sEFJ;
				CurrentView = av;
				av.BackSelected += vm_BackSelectedInEFJ;
				av.SaveSelected += vm_SaveSelectedInEFJ;
			}
		}

		#endregion

		#region Kezdetibeallitások eventjei

		/// <summary>
		/// A kezdetibeallitások indulásakor, ha a beállítások szükségesek akkor itt kell azokat lekezelni
		/// </summary>
		private void KezdetiBeallitasokEventHandler()
		{
			// info üzenet
			DialogParameters dp = new DialogParameters();
			dp.Content = Lokalizacio.Instance.GetUIString("ELSO_INDITAS");
			// The settings tile is maximized only after the user closes the first-start
			// information dialog.
			App.Current.SharedDialogService.ShowWindow(dp,DialogWindowType.Information, delegate
			{
				// beállítások maximalizálása szükséges
				App.Current.MaximizeTile(App.TileTipusok.Beallitasok,true);
			});
		}

		/// <summary>
		/// Kezdeti beállítások lezárultak
		/// </summary>
		private void KezdetiBeallitasokLezarult()
		{
			KezdetiBeallitasAction.finished();
		}
		#endregion

	}
}
