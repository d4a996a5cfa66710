using System;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nyomtatvanyok;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.Jobs9c
{
    /// <summary>
    /// E1 (KeresesViewModel.Kereses with the simple and the detailed panel's condition), E2 (LezartFeladoJegyzekListaViewModel:
    /// the closed lists, their shipments, the forms to PDF) and G7 (ucArchivalasViewModel.Archivalas).
    /// </summary>
    [Collection("Logic")]
    public class KeresesArchivalasTests : IDisposable
    {
        private readonly TesztCeg _ceg = new TesztCeg();
        private readonly string _archiv;
        private readonly Feladojegyzek _jegyzek;

        public KeresesArchivalasTests()
        {
            typeof(BeallitasokManager).GetField("_alapbeallitasok", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
            _archiv = $@"{new BeallitasokManager().GetAlapbeallitasok().ArchivMappa}\arch_12345678.dat";
            if (File.Exists(_archiv)) File.Delete(_archiv);
            _jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(_jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 3000);
            BelfoldiJegyzekTests.KuldemenyRogzites(_jegyzek, BelfoldiJegyzekTests.PartnerMentes("Nagy Béla", "1011", "Budapest", "Kossuth", "tér", "5"), 800);
        }

        public void Dispose()
        {
            if (File.Exists(_archiv)) File.Delete(_archiv);
            _ceg.Dispose();
        }

        /// <summary>KeresesPanelEgyszeruViewModel.GetFeltetel (the fields the test's shipments fill).</summary>
        private static Expression<Func<Kuldemeny, bool>> Egyszeru(string szoveg)
        {
            var expr = new ExpressionBuilder<Kuldemeny>(string.IsNullOrEmpty(szoveg));
            if (!string.IsNullOrEmpty(szoveg))
            {
                expr.Or(k => k.CimzettNev != null && k.CimzettNev.ToUpper().Contains(szoveg.ToUpper()));
                expr.Or(k => k.CimzettTelepules != null && k.CimzettTelepules.ToUpper().Contains(szoveg.ToUpper()));
                expr.Or(k => k.Azonosito != null && k.Azonosito.ToUpper().Contains(szoveg.ToUpper()));
            }
            return expr.GetExpression();
        }

        /// <summary>KeresesViewModel.Kereses over the default range (two weeks back to the end of today).</summary>
        private static string[] Kereses(Expression<Func<Kuldemeny, bool>> feltetel) =>
            new KuldemenyManager().GetKuldemenyek(DateTime.Now.Date.AddDays(-14), DateTime.Now.Date.AddDays(0.999), feltetel).Select(k => k.CimzettNev).OrderBy(n => n).ToArray();

        [Fact]
        public void E1_KuldemenyKereses_EgyszeruEsOsszetett()
        {
            Assert.Equal(new[] { "Kiss Anna" }, Kereses(Egyszeru("kiss")));
            Assert.Equal(new[] { "Kiss Anna", "Nagy Béla" }, Kereses(Egyszeru("")));
            var ragszam = new Feladojegyzek(_jegyzek.Id).Kuldemenyek.Single(k => k.CimzettNev == "Nagy Béla").Azonosito;
            Assert.Equal(new[] { "Nagy Béla" }, Kereses(Egyszeru(ragszam)));

            // KeresesPanelOsszetettViewModel.GetFeltetel: each filled field narrows (Nev "a", KozteruletNev "kossuth").
            var expr = new ExpressionBuilder<Kuldemeny>(true);
            expr.And(k => k.CimzettNev != null && k.CimzettNev.ToUpper().Contains("A"));
            expr.And(k => k.CimzettKozteruletNev != null && k.CimzettKozteruletNev.ToUpper().Contains("KOSSUTH"));
            Assert.Equal(new[] { "Nagy Béla" }, Kereses(expr.GetExpression()));
        }

        [Fact]
        public void E1_KuldemenyKereses_IdoszakonKivulNincsTalalat()
        {
            Assert.Empty(new KuldemenyManager().GetKuldemenyek(DateTime.Now.Date.AddDays(-30), DateTime.Now.Date.AddDays(-14), Egyszeru("")));
        }

        private static Exception Archivalas() =>
            new Archivalas("ARCHWRITE_ERROR", "ERROR", DateTime.Now.AddMinutes(1)).ArchivalasInditasa();

        [Fact]
        public void G7_LezartJegyzekArchivalasa_AzArchivumbaKerulEsOttIsKereshato()
        {
            _jegyzek.Lezar();

            Assert.Null(Archivalas());

            Assert.True(File.Exists(_archiv));
            FeladojegyzekManager.Instance.ReloadUow();
            Assert.Empty(FeladojegyzekManager.Instance.GetLezartJegyzekek());
            Assert.Equal(0L, TesztCeg.Sql(_ceg.Lokalis, "SELECT COUNT(*) FROM kuldemenyek"));
            Assert.Equal(2L, TesztCeg.Sql(_archiv, "SELECT COUNT(*) FROM kuldemenyek"));
            // E1 searches the archive too.
            Assert.Equal(new[] { "Kiss Anna", "Nagy Béla" }, Kereses(Egyszeru("")));
            Assert.False(new Archivalas("", "").KellArchivalni());
        }

        [Fact]
        public void G7_NyitottJegyzekNemArchivalodik()
        {
            Assert.Null(Archivalas());
            Assert.Equal(2L, TesztCeg.Sql(_ceg.Lokalis, "SELECT COUNT(*) FROM kuldemenyek"));
            Assert.Equal(0L, TesztCeg.Sql(_archiv, "SELECT COUNT(*) FROM kuldemenyek"));
        }

        [Fact]
        public void E2_LezartJegyzekek_KuldemenyekEsNyomtatvanyokPdfben()
        {
            _jegyzek.Lezar();
            FeladojegyzekManager.Instance.ReloadUow();
            var kivalasztott = FeladojegyzekManager.Instance.GetLezartJegyzekek().Single();
            Assert.Equal(new[] { "Kiss Anna", "Nagy Béla" }, kivalasztott.Kuldemenyek.Select(k => k.CimzettNev).OrderBy(n => n));

            // JegyzekUtolagosNyomtatasPDF: summary and list into <folder>\<opened>\….pdf.
            string mappa = $@"{_ceg.Mappa}\{kivalasztott.Nyitas:yyyyMMdd_HHmmss}";
            var j = kivalasztott;
            var osszesito = new JegyzekOsszesitoNyomtatvanyManager
            {
                Felado = j.FeladoNev, FeladoTeljesCim = $"{j.FeladoIranyitoszam} {j.FeladoTelepules} {j.FeladoTeljeKozelebbiCim}", FelvevoPostahelyNev = j.FelvevoHelyMegnevezes,
                FizMod = j.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes", Idoszak = $"{j.Nyitas:yyyy.MM.dd HH:mm} - {j.Zaras.Value:yyyy.MM.dd HH:mm}",
                MegallapodasAzonosito = j.Megallapodas.Azonosito, VevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito, Datum = j.Feladas.ToString("yyyy.MM.dd")
            };
            osszesito.Setkuldemenyek(j.Kuldemenyek.Where(k => !k.IsInverz).ToList());
            osszesito.MentesEgyPdfbe($@"{mappa}\Összesítő_{j.Id}.pdf");
            var jegyzekNyomtatvany = new JegyzekNyomtatvanyManager
            {
                Felado = j.FeladoNev, FeladoTeljesCim = $"{j.FeladoIranyitoszam} {j.FeladoTelepules} {j.FeladoTeljeKozelebbiCim}", FelvevoPostahelyNev = j.FelvevoHelyMegnevezes,
                FizMod = j.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes", Idoszak = $"{j.Nyitas:yyyy.MM.dd HH:mm} - {j.Zaras.Value:yyyy.MM.dd HH:mm}",
                MegallapodasAzonosito = j.Megallapodas.Azonosito, VevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito, Datum = j.Feladas.ToString("yyyy.MM.dd")
            };
            jegyzekNyomtatvany.Setkuldemenyek(j.Kuldemenyek.Where(k => !k.IsInverz).ToList());
            jegyzekNyomtatvany.MentesEgyPdfbe($@"{mappa}\Jegyzék_{j.Id}.pdf");

            string lista = NyomtatasTests.PdfSzoveg(Path.Combine(_ceg.Mappa, kivalasztott.Nyitas.ToString("yyyyMMdd_HHmmss"), $"Jegyzék_{kivalasztott.Id}.pdf"));
            foreach (var k in kivalasztott.Kuldemenyek)
                Assert.Contains(k.Azonosito + k.CimzettNev.Replace(" ", ""), lista.Replace(" ", ""));
            // The total row: weight, value and fee of the shipments.
            Assert.Contains($"ÖSSZESEN{kivalasztott.Kuldemenyek.Sum(k => k.Tomeg):0}0{kivalasztott.Kuldemenyek.Sum(k => k.FizDij):0}", lista);
            Assert.Contains("Feladó Kft", NyomtatasTests.PdfSzoveg(Path.Combine(_ceg.Mappa, kivalasztott.Nyitas.ToString("yyyyMMdd_HHmmss"), $"Összesítő_{kivalasztott.Id}.pdf")));
        }
    }
}
