/*
 * Moves closed dispatch ledgers older than a cutoff date from the local database into a per-user
 * archive database, and decides whether an archiving run is due. The constructor reads all
 * settings once, so the archive path, the cutoff and the interval are fixed for the life of the
 * object. ArchivalasInditasa creates the archive file if needed, copies each qualifying ledger
 * with its items into the archive, deletes it locally, then records the run time and commits both
 * units of work. Progress is reported through the ProgressFrissit event, and failures are returned
 * as an exception rather than thrown.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using Cimiratkitolto.DataRepository;
using Cimiratkitolto.DataRepository.Common;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
	public class Archivalas : IDisposable
	{
		readonly Alapbeallitasok _alapBeallitasok;

		readonly BeallitasokManager _beallitasokManager;

		readonly string _archivaAdatbazisUtvonala;

		readonly int _archivalasXNaponta;

		readonly string _hiba;

		readonly DateTime _mDatum;

		DateTime _utolsoArchivalasDatuma;

		public delegate void ProgressFrissitEventHandler(object source, ProgressFrissitEventArgs e);

		public event ProgressFrissitEventHandler ProgressFrissit;

		public Archivalas(string docHiba, string hiba, DateTime? datum = null)
		{
			 _beallitasokManager = new BeallitasokManager();

			 _alapBeallitasok = _beallitasokManager.GetAlapbeallitasok();

			 // The archive file name includes the current user's identifier, so each user archives
			 // into a separate file inside ArchivMappa.
			 _archivaAdatbazisUtvonala = string.Format("{0}\\arch_{1}.dat", _alapBeallitasok.ArchivMappa, FelhasznaloEntity.AktualisFelhasznalo.Azonosito);

			 int regebbiNapok = _alapBeallitasok.ArchivalasXNapnalRegebbiekre;

			 _archivalasXNaponta = _alapBeallitasok.ArchivalasXNaponta;

			 _utolsoArchivalasDatuma = _alapBeallitasok.UtolsoArchivalasIdopontja;

			 // Ledgers closed before this moment are archived; an explicit datum overrides the
			 // setting, otherwise a setting of 30 gives now minus 30 days.
			 _mDatum = datum ?? DateTime.Now.AddDays(-regebbiNapok);

			 _hiba = hiba;
		}

		protected void OnProgressFrissit(int percent)
		{
			 var tempEvent = new ProgressFrissitEventArgs(percent);

			 if (ProgressFrissit != null)
			 {
				 ProgressFrissit(this, tempEvent);
			 }
		}

		/// <summary>
		/// Returns null on success; any failure is logged and wrapped with _hiba in the message, so
		/// callers must check the return value.
		/// </summary>
		public Exception ArchivalasInditasa()
		{
			 Exception toReturn = null;

			 try
			 {
				 OnProgressFrissit(0);

				 if (!File.Exists(_archivaAdatbazisUtvonala))
				 {
					 string directoryPath = Path.GetDirectoryName(_archivaAdatbazisUtvonala);

					 if (!string.IsNullOrWhiteSpace(directoryPath))
					 {
						 if (!Directory.Exists(directoryPath))
						 {
							 Directory.CreateDirectory(directoryPath);
						 }

						 var adatbazisManager = new AdatbazisManager();

						 adatbazisManager.CreateNewArchiveDatabase(_archivaAdatbazisUtvonala);
					 }
					 else
					 {
						 // Thrown inside the try, so it ends up logged and returned like any other
						 // failure.
						 throw new ApplicationException(
							 string.Format(
								 "Archiva adatbázis mappa elérési útonala nem lehet üres!\n\rBeolvasott archiv adatbázis útonala: {0}",
								 _archivaAdatbazisUtvonala));
					 }
				 }

				 using (var archivUoW = new UnitOfWorkLocalDb(_archivaAdatbazisUtvonala))
				 {
					 using (var lokalUoW = new UnitOfWorkLocalDb())
					 {
						 List<FeladojegyzekEntity> feladojegyzekek =
							 lokalUoW.JegyzekRepo.GetJegyzekek(
								 FeladojegyzekAllapot.Lezart).Where(x=> x.Zaras < _mDatum).ToList();

						 // Each pass takes the first remaining ledger and removes it at the end,
						 // so i counts down from the original count to 1 and is what is sent as
						 // progress.
						 for (int i = feladojegyzekek.Count; i > 0; i--)
						 {
							 FeladojegyzekEntity flj = feladojegyzekek.First();

							 // The clone is taken before LoadKuldemenyek, and its item list is
							 // then rebuilt from clones of the freshly loaded items, so the
							 // archived copy shares no item objects with the local one.
							 var entity = (FeladojegyzekEntity) flj.Clone();

							 lokalUoW.JegyzekRepo.LoadKuldemenyek(flj);

							 entity.Kuldemenyek = new List<KuldemenyEntity>();

							 foreach (KuldemenyEntity i1 in flj.Kuldemenyek)
							 {
								 entity.Kuldemenyek.Add((KuldemenyEntity) i1.Clone());
							 }

							 OnProgressFrissit(i);

							 archivUoW.JegyzekRepo.AddJegyzek(entity);

							 lokalUoW.JegyzekRepo.DeleteKuldmenyekFromJegyzek(flj, flj.Kuldemenyek);

							 if ((flj.Szallitmanyok != null) && (flj.Szallitmanyok.Count > 0))
							 {
								 lokalUoW.JegyzekRepo.DeleteSzallitmanyokFromJegyzek(flj, flj.Szallitmanyok);
							 }

							 lokalUoW.JegyzekRepo.DeleteJegyzek(flj);

							 feladojegyzekek.Remove(flj);
						 }

						 // Settings are saved before either commit, so a failed commit still
						 // leaves the new archiving time stored.
						 _alapBeallitasok.UtolsoArchivalasIdopontja = DateTime.Now;

						 _beallitasokManager.SavAlapbeallitasok(_alapBeallitasok);

						 // The archive is committed before the local deletions, so ledgers are
						 // only removed locally after their copies are saved.
						 archivUoW.Commit();

						 lokalUoW.Commit();
					 }
				 }
			 }
			 catch (Exception exc)
			 {
				 Logolas.Instance.Error("Archiválási hiba", exc);
				 
				 toReturn = new Exception(string.Format("{0}! ({1}:{2})", "ARCHIVE_HIBA", _hiba, exc), exc);
			 }

			 return toReturn;
		}

		public bool KellArchivalni()
		{
			 // Compares calendar days only: with an interval of 7, a run on day 1 makes archiving
			 // due from day 8 at any time of day.
			 return (_utolsoArchivalasDatuma.Add(new TimeSpan(_archivalasXNaponta, 0, 0, 0)).Date <= DateTime.Now.Date);
		}

		public void Dispose()
		{
		}
	}
}
