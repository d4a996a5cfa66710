using System;
using System.Collections.Generic;

namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// The items a printer offers of one kind (paper sizes, paper sources, media types), in the printer's order and
	/// looked up by name without regard to case; the first item listed under a name wins.
	/// </summary>
	public abstract class NamedItemList<T> : IEnumerable<T> where T : class
	{
		protected readonly T[] items;
		private Dictionary<string, T> itemsByName;

		internal NamedItemList(T[] items, Func<T, string> name)
		{
			this.items = items;
			this.itemsByName = new Dictionary<string, T>(StringComparer.CurrentCultureIgnoreCase);
			foreach (T item in items)
			{
				if (!this.itemsByName.ContainsKey(name(item)))
				{
					this.itemsByName.Add(name(item), item);
				}
			}
		}

		/// <summary>
		/// Gets the item with the given name, or null when the printer has none by that name.
		/// </summary>
		public T this[string name]
		{
			get
			{
				T item = null;
				if (name != null)
				{
					this.itemsByName.TryGetValue(name, out item);
				}
				return item;
			}
		}

		public T this[int index]
		{
			get
			{
				return this.items[index];
			}
		}

		public int Count
		{
			get
			{
				return this.items.Length;
			}
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return this.items.GetEnumerator();
		}

		IEnumerator<T> IEnumerable<T>.GetEnumerator()
		{
			return (this.items as IEnumerable<T>).GetEnumerator();
		}
	}
}
