/*
 * Abstract base for the international-shipment search panels, each of which supplies its own
 * filter as an expression over NemzetkoziKuldemeny.
 */
using System;
using System.Linq.Expressions;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    public abstract class NemzetkoziKeresesPanelViewModelBase : ViewModelBase
    {
        public NemzetkoziKeresesPanelViewModelBase() : base(false)
        {
        }

        public abstract Expression<Func<Cimiratkitolto.Logic.NemzetkoziKuldemeny, bool>> GetFeltetel();
    }
}
