/*
 * Records two domestic items on one list, a plain one and one with K_EKE, and marks both printed.
 * It closes the list and builds the pallet list PDF from the items the filter keeps. The filter
 * and the RaklaposJegyzekNyomtatvanyManager fields are set as described in the class summary. The
 * PDF text is then read back to check that only the K_EKE item appears.
 */
using System;
using System.IO;
using System.Linq;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Nyomtatvanyok;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.NemzetkoziKuldemenyekPartnerek
{
    /// <summary>
    /// C8 pallet list: KuldemenyListaViewModel.JegyzekLezarasPDFExecute makes it after the close when an item is
    /// delivered on a pallet ("RA") or has K_EKE/K_EXT (here K_EKE) (RaklaposJegyzekNyomtatasa with that filter).
    /// </summary>
    [Collection("Logic")]
    public class RaklaposJegyzekTests : IDisposable
    {
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        [Fact]
        public void C8_RaklaposJegyzek_CsakARaklaposKuldemennyel()
        {
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kiss Anna", "1011", "Budapest", "Fő", "utca", "2"), 3000);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Raktár Bt", "1051", "Budapest", "Nádor", "utca", "5"), 4000, "K_EKE");
            // The list is fetched again after recording, so its Kuldemenyek holds both items
            // before the statuses are changed and saved.
            jegyzek = BelfoldiKuldemenyTests.NyitottLista();
            foreach (var k in jegyzek.Kuldemenyek)
                k.CimiratStatusz = Kuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
            jegyzek.Save();
            Assert.True(jegyzek.IsLezarhato());
            jegyzek.Lezar();

            // Inverse items are left out. Of the two items here, only the K_EKE one passes,
            // because the other has neither RA delivery nor K_EKE or K_EXT.
            var raklaposak = jegyzek.Kuldemenyek.Where(k => !k.IsInverz && (k.KezbHely == "RA" || k.Kulonszolgaltatasok.Contains("K_EKE") || k.Kulonszolgaltatasok.Contains("K_EXT"))).ToList();
            var nyomtatvany = new RaklaposJegyzekNyomtatvanyManager { Felado = jegyzek.FeladoNev, FeladoTeljesCim = string.Format("{0} {1} {2}", jegyzek.FeladoIranyitoszam, jegyzek.FeladoTelepules, jegyzek.FeladoTeljeKozelebbiCim),
                FelvevoPostahelyNev = jegyzek.FelvevoHelyMegnevezes, FizMod = jegyzek.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes" };
            // Zaras.Value throws while Zaras is null, so this line must come after Lezar.
            nyomtatvany.Idoszak = string.Format("{0} - {1}", jegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"), jegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm"));
            nyomtatvany.MegallapodasAzonosito = jegyzek.Megallapodas.Azonosito;
            nyomtatvany.VevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito;
            nyomtatvany.Datum = jegyzek.Feladas.ToString("yyyy.MM.dd");
            nyomtatvany.Setkuldemenyek(raklaposak);
            // The path uses backslashes and a timestamped subfolder. It is converted to the
            // platform separator before reading.
            string fajl = string.Format("{0}\\{1}\\Raklapos_{2}.pdf", _ceg.Mappa, DateTime.Now.ToString("yyyyMMdd_HHmmss"), jegyzek.Id);
            nyomtatvany.MentesEgyPdfbe(fajl);

            var kuldemeny = Assert.Single(raklaposak);
            Assert.Equal(3000m, kuldemeny.FizDij); // 2500 + 20 % K_EKE
            string szoveg = NyomtatasTests.PdfSzoveg(fajl.Replace('\\', Path.DirectorySeparatorChar));
            Assert.Contains("Raktár Bt", szoveg);
            // Spaces are removed from the extracted text before the identifier search, so spacing
            // in the text layer does not break the match.
            Assert.Contains(kuldemeny.Azonosito, szoveg.Replace(" ", ""));
            // The plain item must not appear anywhere in the PDF text.
            Assert.DoesNotContain("Kiss Anna", szoveg);
        }
    }
}
