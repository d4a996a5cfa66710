// Stand-in for the Telerik.Windows.Data filter descriptors: a column filter (FieldFilter.Filter1 with Operator, Value,
// IsCaseSensitive) that builds a LINQ expression, and a collection of filters whose notifications can be suspended.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;

namespace Telerik.Windows.Data
{
    public enum FilterOperator
    {
        IsEqualTo
    }

    /// <summary>A filter that builds a boolean expression over one item.</summary>
    public interface IFilterDescriptor : INotifyPropertyChanged
    {
        Expression CreateFilterExpression(Expression instance);
    }

    /// <summary>One condition: the member compared with Value by Operator.</summary>
    public class OperatorValueFilterDescriptor : INotifyPropertyChanged
    {
        /// <summary>The value of a condition that filters nothing.</summary>
        public static readonly object UnsetValue = new object();

        private FilterOperator _operator;
        private object _value = UnsetValue;
        private bool _isCaseSensitive;

        public FilterOperator Operator { get { return _operator; } set { _operator = value; OnPropertyChanged("Operator"); } }
        public object Value { get { return _value; } set { _value = value; OnPropertyChanged("Value"); } }
        public bool IsCaseSensitive { get { return _isCaseSensitive; } set { _isCaseSensitive = value; OnPropertyChanged("IsCaseSensitive"); } }

        public bool IsActive { get { return _value != UnsetValue; } }

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        /// <summary>member OP Value; strings compare without case unless IsCaseSensitive.</summary>
        public Expression CreateFilterExpression(Expression member)
        {
            if (member.Type == typeof(string))
            {
                string text = Value == null ? null : Value.ToString();
                if (IsCaseSensitive || text == null)
                    return Expression.Equal(member, Expression.Constant(text, typeof(string)));
                return Expression.AndAlso(
                    Expression.NotEqual(member, Expression.Constant(null, typeof(string))),
                    Expression.Equal(Expression.Call(member, "ToLower", Type.EmptyTypes), Expression.Constant(text.ToLower())));
            }
            return Expression.Equal(member, Expression.Constant(ConvertValue(Value, member.Type), member.Type));
        }

        private static object ConvertValue(object value, Type type)
        {
            if (value == null || type.IsInstanceOfType(value))
                return value;
            Type target = Nullable.GetUnderlyingType(type) ?? type;
            if (target.IsEnum)
                return value is string ? Enum.Parse(target, (string)value) : Enum.ToObject(target, value);
            return Convert.ChangeType(value, target, System.Globalization.CultureInfo.InvariantCulture);
        }
    }

    /// <summary>The field filter of a column: Filter1 is the condition the code sets.</summary>
    public class FieldFilterDescriptor
    {
        public FieldFilterDescriptor()
        {
            Filter1 = new OperatorValueFilterDescriptor();
        }

        public OperatorValueFilterDescriptor Filter1 { get; private set; }
    }

    public interface IColumnFilterDescriptor : IFilterDescriptor
    {
        FieldFilterDescriptor FieldFilter { get; }
        bool IsActive { get; }
        void SuspendNotifications();
        void ResumeNotifications();
        void Clear();
    }

    /// <summary>
    /// Filters on one member (a property path such as "Partner.Nev"). Changes are announced through PropertyChanged,
    /// once on ResumeNotifications while suspended.
    /// </summary>
    public class ColumnFilterDescriptor : IColumnFilterDescriptor
    {
        private int _suspended;
        private bool _changed;

        public ColumnFilterDescriptor(string member)
        {
            Member = member;
            FieldFilter = new FieldFilterDescriptor();
            FieldFilter.Filter1.PropertyChanged += (s, e) => OnChanged();
        }

        public string Member { get; private set; }
        public FieldFilterDescriptor FieldFilter { get; private set; }
        public bool IsActive { get { return FieldFilter.Filter1.IsActive; } }

        public event PropertyChangedEventHandler PropertyChanged;

        public void SuspendNotifications()
        {
            _suspended++;
        }

        public void ResumeNotifications()
        {
            if (_suspended > 0 && --_suspended == 0 && _changed)
                OnChanged();
        }

        public void Clear()
        {
            SuspendNotifications();
            FieldFilter.Filter1.Value = OperatorValueFilterDescriptor.UnsetValue;
            FieldFilter.Filter1.Operator = FilterOperator.IsEqualTo;
            FieldFilter.Filter1.IsCaseSensitive = false;
            ResumeNotifications();
        }

        public Expression CreateFilterExpression(Expression instance)
        {
            if (!IsActive)
                return Expression.Constant(true);
            Expression member = Member.Split('.').Aggregate(instance, Expression.PropertyOrField);
            return FieldFilter.Filter1.CreateFilterExpression(member);
        }

        private void OnChanged()
        {
            _changed = _suspended > 0;
            if (!_changed)
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("FieldFilter"));
        }
    }

    /// <summary>
    /// The active filters of a view; all must match. Adding, removing or changing a filter raises one Reset, deferred
    /// to ResumeNotifications while suspended.
    /// </summary>
    public class FilterDescriptorCollection : ObservableCollection<IFilterDescriptor>
    {
        private int _suspended;
        private bool _changed;

        public void SuspendNotifications()
        {
            _suspended++;
        }

        public void ResumeNotifications()
        {
            if (_suspended > 0 && --_suspended == 0 && _changed)
                OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        /// <summary>A predicate over items of itemType, or null when there is no filter.</summary>
        public LambdaExpression CreateFilterExpression(Type itemType)
        {
            if (Count == 0)
                return null;
            ParameterExpression item = Expression.Parameter(itemType, "item");
            Expression body = this.Select(d => d.CreateFilterExpression(item)).Aggregate(Expression.AndAlso);
            return Expression.Lambda(body, item);
        }

        /// <summary>A test of every filter for items of any type (for views over plain lists), or null when there is none.</summary>
        public Predicate<object> CreatePredicate()
        {
            if (Count == 0)
                return null;
            var compiled = new Dictionary<Type, Delegate>();
            return item =>
            {
                if (item == null)
                    return true;
                Delegate test;
                if (!compiled.TryGetValue(item.GetType(), out test))
                    compiled[item.GetType()] = test = CreateFilterExpression(item.GetType()).Compile();
                return (bool)test.DynamicInvoke(item);
            };
        }

        protected override void InsertItem(int index, IFilterDescriptor item)
        {
            item.PropertyChanged += Item_PropertyChanged;
            base.InsertItem(index, item);
        }

        protected override void RemoveItem(int index)
        {
            this[index].PropertyChanged -= Item_PropertyChanged;
            base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            foreach (IFilterDescriptor item in this)
                item.PropertyChanged -= Item_PropertyChanged;
            base.ClearItems();
        }

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            _changed = _suspended > 0;
            if (!_changed)
                base.OnCollectionChanged(e);
        }

        private void Item_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }
    }
}
