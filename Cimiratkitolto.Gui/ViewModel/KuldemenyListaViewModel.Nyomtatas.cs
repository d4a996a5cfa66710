using System;
using System.ComponentModel;
using System.Linq;
using Telerik.Windows.Controls;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Cimirat;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui.ViewModel
{
	/// <summary>
	/// The label print and PDF jobs of the domestic list, run on the background workers (the twins of
	/// NemzetkoziKuldemenyListaViewModel's): normal labels go to the A4 label printer, return and
	/// online-shop labels to the A5 one.
	/// </summary>
	partial class KuldemenyListaViewModel
	{
		/// <summary>
		/// Print job on the background thread. UI state and LoadKuldemenyek are marshalled through
		/// the Dispatcher. Any failure is only logged and resets the busy state.
		/// </summary>
		void PrintWorker(object sender, DoWorkEventArgs eventArgs)
		{
			var nyomtatasParameterek = eventArgs.Argument as PrintEventArgs;
			eventArgs.Result = new PrintResultArgs();
			PrintResultArgs parameterek = eventArgs.Result as PrintResultArgs;

			ILock nyomtatasLock = null;

			try
			{
				ElokeszitesNyomtatashoz(nyomtatasParameterek, ref nyomtatasLock);

				var manager = new CimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc)) { Kuldemenyek = nyomtatasParameterek.pKuldemenyek };

				if (manager.IsVanNormalKuldemeny)
				{
					var printerSettings = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.CimiratA4, manager.NyomtatasiBeallitasok, true, 1);
					if (printerSettings == null)
					{
						throw new Exception("Nincsen kiválasztott nyomtató! (Cimirat A4)");
					}
					manager.Nyomtatas(printerSettings, CimiratManager.NyomtatandoCimiratTipus.Normal);
				}
				if (manager.IsVanInverzNetKuldemeny)
				{
					var printerSettings = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.CimiratA5, manager.NyomtatasiBeallitasok, true, 1);
					if (printerSettings == null)
					{
						throw new Exception("Nincsen kiválasztott nyomtató! (Cimirat A5)");
					}
					manager.Nyomtatas(printerSettings, CimiratManager.NyomtatandoCimiratTipus.Inverz, CimiratManager.NyomtatandoCimiratTipus.Netcsomag);
				}

				foreach (Kuldemeny itUpdate in nyomtatasParameterek.pKuldemenyek)
				{
					itUpdate.CimiratStatusz = Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
				}

				App.Current.Dispatcher.Invoke(new Action(() => { NyomtatasElinditva(nyomtatasLock); }));
			}
			catch (Exception e)
			{
				NyomtatasHiba(parameterek, e, "Nyomtatás hiba");
			}
			finally
			{
				LockFeloldas(ref nyomtatasLock);
			}
		}

		/// <summary>
		/// PDF counterpart of PrintWorker. Each run writes the labels into a file named by the
		/// current time in the chosen folder.
		/// </summary>
		void PDFWorker(object sender, DoWorkEventArgs eventArgs)
		{
			var nyomtatasParameterek = eventArgs.Argument as PrintEventArgs;
			eventArgs.Result = new PrintResultArgs();
			PrintResultArgs parameterek = eventArgs.Result as PrintResultArgs;

			ILock nyomtatasLock = null;

			try
			{
				ElokeszitesNyomtatashoz(nyomtatasParameterek, ref nyomtatasLock);

				var pdfManager = new CimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc)) { Kuldemenyek = nyomtatasParameterek.pKuldemenyek };
				pdfManager.PDFKeszites(string.Format("{0}\\{1}.pdf", nyomtatasParameterek.path, DateTime.Now.ToString("yyyyMMdd_HHmmss")),
					CimiratManager.NyomtatandoCimiratTipus.Normal, CimiratManager.NyomtatandoCimiratTipus.Inverz, CimiratManager.NyomtatandoCimiratTipus.Netcsomag);

				foreach (Kuldemeny itUpdate in nyomtatasParameterek.pKuldemenyek)
				{
					itUpdate.CimiratStatusz = Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
				}

				// The selection is cleared after PDF creation, unlike after printing.
				App.Current.Dispatcher.Invoke(new Action(() => { OnSelectionChangeRequested(CsoportosKijelolesMode.Semelyik); }));
				App.Current.Dispatcher.Invoke(new Action(() => { NyomtatasElinditva(nyomtatasLock); }));
			}
			catch (Exception e)
			{
				NyomtatasHiba(parameterek, e, "PDF nyomtatás hiba");
			}
			finally
			{
				LockFeloldas(ref nyomtatasLock);
			}
		}

		/// <summary>
		/// Shows the busy state, takes the print lock if asked, reloads the list in multi-user mode,
		/// stops if an item to print was deleted meanwhile, and swaps each item for the list's own
		/// instance so that the printed status is saved with the list.
		/// </summary>
		void ElokeszitesNyomtatashoz(PrintEventArgs nyomtatasParameterek, ref ILock nyomtatasLock)
		{
			App.Current.Dispatcher.Invoke(new Action(() => { App.Current.IsBusyText = Lokalizacio.Instance.GetUIString("NYOMTATAS_FOLYAMATBAN"); }));
			App.Current.Dispatcher.Invoke(new Action(() => App.Current.IsBusy = true));

			if (nyomtatasParameterek.IsWithLock)
			{
				nyomtatasLock = LockManager.createNyomtatasLock(nyomtatasParameterek.feladoJegyzek.IsLehivasos);

				if (!App.Current.TryAquireLock(nyomtatasLock))
				{
					throw new Exception("Nem sikerült a nyomtatás lock létrehozása!");
				}
			}

			if (nyomtatasParameterek.mAlapbeallitasok.TobbFelhasznalosUzemmod)
			{
				bool bLoadKuldemenyekResult = false;
				App.Current.Dispatcher.Invoke(new Action(() => { bLoadKuldemenyekResult = LoadKuldemenyek(); }));
				if (!bLoadKuldemenyekResult)
				{
					throw new Exception("A küldemények betöltése nem sikerült!");
				}
			}

			if (nyomtatasParameterek.pKuldemenyek.Any(k => Kuldemenyek.FirstOrDefault(kk => kk.Id == k.Id) == null))
			{
				DialogParameters dp = new DialogParameters();
				dp.Content = Lokalizacio.Instance.GetUIString("CONCURR_MARTOROLTEK");
				App.Current.Dispatcher.Invoke(new Action(() => App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, o => { })));
				throw new Exception("Olyan küldemények vannak a listában, melyeket közben már töröltek!");
			}

			for (int i = 0; i < nyomtatasParameterek.pKuldemenyek.Count; ++i)
			{
				var found = nyomtatasParameterek.feladoJegyzek.Kuldemenyek.FirstOrDefault(x => x.Id == nyomtatasParameterek.pKuldemenyek[i].Id);
				if (found != null)
				{
					nyomtatasParameterek.pKuldemenyek[i] = found;
				}
			}
		}

		void NyomtatasHiba(PrintResultArgs parameterek, Exception e, string naplo)
		{
			parameterek.bRes = false;
			parameterek.exRes = e;
			parameterek.sRes = e.Message;

			App.Current.Dispatcher.Invoke(new Action(() => { App.Current.IsBusy = false; }));
			App.Current.Dispatcher.Invoke(new Action(() => { App.Current.IsBusyText = "Betöltés..."; }));
			Logolas.Instance.Error(naplo, e);
		}

		static void LockFeloldas(ref ILock nyomtatasLock)
		{
			if (nyomtatasLock != null)
			{
				try
				{
					if (nyomtatasLock.isLocked()) nyomtatasLock.release();
					nyomtatasLock = null;
				}
				catch (Exception) { }
			}
		}
	}
}
