// Stand-in for Telerik's RadGridView: rows of cells made by the columns over ItemsSource (with AutoGenerateColumns, a
// column for each public property of the items), the selection (SelectedItem,
// SelectedItems, SelectAll), scrolling a row into view, and the column filters (ColumnFilterDescriptor, ClearFilters,
// FilterDescriptors), which filter Items, or are handed to a VirtualQueryableCollectionView source so they run in its query.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;

namespace Telerik.Windows.Controls
{
    public class SelectionChangeEventArgs : EventArgs
    {
        public SelectionChangeEventArgs(IList<object> removedItems, IList<object> addedItems)
        {
            RemovedItems = removedItems;
            AddedItems = addedItems;
        }

        public IList<object> AddedItems { get; private set; }
        public IList<object> RemovedItems { get; private set; }
    }

    public class GridViewSortedEventArgs : EventArgs
    {
    }

    /// <summary>A column width: Auto, or a fixed number of pixels.</summary>
    public struct GridViewLength
    {
        private readonly double? _value;

        public GridViewLength(double pixels)
        {
            _value = pixels;
        }

        public bool IsAuto { get { return _value == null; } }
        public bool IsAbsolute { get { return _value != null; } }
        public double Value { get { return _value ?? 1.0; } }
    }

    public class GridViewColumnCollection : ObservableCollection<GridViewColumn>
    {
        private readonly RadGridView _owner;

        internal GridViewColumnCollection(RadGridView owner)
        {
            _owner = owner;
        }

        /// <summary>The column with this UniqueName, or null.</summary>
        public GridViewColumn this[string uniqueName]
        {
            get { return this.FirstOrDefault(c => c.UniqueName == uniqueName); }
        }

        protected override void InsertItem(int index, GridViewColumn item)
        {
            if (item.DisplayIndex < 0)
                item.DisplayIndex = Count;
            base.InsertItem(index, item);
            item.DataControl = _owner;
        }

        protected override void RemoveItem(int index)
        {
            this[index].DataControl = null;
            base.RemoveItem(index);
        }
    }

    public class GridViewColumn : INotifyPropertyChanged
    {
        private RadGridView _dataControl;
        private ColumnFilterDescriptor _filter;
        private GridViewLength _width;
        private int _displayIndex = -1;

        public string UniqueName { get; set; }

        public int DisplayIndex
        {
            get { return _displayIndex; }
            set
            {
                _displayIndex = value;
                OnPropertyChanged(new PropertyChangedEventArgs("DisplayIndex"));
            }
        }

        public GridViewLength Width
        {
            get { return _width; }
            set
            {
                _width = value;
                OnPropertyChanged(new PropertyChangedEventArgs("Width"));
            }
        }

        /// <summary>The grid the column belongs to.</summary>
        public RadGridView DataControl
        {
            get { return _dataControl; }
            internal set
            {
                _dataControl = value;
                OnPropertyChanged(new PropertyChangedEventArgs("DataControl"));
            }
        }

        /// <summary>The column's filter on its UniqueName; while it is set it is one of the grid's FilterDescriptors.</summary>
        public IColumnFilterDescriptor ColumnFilterDescriptor
        {
            get
            {
                if (_filter == null)
                {
                    _filter = new ColumnFilterDescriptor(MemberPath);
                    _filter.PropertyChanged += (s, e) => UpdateGridFilters();
                }
                return _filter;
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>The member the column shows and filters on.</summary>
        protected virtual string MemberPath
        {
            get { return UniqueName; }
        }

        /// <summary>The element that shows the column's value of dataItem in cell.</summary>
        public virtual FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            return new TextBlock();
        }

        public void ClearFilters()
        {
            if (_filter != null)
                _filter.Clear();
        }

        /// <summary>Makes the column's cells again.</summary>
        public void Refresh()
        {
            if (DataControl != null)
                DataControl.RefreshRows();
        }

        protected virtual void OnPropertyChanged(PropertyChangedEventArgs args)
        {
            PropertyChanged?.Invoke(this, args);
            if (args.PropertyName == "Width" || args.PropertyName == "DisplayIndex")
                Refresh();
        }

        private void UpdateGridFilters()
        {
            if (DataControl == null)
                return;
            FilterDescriptorCollection filters = DataControl.FilterDescriptors;
            if (_filter.IsActive && !filters.Contains(_filter))
                filters.Add(_filter);
            else if (!_filter.IsActive && filters.Contains(_filter))
                filters.Remove(_filter);
        }
    }

    /// <summary>A column that shows the value of the member DataMemberBinding names, or else UniqueName.</summary>
    public class GridViewDataColumn : GridViewColumn
    {
        public Binding DataMemberBinding { get; set; }

