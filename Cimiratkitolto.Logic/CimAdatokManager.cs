/*
 * Provides one shared, lazily created access point to the global address database. The constructor
 * opens a global unit of work, takes its address repository and registers every street type name
 * with the address parser before any query runs. The public methods pass their arguments straight
 * to the repository and return its result unchanged. Dispose releases the unit of work but leaves
 * the stored instance in place, so later GetInstance calls return the same object.
 */
using System;
using System.Collections.Generic;

using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
	public class CimAdatokManager : IDisposable
	{
		private static readonly object _synchlock = new object();

		private static CimAdatokManager _instance;

		private readonly ICimadatokRepository _cimadatRepo;

		private readonly UnitOfWorkGlobalDb _uow;

		private CimAdatokManager()
		{
			 _uow = new UnitOfWorkGlobalDb();

			 _cimadatRepo = _uow.Cimadatok;

			 FillValaszthatoJellegkodokCimdarabolashoz();
		}

		public void Dispose()
		{
			 _uow.Dispose();
		}

		public static CimAdatokManager GetInstance()
		{
			 // The lock makes concurrent first calls create only one instance.
			 lock (_synchlock)
			 {
				 if (_instance == null)
				 {
					 _instance = new CimAdatokManager();
				 }

				 return _instance;
			 }
		}

		/// <summary>
		/// Feeds the parser each street type name so it can recognise them when splitting an
		/// address.
		/// </summary>
		private void FillValaszthatoJellegkodokCimdarabolashoz()
		{
			 var adatReszelo = AddressParser.getInstance();

			 IList<JellegEntity> kozteruletJellegek = OsszesKozteruletJellegEntity();

			 foreach (JellegEntity jelleg in kozteruletJellegek)
			 {
				 adatReszelo.addKozteruletJellege(jelleg.Nev);
			 }
		}

		public bool IranyitoszamHozTartozoCimTipusLetezik(string iranyitoszam, string telepules, string postanMaradoCim, int cimTipus)
		{
			 bool toReturn = false;

			 toReturn = _cimadatRepo.IranyitoszamHozTartozoCimTipusLetezik(iranyitoszam, telepules, postanMaradoCim, cimTipus);

			 return toReturn;
		}

		/// <summary>
		/// javitottTelepules is whatever corrected settlement name the repository sets.
		/// </summary>
		public bool IranyitoszamEsTelepulesLetezik(string iranyitoszam, string telepules, out string javitottTelepules)
		{
			 bool toReturn = false;

			 toReturn = _cimadatRepo.IranyitoszamEsTelepulesLetezik(iranyitoszam, telepules, out javitottTelepules);

			 return toReturn;
		}

		/// <summary>
		/// Also reports, through the out parameter, the corrected street type name the repository
		/// supplies.
		/// </summary>
		public bool ErvenyesKozteruletJelleg(string kozteruletJelleg, out string javitottKozteruletJelleg)
		{
			 return _cimadatRepo.ErvenyesKozteruletJelleg(kozteruletJelleg, out javitottKozteruletJelleg);
		}

		public bool ErvenyesTelepules(string telepules)
		{
			 return _cimadatRepo.ErvenyesTelepules(telepules);
		}

		public IList<CimadatokEntity> SearchCimmadatokEntity(int cimadatTipus, string iranyitoszam, string telepules)
		{
			 return _cimadatRepo.SearchCimmadatokEntity(cimadatTipus, iranyitoszam, telepules);
		}

		public IList<JellegEntity> OsszesKozteruletJellegEntity()
		{
			 return _cimadatRepo.OsszesKozteruletJellegEntity();
		}

		public IList<KozteruletEntity> SearchKozteruletEntity(string iranyitoszam, string telepules, string kozterulet)
		{
			 return _cimadatRepo.SearchKozteruletEntity(iranyitoszam, telepules, kozterulet);
		}

		public IList<IrszamEntity> SearchIrszamEntity(string iranyitoszam, string telepules, string kezbesitesiMod)
		{
			 return _cimadatRepo.SearchIrszamEntity(iranyitoszam, telepules, kezbesitesiMod);
		}

		public IList<IrszamEntity> Iranyitoszamok()
		{
			 return _cimadatRepo.Iranyitoszamok();
		}

		public IList<OrszagEntity> Orszagok()
		{
			 return _cimadatRepo.GetOsszesOrszag();
		}
	}
}
