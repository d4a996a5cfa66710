// C9 by the web service: a closed list's EFJ uploaded as Generator does it with the "Kozvetlen" channel (SendWS →
// EFJUploadManager.UploadEfjFile → genericUpdaterFunction type 3 in fragments) to the update web service replacement
// that the program's settings name (Kornyezet).
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Efj;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.KulsoSzolgaltatasok
{
    public class EfjFeltoltesTests : System.IDisposable
    {
        private readonly TesztCeg _ceg = new TesztCeg();

        public void Dispose() => _ceg.Dispose();

        [Fact]
        public void C9_efj_feltoltese_a_webszolgaltatasra()
        {
            var feltoltottek = Directory.GetFiles(Kornyezet.FeltoltesMappa);
            var jegyzek = BelfoldiJegyzekTests.JegyzekNyitas(false);
            BelfoldiJegyzekTests.KuldemenyRogzites(jegyzek, BelfoldiJegyzekTests.PartnerMentes("Kovács Éva", "1011", "Budapest", "Fő", "utca", "2"), 3000, "K_TER");
            new BeallitasokManager().SaveEfjKuldesBeallitas(new EfjKuldesBeallitas { Csatorna = EfjCsatorna.Kozvetlen, CelMappa = Path.Combine(_ceg.Mappa, "EFJ"), EFJAutoKuldes = true });
            jegyzek.Lezar();
            // The thread runs as the program's UI thread: with a Dispatcher, which EmailManager (its upload list) takes as its own.
            _ = System.Windows.Threading.Dispatcher.CurrentDispatcher;
            var generator = new Generator(jegyzek);
            bool kesz = false;
            generator.WizardRequested += (s, e) => Assert.Fail("a beállítás varázsló nem kellene");
            generator.Completed += (s, e) => kesz = true;

            generator.Start();

            Assert.True(kesz);
            Assert.Equal(EfjAllapot.KozvetlenSikeres, new Feladojegyzek(jegyzek.Id).EfjStatus);
            Assert.Contains(jegyzek, EmailManager.Instance.efjUploadList);
            var efj = Assert.Single(Directory.GetFiles(jegyzek.GetEfjFolder(), "*.xml"));
            var tarolt = Assert.Single(Directory.GetFiles(Kornyezet.FeltoltesMappa).Except(feltoltottek));
            Assert.Equal(XDocument.Parse(File.ReadAllText(efj, Encoding.GetEncoding("Windows-1250"))).Root.ToString(), XDocument.Load(tarolt).Root.ToString());
            Directory.Delete(jegyzek.GetEfjFolder(), true);
        }
    }
}
