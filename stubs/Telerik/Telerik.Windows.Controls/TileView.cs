// Stand-in for Telerik's RadTileView, RadTileViewItem and RadFluidContentControl: tiles with a state (maximizing one
// minimizes the others, restoring it restores them), state-change events, and a content control that shows its small,
// normal or large content by state.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Telerik.Windows.Controls
{
    public class RadRoutedEventArgs : RoutedEventArgs
    {
        public RadRoutedEventArgs(RoutedEvent routedEvent, object source) : base(routedEvent, source)
        {
        }
    }

    public delegate void RadRoutedEventHandler(object sender, RadRoutedEventArgs e);

    public enum TileViewItemState
    {
        Restored,
        Maximized,
        Minimized
    }

    public enum TileStateChangeTrigger
    {
        None,
        SingleClick
    }

    public enum FluidContentControlState
    {
        Small,
        Normal,
        Large
    }

    /// <summary>
    /// Telerik's RadTileView lays tiles out in a grid, animates state changes and lets the user
    /// drag tiles to reorder them; this stub is a plain ItemsControl that only keeps the states in
    /// step. It also does not create RadTileViewItem containers for bound data as Telerik does, so
    /// items given through ItemsSource are skipped by the state handling.
    /// </summary>
    public class RadTileView : ItemsControl
    {
        public static readonly DependencyProperty TileStateChangeTriggerProperty = DependencyProperty.Register(
            "TileStateChangeTrigger", typeof(TileStateChangeTrigger), typeof(RadTileView), new PropertyMetadata(TileStateChangeTrigger.None));

        public static readonly RoutedEvent TilesStateChangedEvent = EventManager.RegisterRoutedEvent(
            "TilesStateChanged", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTileView));

        public TileStateChangeTrigger TileStateChangeTrigger
        {
            get { return (TileStateChangeTrigger)GetValue(TileStateChangeTriggerProperty); }
            set { SetValue(TileStateChangeTriggerProperty, value); }
        }

        /// <summary>Raised once after the tiles' states have changed.</summary>
        public event RadRoutedEventHandler TilesStateChanged
        {
            add { AddHandler(TilesStateChangedEvent, value); }
            remove { RemoveHandler(TilesStateChangedEvent, value); }
        }

        /// <summary>Raised when one tile's state changes (bubbling up from the RadTileViewItem).</summary>
        public event RadRoutedEventHandler TileStateChanged
        {
            add { AddHandler(RadTileViewItem.TileStateChangedEvent, value); }
            remove { RemoveHandler(RadTileViewItem.TileStateChangedEvent, value); }
        }

        private bool _arranging;

        /// <summary>
        /// With the SingleClick trigger a click on a tile's header that no handler on its way has handled (the tile's
        /// own MouseLeftButtonDown handlers run first) maximizes the tile, or restores a maximized one.
        /// </summary>
        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
            var source = e.OriginalSource as DependencyObject;
            RadTileViewItem tile = source as RadTileViewItem ?? (source == null ? null : source.ParentOfType<RadTileViewItem>());
            if (tile != null && TileStateChangeTrigger == TileStateChangeTrigger.SingleClick && tile.IsInHeader(source))
                tile.TileState = tile.TileState == TileViewItemState.Maximized ? TileViewItemState.Restored : TileViewItemState.Maximized;
        }

        internal void OnItemStateChanged(RadTileViewItem changed, TileViewItemState oldState)
        {
            if (_arranging)
                return;
            _arranging = true;
            try
            {
                foreach (object item in Items)
                {
                    var tile = item as RadTileViewItem;
                    if (tile == null || tile == changed)
                        continue;
                    if (changed.TileState == TileViewItemState.Maximized)
                        tile.TileState = TileViewItemState.Minimized;
                    else if (oldState == TileViewItemState.Maximized)
                        tile.TileState = TileViewItemState.Restored;
                }
            }
            finally
            {
                _arranging = false;
            }
            RaiseEvent(new RadRoutedEventArgs(TilesStateChangedEvent, this));
        }
    }

    public class RadTileViewItem : HeaderedContentControl
    {
        public static readonly DependencyProperty TileStateProperty = DependencyProperty.Register(
            "TileState", typeof(TileViewItemState), typeof(RadTileViewItem),
            new PropertyMetadata(TileViewItemState.Restored, (d, e) => ((RadTileViewItem)d).OnTileStateChanged((TileViewItemState)e.OldValue)));

        public static readonly DependencyProperty MinimizedHeightProperty = DependencyProperty.Register(
            "MinimizedHeight", typeof(double), typeof(RadTileViewItem), new PropertyMetadata(0.0));

        public static readonly RoutedEvent TileStateChangedEvent = EventManager.RegisterRoutedEvent(
            "TileStateChanged", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTileViewItem));

        public TileViewItemState TileState
        {
            get { return (TileViewItemState)GetValue(TileStateProperty); }
            set { SetValue(TileStateProperty, value); }
        }

        public double MinimizedHeight
        {
            get { return (double)GetValue(MinimizedHeightProperty); }
            set { SetValue(MinimizedHeightProperty, value); }
        }

        public event RadRoutedEventHandler TileStateChanged
        {
            add { AddHandler(TileStateChangedEvent, value); }
            remove { RemoveHandler(TileStateChangedEvent, value); }
        }

        /// <summary>Whether source lies in the header: under the template's presenter of Header.</summary>
        internal bool IsInHeader(DependencyObject source)
        {
            for (DependencyObject element = source; element != null && element != this; element = ParentOfTypeExtensions.GetParent(element))
            {
                var presenter = element as ContentPresenter;
                if (presenter != null && presenter.TemplatedParent == this && presenter.ContentSource == "Header")
                    return true;
            }
            return false;
        }

        private void OnTileStateChanged(TileViewItemState oldState)
        {
            RaiseEvent(new RadRoutedEventArgs(TileStateChangedEvent, this));
            RadTileView view = this.ParentOfType<RadTileView>();
            if (view != null)
                view.OnItemStateChanged(this, oldState);
        }
    }

    /// <summary>
    /// Telerik's control can also switch State by itself from its size, using its content change
    /// mode and thresholds, and animates the switch. This stub changes what it shows only when
    /// State, Content, SmallContent or LargeContent is set.
    /// </summary>
    public class RadFluidContentControl : ContentControl
    {
        public static readonly DependencyProperty StateProperty = DependencyProperty.Register(
            "State", typeof(FluidContentControlState), typeof(RadFluidContentControl),
            new PropertyMetadata(FluidContentControlState.Normal, (d, e) => ((RadFluidContentControl)d).UpdateShownContent()));

        public static readonly DependencyProperty SmallContentProperty = DependencyProperty.Register(
            "SmallContent", typeof(object), typeof(RadFluidContentControl), new PropertyMetadata((d, e) => ((RadFluidContentControl)d).UpdateShownContent()));

        public static readonly DependencyProperty LargeContentProperty = DependencyProperty.Register(
            "LargeContent", typeof(object), typeof(RadFluidContentControl), new PropertyMetadata((d, e) => ((RadFluidContentControl)d).UpdateShownContent()));

        private static readonly DependencyProperty ShownContentProperty = DependencyProperty.Register(
            "ShownContent", typeof(object), typeof(RadFluidContentControl));

        /// <summary>The template shows ShownContent: SmallContent, Content or LargeContent by State.</summary>
        public RadFluidContentControl()
        {
            var presenter = new FrameworkElementFactory(typeof(ContentPresenter));
            presenter.SetBinding(ContentPresenter.ContentProperty, new System.Windows.Data.Binding("ShownContent") { RelativeSource = System.Windows.Data.RelativeSource.TemplatedParent });
            Template = new ControlTemplate(typeof(RadFluidContentControl)) { VisualTree = presenter };
        }

        public FluidContentControlState State
        {
            get { return (FluidContentControlState)GetValue(StateProperty); }
            set { SetValue(StateProperty, value); }
        }

        public object SmallContent
        {
            get { return GetValue(SmallContentProperty); }
            set { SetValue(SmallContentProperty, value); }
        }

        public object LargeContent
        {
            get { return GetValue(LargeContentProperty); }
            set { SetValue(LargeContentProperty, value); }
        }

        protected override void OnContentChanged(object oldContent, object newContent)
        {
            base.OnContentChanged(oldContent, newContent);
            UpdateShownContent();
        }

        private void UpdateShownContent()
        {
            object shown = Content;
            if (State == FluidContentControlState.Small && SmallContent != null)
                shown = SmallContent;
            else if (State == FluidContentControlState.Large && LargeContent != null)
                shown = LargeContent;
            SetValue(ShownContentProperty, shown);
        }
    }
}
