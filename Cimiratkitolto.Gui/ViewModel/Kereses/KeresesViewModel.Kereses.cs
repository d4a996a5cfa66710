using System.Collections.ObjectModel;
using System.Linq;
using Cimiratkitolto.Logic;

namespace Cimiratkitolto.Gui.ViewModel.Kereses {
    internal partial class KeresesViewModel {
        /// <summary>
        /// Searches the company's and the archive's items posted between FromDate and ToDate with
        /// the chosen search panel's condition. A failed database read (logged by the manager)
        /// gives an empty list.
        /// </summary>
        private void Kereses() {
            var kuldemenyek = new KuldemenyManager().GetKuldemenyek(FromDate, ToDate, CurrentSearchViewModel.GetFeltetel());
            TalalatiLista = new ObservableCollection<KuldemenyTalalat>(kuldemenyek == null
                ? Enumerable.Empty<KuldemenyTalalat>()
                : kuldemenyek.Select(k => new KuldemenyTalalat(k)));
        }
    }
}
