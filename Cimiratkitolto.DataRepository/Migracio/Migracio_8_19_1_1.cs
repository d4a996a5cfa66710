/*
 * Rewrites settings and tariff tables for service group A_175 and the A_175_UZL service through a
 * fixed series of SQL statements, each run with false as the first argument. Deletes that pick
 * rows by sKezbIdo or sDijTipus come before the updates that blank those columns, so the updates
 * touch only the rows meant to stay. The sclsSzorzosDij insert adds one A_175_UZL/A_175_UZL/'B'
 * row with multiplier -0.2 on ALAPDIJ for each distinct TorzsadatVerzioId that has no such row
 * yet. For example, with versions 3 and 4 where 4 already has one, only version 3 gains a row, and
 * a second run adds nothing. The sclsSzolgFelt update then fills four condition slots of K_IDO in
 * A_175 with codes and the dFS values 40000, 30000, 20000 and 20000, setting every dAE, dFE and
 * dAS field to 0.
 */
using System.Data.SQLite;
using System.Linq;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_19_1_1: MigracioBase
    {
        public Migracio_8_19_1_1(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.19.1.1"; }
        }

        protected override string Migralj()
        {
            //kikapcsolva @K_IDO;1@ @K_IDO;0@

            execSqliteCommand(false, @"UPDATE beallitasok SET ertek = REPLACE(ertek, 'K_IDO;1', 'K_IDO;0') where kulcs = 'ALAPBEALL_KULONSZOLGALTATASOK'");

            // Removes the K_TER, K_TOR and K_EKE fees of group A_175 for each sKezbhely other than
            // 'RA'. The 'RA' rows stay.
            execSqliteCommand(false, @"delete from sclsKulonszolgDij 
                                        where sSzolgCsopKod = 'A_175' and (sSzolg = 'K_TER' or sSzolg = 'K_TOR' or sSzolg = 'K_EKE') and sKezbhely != 'RA'");

            //szolgáltatáscsoportba rakjuk az A_175_UZL szolgáltatást

            //ilyen koltseget nem szabad beleirnunk
            execSqliteCommand(false, @"delete from sclsLepcsosDij
                                        where sSzolg = 'A_175_UZL'");

            // This delete runs before the update below. If sKezbIdo were blanked first, the rows
            // holding 2 could no longer be told apart and would be kept.
            execSqliteCommand(false, @"delete from sclsAlapszolgDij
                                        where sSzolg = 'A_175_UZL' and sKezbHely = 'RA' and sKezbIdo = 2");
            // Every remaining 'RA' row of A_175_UZL then has an empty sKezbIdo.
            execSqliteCommand(false, @"update sclsAlapszolgDij
                                        set sKezbIdo = ''
                                        where sSzolg = 'A_175_UZL' and sKezbHely = 'RA'");

            // For the other delivery places only the 'DARAB' fee type survives. The next delete
            // also drops their sKezbIdo = 2 rows, and both deletes have to come before the two
            // blanking updates.
            execSqliteCommand(false, @"delete from sclsAlapszolgDij
                                        where sSzolg = 'A_175_UZL' and sKezbHely != 'RA' and sDijTipus != 'DARAB'");
            execSqliteCommand(false, @"delete from sclsAlapszolgDij
                                        where sSzolg = 'A_175_UZL' and sKezbHely != 'RA' and sKezbIdo = 2 ");
            execSqliteCommand(false, @"update sclsAlapszolgDij
                                        set sKezbIdo = ''
                                        where sSzolg = 'A_175_UZL' and sKezbHely != 'RA'");
            // sDijTipus is blanked only after the non-'DARAB' rows are gone, so the non-'RA' rows
            // left are exactly the former 'DARAB' rows.
            execSqliteCommand(false, @"update sclsAlapszolgDij
                                        set sDijTipus = ''
                                        where sSzolg = 'A_175_UZL' and sKezbHely != 'RA'");

            // This delete has no service filter. It removes any sclsAlapszolgDij row whose sMenny
            // is not '' or '1' to '6', whatever its service.
            execSqliteCommand(false, @"delete from sclsAlapszolgDij
                                        where sMenny not in ('','1','2','3','4','5','6')");

            //kell valami, hogy a szorzók ne hátgathasanak el, szóval ha nincs benne a hozvinni
            execSqliteCommand(false, @"insert into sclsSzorzosDij 
                                         ([sSzolg]
                                        ,[sSzolgCsopKod]
                                        ,[sRelacio]
                                        ,[sTipus]
                                        ,[sSzorzando]
                                        ,[dSzorzo]
                                        ,[sSAPCikk]
                                        ,[sSAPKond]
                                        ,[sMegallFuggo]
                                        ,[TorzsadatVerzioId])
                                        select distinct 'A_175_UZL', 'A_175_UZL', 'B', '', 'ALAPDIJ', '-0.2', '', 'ZTOB', '1', TorzsadatVerzioId from sclsSzorzosDij
	                                    where not TorzsadatVerzioId in 
		                                    (select TorzsadatVerzioId
		                                     from sclsSzorzosDij where sSzolg = 'A_175_UZL' and sSzolgCsopKod = 'A_175_UZL' and sRelacio = 'B')");

            //beállítjuk az új szolgáltatáshoz a feltételeket
            execSqliteCommand(false, @"update sclsSzolgFelt
                                        set sFKod1 = 'KEZHA',
                                        dAE1 = 0,
                                        dFE1 = 0,
                                        dAS1 = 0,
                                        dFS1 = 40000,
                                        sFKod2 = 'KEZPM',
                                        dAE2 = 0,
                                        dFE2 = 0,
                                        dAS2 = 0,
                                        dFS2 = 30000,
                                        sFKod3 = 'KEZPP',
                                        dAE3 = 0,
                                        dFE3 = 0,
                                        dAS3 = 0,
                                        dFS3 = 20000,
                                        sFKod4 = 'KEZCS',
                                        dAE4 = 0,
                                        dFE4 = 0,
                                        dAS4 = 0,
                                        dFS4 = 20000,
                                        sFiz1 = '1,2,5,6,7'
                                        where sSzolg = 'K_IDO' and sSzolgCsopKod = 'A_175'");

            //ezt beallítással hangoltuk, segítve az átmenetet
            execSqliteCommand(false, @"delete from beallitasok where kulcs = 'ALAPBEALL_TOBBDARABPERCIMHELY_DIJ_BEALL'");

            return string.Empty;
        }
    }
}
