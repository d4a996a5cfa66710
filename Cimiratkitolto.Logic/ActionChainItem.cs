/*
 * Pairs an action with a priority and a completion event. run only invokes the action, so whoever
 * does the work must call finished afterwards to raise ActionFinished and let an ActionChain move
 * on.
 */
using System;

namespace Cimiratkitolto.Logic
{
    public class ActionChainItem
    {
        private readonly Action _action;

        public delegate void ActionFinishedHandler();

        public ActionChainItem(Action action)
        {
            Priority = 0;

            if (action == null)
            {
                throw new ArgumentNullException();
            }

            _action = action;
        }

        public int Priority { get; set; }

        public event ActionFinishedHandler ActionFinished;

        public void run()
        {
            _action.Invoke();
        }

        public void finished()
        {
            if (ActionFinished != null)
            {
                ActionFinished();
            }
        }
    }
}