        protected override string MemberPath
        {
            get { return DataMemberBinding != null ? DataMemberBinding.Path.Path : UniqueName; }
        }

        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            var text = new TextBlock();
            if (!string.IsNullOrEmpty(MemberPath))
                text.SetBinding(TextBlock.TextProperty, new Binding(MemberPath) { Source = dataItem });
            return text;
        }

        /// <summary>Turns a value of the column into what its filter list shows.</summary>
        protected virtual Func<object, object> FilteringDisplayFunc
        {
            get { return value => value; }
        }
    }

    /// <summary>A column that shows its value as an image.</summary>
    public class GridViewImageColumn : GridViewDataColumn
    {
        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            var image = new Image();
            if (!string.IsNullOrEmpty(UniqueName))
                image.SetBinding(Image.SourceProperty, new Binding(UniqueName) { Source = dataItem });
            return image;
        }
    }

    public class RadGridView : Control
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(
            "ItemsSource", typeof(IEnumerable), typeof(RadGridView), new PropertyMetadata((d, e) => ((RadGridView)d).OnItemsSourceChanged()));

        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(
            "SelectedItem", typeof(object), typeof(RadGridView),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((RadGridView)d).OnSelectedItemChanged(e.NewValue)));

        public static readonly DependencyProperty IsReadOnlyProperty = DependencyProperty.Register(
            "IsReadOnly", typeof(bool), typeof(RadGridView));

        public static readonly DependencyProperty SelectionModeProperty = DependencyProperty.Register(
            "SelectionMode", typeof(SelectionMode), typeof(RadGridView), new PropertyMetadata(SelectionMode.Single));

        public static readonly DependencyProperty AutoGenerateColumnsProperty = DependencyProperty.Register(
            "AutoGenerateColumns", typeof(bool), typeof(RadGridView), new PropertyMetadata(true));

        private GridViewItemsControl _rows;
        private bool _syncingSelection;

        public RadGridView()
        {
            Columns = new GridViewColumnCollection(this);
            Items = new DataItemCollection();
            SelectedItems = new ObservableCollection<object>();
            SelectedItems.CollectionChanged += SelectedItems_CollectionChanged;
            FilterDescriptors = new FilterDescriptorCollection();
            FilterDescriptors.CollectionChanged += (s, e) => ApplyFilters();
            Columns.CollectionChanged += (s, e) => RefreshRows();

            var rows = new FrameworkElementFactory(typeof(GridViewItemsControl), "PART_Rows");
            rows.SetValue(ItemsControl.ItemsSourceProperty, Items);
            Template = new ControlTemplate(typeof(RadGridView)) { VisualTree = rows };
        }

        public IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public object SelectedItem
        {
            get { return GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }

        public bool IsReadOnly
        {
            get { return (bool)GetValue(IsReadOnlyProperty); }
            set { SetValue(IsReadOnlyProperty, value); }
        }

        public SelectionMode SelectionMode
        {
            get { return (SelectionMode)GetValue(SelectionModeProperty); }
            set { SetValue(SelectionModeProperty, value); }
        }

        public bool AutoGenerateColumns
        {
            get { return (bool)GetValue(AutoGenerateColumnsProperty); }
            set { SetValue(AutoGenerateColumnsProperty, value); }
        }

        /// <summary>The items shown: ItemsSource with the filters applied.</summary>
        public DataItemCollection Items { get; private set; }
        public ObservableCollection<object> SelectedItems { get; private set; }
        public GridViewColumnCollection Columns { get; }
        public FilterDescriptorCollection FilterDescriptors { get; private set; }

        public event EventHandler<SelectionChangeEventArgs> SelectionChanged;
        public event EventHandler<ColumnWidthChangedEventArgs> ColumnWidthChanged;
        public event EventHandler<GridViewColumnEventArgs> ColumnReordered;
        public event EventHandler<GridViewSortedEventArgs> Sorted;
        public event EventHandler<GridViewDistinctValuesLoadingEventArgs> DistinctValuesLoading;

        public void SelectAll()
        {
            SelectedItems.Clear();
            foreach (object item in Items.Cast<object>().ToList())
                SelectedItems.Add(item);
        }

        public void UnselectAll()
        {
            SelectedItems.Clear();
        }

        public void ScrollIndexIntoView(int index)
        {
            FrameworkElement row = RealizeRow(index);
            if (row != null)
                row.BringIntoView();
        }

        /// <summary>Scrolls to item and, once its row exists, hands the row to scrollFinished; scrollFailed when it is not shown.</summary>
        public void ScrollIntoViewAsync(object item, GridViewColumn column, Action<FrameworkElement> scrollFinished, Action scrollFailed)
        {
            Dispatcher.BeginInvoke(DispatcherPriority.Loaded, new Action(() =>
            {
                FrameworkElement row = RealizeRow(Items.IndexOf(item));
                if (row == null)
                {
                    scrollFailed?.Invoke();
                    return;
                }
                row.BringIntoView();
                scrollFinished?.Invoke(row);
            }));
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            _rows = GetTemplateChild("PART_Rows") as GridViewItemsControl;
        }

        internal void RefreshRows()
        {
            if (_rows != null)
                _rows.Items.Refresh();
        }

        /// <summary>Selects the clicked row: Ctrl adds or removes it in Extended mode, Multiple always toggles.</summary>
        internal void OnRowClicked(object item)
        {
            bool toggle = SelectionMode == SelectionMode.Multiple
                || (SelectionMode == SelectionMode.Extended && (Keyboard.Modifiers & ModifierKeys.Control) != 0);
            if (!toggle)
                SelectedItem = item;
            else if (SelectedItems.Contains(item))
                SelectedItems.Remove(item);
            else
                SelectedItems.Add(item);
        }

        private FrameworkElement RealizeRow(int index)
        {
            if (_rows == null || index < 0 || index >= Items.Count)
                return null;
            var row = _rows.ItemContainerGenerator.ContainerFromIndex(index) as FrameworkElement;
            if (row == null)
            {
                VirtualizingStackPanel panel = _rows.ChildrenOfType<VirtualizingStackPanel>().FirstOrDefault();
                if (panel != null)
                    panel.BringIndexIntoViewPublic(index);
                _rows.UpdateLayout();
                row = _rows.ItemContainerGenerator.ContainerFromIndex(index) as FrameworkElement;
            }
            return row;
        }

        private void OnItemsSourceChanged()
        {
            SelectedItems.Clear();
            Items.SetSource(ItemsSource);
            ApplyFilters();
            GenerateColumns();
        }

        /// <summary>
        /// With AutoGenerateColumns, a column for each public property of the items that no column has as its UniqueName;
        /// the item type is the source's element type (a collection view's: its source collection's), else the first item's.
        /// </summary>
        private void GenerateColumns()
        {
            if (!AutoGenerateColumns || ItemsSource == null)
                return;
            IEnumerable source = (ItemsSource is ICollectionView ? ((ICollectionView)ItemsSource).SourceCollection : null) ?? ItemsSource;
            Type itemType = source.GetType().GetInterfaces()
                .Where(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>))
                .Select(i => i.GetGenericArguments()[0]).FirstOrDefault(t => t != typeof(object));
            if (itemType == null && Items.Count == 0)
                return;
            var properties = itemType != null ? TypeDescriptor.GetProperties(itemType) : TypeDescriptor.GetProperties(Items[0]);
            foreach (PropertyDescriptor property in properties)
                if (Columns[property.Name] == null)
                    Columns.Add(new GridViewDataColumn { UniqueName = property.Name });
        }

        private void ApplyFilters()
        {
            var virtualView = ItemsSource as VirtualQueryableCollectionView;
            if (virtualView != null)
            {
                virtualView.FilterDescriptors.SuspendNotifications();
                virtualView.FilterDescriptors.Clear();
                foreach (IFilterDescriptor filter in FilterDescriptors)
                    virtualView.FilterDescriptors.Add(filter);
                virtualView.FilterDescriptors.ResumeNotifications();
            }
            else
            {
                Items.Filter = FilterDescriptors.CreatePredicate();
            }
            foreach (object item in SelectedItems.Where(i => !Items.Contains(i)).ToList())
                SelectedItems.Remove(item);
        }

        private void OnSelectedItemChanged(object item)
        {
            if (_syncingSelection)
                return;
            _syncingSelection = true;
            var removed = SelectedItems.Where(i => !Equals(i, item)).ToList();
            foreach (object old in removed)
                SelectedItems.Remove(old);
            if (item != null && !SelectedItems.Contains(item))
                SelectedItems.Add(item);
            _syncingSelection = false;
            RaiseSelectionChanged(removed, item == null ? new List<object>() : new List<object> { item });
        }

        private void SelectedItems_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (_rows != null)
                foreach (GridViewRow row in _rows.ChildrenOfType<GridViewRow>())
                    row.IsSelected = SelectedItems.Contains(row.Item);
            if (_syncingSelection)
                return;
            _syncingSelection = true;
            SelectedItem = SelectedItems.Count > 0 ? SelectedItems[0] : null;
            _syncingSelection = false;
            RaiseSelectionChanged(e.OldItems == null ? new List<object>() : e.OldItems.Cast<object>().ToList(),
                e.NewItems == null ? new List<object>() : e.NewItems.Cast<object>().ToList());
        }

        private void RaiseSelectionChanged(IList<object> removed, IList<object> added)
        {
            SelectionChanged?.Invoke(this, new SelectionChangeEventArgs(removed, added));
        }
    }

    /// <summary>The rows of a RadGridView: a virtualizing, scrolling list of GridViewRow containers.</summary>
    internal class GridViewItemsControl : ItemsControl
    {
        public GridViewItemsControl()
        {
            VirtualizingPanel.SetIsVirtualizing(this, true);
            ScrollViewer.SetCanContentScroll(this, true);
            ItemsPanel = new ItemsPanelTemplate(new FrameworkElementFactory(typeof(VirtualizingStackPanel)));
            var scroll = new FrameworkElementFactory(typeof(ScrollViewer));
            scroll.SetValue(ScrollViewer.CanContentScrollProperty, true);
            scroll.AppendChild(new FrameworkElementFactory(typeof(ItemsPresenter)));
            Template = new ControlTemplate(typeof(GridViewItemsControl)) { VisualTree = scroll };
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new GridViewRow();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is GridViewRow;
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            ((GridViewRow)element).Show((RadGridView)TemplatedParent, item);
        }
    }

    /// <summary>
    /// The items a RadGridView shows: its source with the filter applied. An IList source without a filter is read in
    /// place (so a VirtualQueryableCollectionView still loads by pages), otherwise the matching items are listed.
    /// </summary>
    public class DataItemCollection : IList, INotifyCollectionChanged
    {
        private IEnumerable _source;
        private Predicate<object> _filter;
        private IList _items = new object[0];

        public event NotifyCollectionChangedEventHandler CollectionChanged;

        internal Predicate<object> Filter
        {
            get { return _filter; }
            set
            {
                _filter = value;
                Reload();
            }
        }

        internal void SetSource(IEnumerable source)
        {
            if (_source is INotifyCollectionChanged)
                ((INotifyCollectionChanged)_source).CollectionChanged -= Source_CollectionChanged;
            _source = source;
            if (_source is INotifyCollectionChanged)
                ((INotifyCollectionChanged)_source).CollectionChanged += Source_CollectionChanged;
            Reload();
        }

        private void Source_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            Reload();
        }

        private void Reload()
        {
            if (_source == null)
                _items = new object[0];
            else if (_filter == null && _source is IList)
                _items = (IList)_source;
            else
                _items = _source.Cast<object>().Where(i => _filter == null || _filter(i)).ToList();
            CollectionChanged?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        public int Count { get { return _items.Count; } }
        public object this[int index] { get { return _items[index]; } set { throw new NotSupportedException(); } }
        public int IndexOf(object value) { return _items.IndexOf(value); }
        public bool Contains(object value) { return _items.Contains(value); }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
        public void CopyTo(Array array, int index) { _items.CopyTo(array, index); }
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

namespace Telerik.Windows.Controls.GridView
{
    public class ColumnWidthChangedEventArgs : EventArgs
    {
    }

    public class GridViewColumnEventArgs : EventArgs
    {
    }

    public class GridViewDistinctValuesLoadingEventArgs : EventArgs
    {
    }

    public class GridViewCell : ContentControl
    {
    }

    /// <summary>One row: a cell per column in display order; a click selects it.</summary>
    public class GridViewRow : ContentControl
    {
        public static readonly DependencyProperty IsSelectedProperty = DependencyProperty.Register(
            "IsSelected", typeof(bool), typeof(GridViewRow), new PropertyMetadata(false, (d, e) => ((GridViewRow)d).OnIsSelectedChanged()));

        private RadGridView _grid;

        public bool IsSelected
        {
            get { return (bool)GetValue(IsSelectedProperty); }
            set { SetValue(IsSelectedProperty, value); }
        }

        internal object Item { get; private set; }

        internal void Show(RadGridView grid, object item)
        {
            _grid = grid;
            Item = item;
            var cells = new StackPanel { Orientation = Orientation.Horizontal };
            foreach (GridViewColumn column in grid.Columns.OrderBy(c => c.DisplayIndex))
            {
                var cell = new GridViewCell();
                if (!column.Width.IsAuto)
                    cell.Width = column.Width.Value;
                cell.Content = column.CreateCellElement(cell, item);
                cells.Children.Add(cell);
            }
            Content = cells;
            IsSelected = grid.SelectedItems.Contains(item);
        }

        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
            if (_grid != null)
                _grid.OnRowClicked(Item);
        }

        private void OnIsSelectedChanged()
        {
            Background = IsSelected ? SystemColors.HighlightBrush : Brushes.Transparent;
            if (_grid == null)
                return;
            if (IsSelected && !_grid.SelectedItems.Contains(Item))
                _grid.SelectedItems.Add(Item);
            else if (!IsSelected && _grid.SelectedItems.Contains(Item))
                _grid.SelectedItems.Remove(Item);
        }
    }
}
