/*
 * Carries the outcome of opening a list to finish-event handlers: the chosen AkcioStatusz and the
 * opened list. One class serves NemzetkoziFeladojegyzek and one serves Feladojegyzek, and both
 * keep their properties settable after construction.
 */
using Cimiratkitolto.Logic;
using System;

namespace Cimiratkitolto.Gui.ViewModel.JegyzekNyitas
{
    public class NemzetkoziFeladojegyzekNyitasFinishEventArgs: EventArgs
    {
        /// <summary>
        /// pAkcio and pJegyzek are stored as given, with no null check.
        /// </summary>
        public NemzetkoziFeladojegyzekNyitasFinishEventArgs(AkcioStatusz pAkcio, NemzetkoziFeladojegyzek pJegyzek)
        {
            this.Akcio = pAkcio;
            this.Feladojegyzek = pJegyzek;
        }

        public AkcioStatusz Akcio { get; set; }

        public NemzetkoziFeladojegyzek Feladojegyzek { get; set; }
    }

    public class FeladojegyzekNyitasFinishEventArgs : EventArgs
    {
        public FeladojegyzekNyitasFinishEventArgs(AkcioStatusz pAkcio, Feladojegyzek pJegyzek)
        {
            this.Akcio = pAkcio;
            this.Feladojegyzek = pJegyzek;
        }

        public AkcioStatusz Akcio { get; set; }

        public Feladojegyzek Feladojegyzek { get; set; }
    }
}
