using System.Collections.ObjectModel;
using System.Linq;
using Cimiratkitolto.Logic;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    internal partial class NemzetkoziKeresesViewModel
    {
        /// <summary>
        /// Searches the company's and the archive's international items posted between FromDate
        /// and ToDate with the chosen search panel's condition. A failed database read (logged by
        /// the manager) gives an empty list.
        /// </summary>
        private void Kereses()
        {
            var kuldemenyek = new NemzetkoziKuldemenyManager().GetKuldemenyek(FromDate, ToDate, CurrentSearchViewModel.GetFeltetel());
            TalalatiLista = new ObservableCollection<NemzetkoziKuldemenyTalalat>(kuldemenyek == null
                ? Enumerable.Empty<NemzetkoziKuldemenyTalalat>()
                : kuldemenyek.Select(k => new NemzetkoziKuldemenyTalalat(k)));
        }
    }
}
