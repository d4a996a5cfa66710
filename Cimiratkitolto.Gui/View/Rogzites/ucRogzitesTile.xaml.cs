/*
 * A recording tile whose DataContext is built when the flag is assigned.
 */
using Cimiratkitolto.Gui.ViewModel.Rogzites;

namespace Cimiratkitolto.Gui.View.Rogzites
{
    public partial class ucRogzitesTile
    {
        public ucRogzitesTile()
        {
            InitializeComponent();
        }

        public bool IsLehivasos
        {
            // Each assignment replaces the DataContext with a new view model.
            set { DataContext = new RogzitesTileViewModel(value); }
        }
    }
}
