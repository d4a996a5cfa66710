// Stand-in for Telerik.Windows.Data.VirtualQueryableCollectionView: a list view over an IQueryable that counts the
// (filtered) query and loads its items in pages of LoadSize as they are read.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;

namespace Telerik.Windows.Data
{
    /// <summary>
    /// Telerik's view also sorts and groups through its descriptors and acts as an ICollectionView;
    /// this stub only filters and pages.
    /// </summary>
    public class VirtualQueryableCollectionView : IList, INotifyCollectionChanged, INotifyPropertyChanged
    {
        private readonly IQueryable _source;
        private readonly Dictionary<int, object[]> _pages = new Dictionary<int, object[]>();
        private IQueryable _query;
        private int? _count;
        private int _loadSize = 50;

        public VirtualQueryableCollectionView(IQueryable source)
        {
            _source = source;
            FilterDescriptors = new FilterDescriptorCollection();
            FilterDescriptors.CollectionChanged += (s, e) => Refresh();
        }

        /// <summary>How many items one query loads.</summary>
        public int LoadSize
        {
            get { return _loadSize; }
            set
            {
                _loadSize = value;
                Refresh();
            }
        }

        public FilterDescriptorCollection FilterDescriptors { get; private set; }

        public event NotifyCollectionChangedEventHandler CollectionChanged;
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>The source query with the filters applied.</summary>
        private IQueryable Query
        {
            get
            {
                if (_query == null)
                {
                    _query = _source;
                    LambdaExpression filter = FilterDescriptors.CreateFilterExpression(_source.ElementType);
                    if (filter != null)
                        _query = _source.Provider.CreateQuery(Expression.Call(typeof(Queryable), "Where",
                            new[] { _source.ElementType }, _source.Expression, Expression.Quote(filter)));
                }
                return _query;
            }
        }

        public int Count
        {
            get
            {
                if (_count == null)
                    _count = Query.Provider.Execute<int>(Expression.Call(typeof(Queryable), "Count",
                        new[] { Query.ElementType }, Query.Expression));
                return _count.Value;
            }
        }

        public object this[int index]
        {
            get
            {
                if (index < 0 || index >= Count)
                    throw new ArgumentOutOfRangeException("index");
                return LoadPage(index / LoadSize)[index % LoadSize];
            }
            set { throw new NotSupportedException(); }
        }

        /// <summary>Drops the loaded pages and the count, so the next read queries again.</summary>
        public void Refresh()
        {
            _query = null;
            _count = null;
            _pages.Clear();
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Count"));
            CollectionChanged?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        private object[] LoadPage(int page)
        {
            object[] items;
            if (!_pages.TryGetValue(page, out items))
            {
                Type type = Query.ElementType;
                Expression skip = Expression.Call(typeof(Queryable), "Skip", new[] { type }, Query.Expression, Expression.Constant(page * LoadSize));
                Expression take = Expression.Call(typeof(Queryable), "Take", new[] { type }, skip, Expression.Constant(LoadSize));
                items = Query.Provider.CreateQuery(take).Cast<object>().ToArray();
                _pages[page] = items;
            }
            return items;
        }

        public IEnumerator GetEnumerator()
        {
            for (int i = 0; i < Count; i++)
                yield return this[i];
        }

        public int IndexOf(object value)
        {
            for (int i = 0; i < Count; i++)
                if (Equals(this[i], value))
                    return i;
            return -1;
        }

        public bool Contains(object value)
        {
            return IndexOf(value) >= 0;
        }

        public void CopyTo(Array array, int index)
        {
            foreach (object item in this)
                array.SetValue(item, index++);
        }

        public bool IsReadOnly { get { return true; } }
        public bool IsFixedSize { get { return true; } }
        public bool IsSynchronized { get { return false; } }
        public object SyncRoot { get { return this; } }

        public int Add(object value) { throw new NotSupportedException(); }
        public void Clear() { throw new NotSupportedException(); }
        public void Insert(int index, object value) { throw new NotSupportedException(); }
        public void Remove(object value) { throw new NotSupportedException(); }
        public void RemoveAt(int index) { throw new NotSupportedException(); }
    }
}
