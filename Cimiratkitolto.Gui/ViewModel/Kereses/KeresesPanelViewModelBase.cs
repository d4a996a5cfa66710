/*
 * Base for search panels: each derived panel builds a Kuldemeny predicate expression in
 * GetFeltetel for its caller to filter with.
 */
using Cimiratkitolto.Logic;
using System;
using System.Linq.Expressions;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    public abstract class KeresesPanelViewModelBase : ViewModelBase
    {
        public KeresesPanelViewModelBase()
            : base(false)
        {
        }

        public abstract Expression<Func<Kuldemeny, bool>> GetFeltetel();
    }
}
