/*
 * Event data that carries one Feladojegyzek, readable by handlers but set only at construction.
 */
using System;

namespace Cimiratkitolto.Logic
{
   public class FeladojegyzekEventArgs : EventArgs
    {
      public  FeladojegyzekEventArgs(Feladojegyzek fj)
        {
            Feladojegyzek = fj;

        }

        public Feladojegyzek Feladojegyzek { get; private set; }
    }
}
