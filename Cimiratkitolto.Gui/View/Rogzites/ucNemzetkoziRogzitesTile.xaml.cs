/*
 * Makes a tile whose view model is created from a single flag.
 */
using Cimiratkitolto.Gui.ViewModel.Rogzites;

namespace Cimiratkitolto.Gui.View.Rogzites
{
    public partial class ucNemzetkoziRogzitesTile
    {
        public ucNemzetkoziRogzitesTile()
        {
            InitializeComponent();
        }

        public bool IsLehivasos
        {
            // Each assignment replaces the DataContext with a new view model.
            set { DataContext = new NemzetkoziRogzitesTileViewModel(value); }
        }
    }
}
