// Stand-in for the simpler Telerik input and display controls the GUI uses, each on the WPF control nearest in kind:
// RadButton, RadComboBox, RadDatePicker, RadTimePicker, RadBusyIndicator, RadAutoCompleteBox, RadOutlookBar(+Item),
// RadRichTextBox and RadPdfViewer.
using System;
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Telerik.Windows.Documents.Fixed;

namespace Telerik.Windows.Controls
{
    public class RadButton : Button
    {
    }

    public class RadComboBox : ComboBox
    {
    }

    public class RadDatePicker : DatePicker
    {
    }

    /// <summary>A time of day, entered as text.</summary>
    public class RadTimePicker : TextBox
    {
    }

    /// <summary>Shows BusyContent over the content while IsBusy, and keeps the content disabled meanwhile.</summary>
    public class RadBusyIndicator : ContentControl
    {
        public static readonly DependencyProperty IsBusyProperty = DependencyProperty.Register(
            "IsBusy", typeof(bool), typeof(RadBusyIndicator), new PropertyMetadata(false));

        public static readonly DependencyProperty BusyContentProperty = DependencyProperty.Register(
            "BusyContent", typeof(object), typeof(RadBusyIndicator));

        public RadBusyIndicator()
        {
            var grid = new FrameworkElementFactory(typeof(Grid));
            var content = new FrameworkElementFactory(typeof(ContentPresenter));
            content.SetBinding(UIElement.IsEnabledProperty, new System.Windows.Data.Binding("IsBusy")
            {
                RelativeSource = System.Windows.Data.RelativeSource.TemplatedParent,
                Converter = new InvertConverter()
            });
            grid.AppendChild(content);
            var busy = new FrameworkElementFactory(typeof(ContentPresenter));
            busy.SetValue(FrameworkElement.HorizontalAlignmentProperty, HorizontalAlignment.Center);
            busy.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center);
            busy.SetBinding(ContentPresenter.ContentProperty, new System.Windows.Data.Binding("BusyContent") { RelativeSource = System.Windows.Data.RelativeSource.TemplatedParent });
            busy.SetBinding(UIElement.VisibilityProperty, new System.Windows.Data.Binding("IsBusy")
            {
                RelativeSource = System.Windows.Data.RelativeSource.TemplatedParent,
                Converter = new BooleanToVisibilityConverter()
            });
            grid.AppendChild(busy);
            Template = new ControlTemplate(typeof(RadBusyIndicator)) { VisualTree = grid };
        }

        public bool IsBusy
        {
            get { return (bool)GetValue(IsBusyProperty); }
            set { SetValue(IsBusyProperty, value); }
        }

        public object BusyContent
        {
            get { return GetValue(BusyContentProperty); }
            set { SetValue(BusyContentProperty, value); }
        }

        private class InvertConverter : System.Windows.Data.IValueConverter
        {
            public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                return !(bool)value;
            }

            public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                return !(bool)value;
            }
        }
    }

    /// <summary>A text box whose SearchText picks SelectedItem among the items whose text starts with it.</summary>
    public class RadAutoCompleteBox : ComboBox
    {
        public static readonly DependencyProperty SearchTextProperty = DependencyProperty.Register(
            "SearchText", typeof(string), typeof(RadAutoCompleteBox),
            new FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public RadAutoCompleteBox()
        {
            IsEditable = true;
            IsTextSearchEnabled = true;
            SetBinding(TextProperty, new System.Windows.Data.Binding("SearchText") { Source = this, Mode = System.Windows.Data.BindingMode.TwoWay });
        }

        public string SearchText
        {
            get { return (string)GetValue(SearchTextProperty); }
            set { SetValue(SearchTextProperty, value); }
        }
    }

    public delegate void RadSelectionChangedEventHandler(object sender, RadSelectionChangedEventArgs e);

    public class RadSelectionChangedEventArgs : SelectionChangedEventArgs
    {
        public RadSelectionChangedEventArgs(RoutedEvent routedEvent, IList removedItems, IList addedItems)
            : base(routedEvent, removedItems, addedItems)
        {
        }

        protected override void InvokeEventHandler(Delegate genericHandler, object genericTarget)
        {
            ((RadSelectionChangedEventHandler)genericHandler)(genericTarget, this);
        }
    }

    /// <summary>A tab control whose SelectionChanged carries RadSelectionChangedEventArgs.</summary>
    public class RadTabControl : TabControl
    {
        public static readonly RoutedEvent RadSelectionChangedEvent = EventManager.RegisterRoutedEvent(
            "SelectionChanged", RoutingStrategy.Bubble, typeof(RadSelectionChangedEventHandler), typeof(RadTabControl));

        public new event RadSelectionChangedEventHandler SelectionChanged
        {
            add { AddHandler(RadSelectionChangedEvent, value); }
            remove { RemoveHandler(RadSelectionChangedEvent, value); }
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            RaiseEvent(new RadSelectionChangedEventArgs(RadSelectionChangedEvent, e.RemovedItems, e.AddedItems));
        }
    }

    public class RadTabItem : TabItem
    {
    }

    /// <summary>Stacked items; clicking one's header selects it and shows its content.</summary>
    public class RadOutlookBar : ItemsControl
    {
        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(
            "SelectedItem", typeof(object), typeof(RadOutlookBar),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((RadOutlookBar)d).OnSelectedItemChanged(e.OldValue, e.NewValue)));

        public static readonly RoutedEvent SelectionChangedEvent = EventManager.RegisterRoutedEvent(
            "SelectionChanged", RoutingStrategy.Bubble, typeof(RadSelectionChangedEventHandler), typeof(RadOutlookBar));

        public object SelectedItem
        {
            get { return GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }

        public event RadSelectionChangedEventHandler SelectionChanged
        {
            add { AddHandler(SelectionChangedEvent, value); }
            remove { RemoveHandler(SelectionChangedEvent, value); }
        }

        private void OnSelectedItemChanged(object oldItem, object newItem)
        {
            foreach (object item in Items)
                if (item is RadOutlookBarItem)
                    ((RadOutlookBarItem)item).IsSelected = item == newItem;
            RaiseEvent(new RadSelectionChangedEventArgs(SelectionChangedEvent,
                oldItem == null ? new object[0] : new[] { oldItem }, newItem == null ? new object[0] : new[] { newItem }));
        }
    }

    public class RadOutlookBarItem : Expander
    {
        protected override void OnExpanded()
        {
            base.OnExpanded();
            RadOutlookBar bar = this.ParentOfType<RadOutlookBar>();
            if (bar != null)
                bar.SelectedItem = this;
        }

        internal bool IsSelected
        {
            get { return IsExpanded; }
            set { IsExpanded = value; }
        }
    }

    /// <summary>The rich text editor; the stand-in has no document model of its own.</summary>
    public class RadRichTextBox : RichTextBox
    {
    }

    public class RadPdfViewer : Control
    {
        public static readonly DependencyProperty DocumentSourceProperty = DependencyProperty.Register(
            "DocumentSource", typeof(PdfDocumentSource), typeof(RadPdfViewer));

        public PdfDocumentSource DocumentSource
        {
            get { return (PdfDocumentSource)GetValue(DocumentSourceProperty); }
            set { SetValue(DocumentSourceProperty, value); }
        }
    }
}
