/*
 * Runs queued actions one at a time in ascending priority. run sorts the list and starts the first
 * item. Each ActionFinished then drops the head of the list and starts the next one, so every item
 * must call finished for the chain to advance.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.Logic
{
    public class ActionChain
    {
        private readonly List<ActionChainItem> _items = new List<ActionChainItem>();

        public void addItem(int priority, ActionChainItem item)
        {
            if (item == null)
            {
                throw new ArgumentNullException();
            }

            item.Priority = priority;
            item.ActionFinished += item_ActionFinished;
            _items.Add(item);
        }

        private void item_ActionFinished()
        {
            var currentItem = getCurrentItem();
            // The head of the list is removed, not the sender, so this assumes the item that
            // finished is the one at the front.
            _items.Remove(currentItem);
            currentItem = getCurrentItem();
            runItem(currentItem);
        }

        public void run()
        {
            // List.Sort is not stable, so items that share a priority may start in any order.
            _items.Sort((i, j) => i.Priority == j.Priority ? 0 : (i.Priority < j.Priority ? -1 : 1));
            var currentItem = getCurrentItem();
            runItem(currentItem);
        }

        private void runItem(ActionChainItem item)
        {
            if (item != null)
            {
                item.run();
            }
        }

        private ActionChainItem getCurrentItem()
        {
            return _items.FirstOrDefault();
        }
    }
}
