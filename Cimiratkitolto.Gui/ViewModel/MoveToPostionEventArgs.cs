/*
 * Event data carrying one arbitrary object, the item to move to, fixed at construction.
 */
using System;

namespace Cimiratkitolto.Gui.ViewModel
{
    public class MoveToPostionEventArgs : EventArgs
    {
        public MoveToPostionEventArgs(object item)
        {
            MoveToItem = item;
        }

        public object MoveToItem { get; private set; }
    }
}
