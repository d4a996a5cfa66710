/*
 * This code-behind drives a Telerik RadGridView of Kuldemeny items bound to a
 * KuldemenyListaViewModel. Column order and widths are saved under one fixed key, and barcode
 * scans are handled only while the control is visible. Two weak events from the view model are
 * served: one asks the grid to change its selection by mode, and the other asks for the selected
 * items in display order. When the grid's DataContext changes, those subscriptions move to the new
 * view model, focus returns to the window and grid, and pending selection or the current item is
 * restored and scrolled to.
 */
namespace Cimiratkitolto.Gui.View
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using System.Windows.Navigation;
    using Cimiratkitolto.Gui.Controls;
    using Cimiratkitolto.Gui.ViewModel;
    using Cimiratkitolto.Logic;
    using Cimiratkitolto.Logic.Common;
    using Telerik.Windows.Controls;
    using Telerik.Windows.Controls.GridView;

    /// <summary>
    /// Interaction logic for ucKuldemenyListaView.xaml
    /// </summary>
    public partial class ucKuldemenyListaView : UserControl, IWeakEventListener
    {
        /// <summary>
        /// One static instance is shared by every ucKuldemenyListaView.
        /// ExecutedClearSelectionCommand and CanExecuteClearSelectioncommand below have the
        /// matching Executed and CanExecute handler signatures.
        /// </summary>
        public static RoutedCommand ClearSelectionCommand = new RoutedCommand();

        public ucKuldemenyListaView()
        {
            this.InitializeComponent();

            // The layout is restored only once the grid is loaded and its columns exist. The save
            // handlers are attached after LoadState, so reorders or width changes made while
            // restoring are not written back.
            this.RadGridView.Loaded += (o, e) =>
            {
                RadGridViewExtension.LoadState(this.RadGridView, "KULDEMENY_GRID_OSSZLOP_SORREND");
                this.RadGridView.ColumnReordered += (o2, e2) =>
                {
                    RadGridViewExtension.SaveState(this.RadGridView, "KULDEMENY_GRID_OSSZLOP_SORREND");
                };
                this.RadGridView.ColumnWidthChanged += (o2, e2) =>
                {
                    RadGridViewExtension.SaveState(this.RadGridView, "KULDEMENY_GRID_OSSZLOP_SORREND");
                };
            };

            // The application-wide KeyboardScan handler is attached only while the control is
            // visible, so a hidden list ignores scans.
            this.IsVisibleChanged += this.VisibleChanged;

            // Only the selection-change weak event is registered here. Both weak events are
            // registered again whenever the grid's DataContext changes.
            if (this.DataContext != null)
            {
                KuldemenyListaViewModel.SelectionChangeRequestedEventManager.AddListener(this.DataContext, this);
            }
        }

        private void VisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // NewValue arrives boxed, so it is unboxed to bool.
            if ((bool)e.NewValue == true)
            {
                App.Current.KeyboardScan += this.Current_KeyboardScan;
            }
            else
            {
                App.Current.KeyboardScan -= this.Current_KeyboardScan;
            }
        }

        private void ExecutedClearSelectionCommand(object sender, ExecutedRoutedEventArgs e)
        {
            this.RadGridView.SelectedItems.Clear();
        }

        private void CanExecuteClearSelectioncommand(object sender, CanExecuteRoutedEventArgs e)
        {
            // The command stays disabled until the grid exists and has at least one selected item.
            e.CanExecute = this.RadGridView != null && this.RadGridView.SelectedItems.Count > 0;
        }

        protected override void OnGotKeyboardFocus(System.Windows.Input.KeyboardFocusChangedEventArgs e)
        {
            base.OnGotKeyboardFocus(e);

            // A lenyíló gombok elvennék tőlem a fókuszt -> A grid elvesztené a kiválasztottságot.
            if (System.Windows.Input.FocusManager.GetFocusedElement(this) == null || System.Windows.Input.FocusManager.GetFocusedElement(this) is RadButton)
            {
                // The logical focus inside this control's focus scope is moved to the grid.
                System.Windows.Input.FocusManager.SetFocusedElement(this, RadGridView);
            }

            if (e.NewFocus == null || e.NewFocus is RadButton)
            {
                // Actual keyboard focus is moved as well, since setting the logical focus alone
                // does not move it.
                RadGridView.Focus();
            }
        }

        /// <summary>
        /// The selection is always cleared first. With a non-empty buffer, every item whose
        /// UgyfelAdat1 or UgyfelAdat2 equals the scanned text exactly is selected, and only the
        /// first match is scrolled to. An empty buffer just leaves the grid with nothing selected.
        /// </summary>
        private void Current_KeyboardScan(object sender, App.KeyboardScanEventArgs e)
        {
            // These two variables record only the first matching item, which is the one scrolled
            // to.
            bool selected = false;
            Kuldemeny selectedKuldemeny = null;
            this.RadGridView.SelectedItems.Clear();

            if (!string.IsNullOrEmpty(e.Buffer))
            {
                foreach (var kuldemeny in this.RadGridView.Items.Cast<Kuldemeny>())
                {
                    if (kuldemeny.UgyfelAdat1 == e.Buffer || kuldemeny.UgyfelAdat2 == e.Buffer)
                    {
                        if (!selected)
                        {
                            selected = true;
                            selectedKuldemeny = kuldemeny;
                        }

                        this.RadGridView.SelectedItems.Add(kuldemeny);
                    }
                }

                if (selectedKuldemeny != null)
                {
                    this.ScrollItemIntoView(selectedKuldemeny, this.RadGridView.Items);
                }

                // Automatic printing is requested after every non-empty scan, even when no item
                // matched.
                if (this.DataContext is KuldemenyListaViewModel)
                {
                    (this.DataContext as KuldemenyListaViewModel).VonalkodOlvasoAutomatikusNyomtatasa();
                }
            }
        }

        /// <summary>
        /// Only the number of selected items is passed on, and 0 is passed when SelectedItems is
        /// null.
        /// </summary>
        private void RadGridView_SelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            ((KuldemenyListaViewModel)this.DataContext).KuldemenySelectionChanged(this.RadGridView.SelectedItems != null ? this.RadGridView.SelectedItems.Count : 0);
        }

        /// <summary>
        /// The view model supplies the list to fill. Walking Items and testing each one for
        /// membership returns the selection in the grid's current display order, not in the order
        /// the items were clicked.
        /// </summary>
        private void SelectedItemsRequested(object sender, KuldemenyListaViewModel.SelectedItemsRequestedEventArgs e)
        {
            e.SelectedItems.Clear();
            foreach (var item in this.RadGridView.Items)
            {
                if (this.RadGridView.SelectedItems.Contains(item))
                {
                    e.SelectedItems.Add((Kuldemeny)item);
                }
            }
        }

        private void SelectionChangeRequested(object sender, KuldemenyListaViewModel.SelectionChangeRequestedEventArgs e)
        {
            this.ModifySelection(e.Mode, e.KezdoSorszam, e.ZaroSorszam, e.Kuldemenyek);
        }

        /// <summary>
        /// kezdoSorszam and zaroSorszam are 1-based row positions in the grid's Items and are used
        /// only by SorszamTartomany. kuldemenyek is used only by Egyedi.
        /// </summary>
        private void ModifySelection(CsoportosKijelolesMode mode, int kezdoSorszam, int zaroSorszam, IEnumerable<Kuldemeny> kuldemenyek)
        {
            switch (mode)
            {
                case CsoportosKijelolesMode.Aktualistol:
                    {
                        // This mode selects the current row and every row after it. With 5 rows
                        // and the current row at index 2, indexes 2, 3 and 4 are selected. With no
                        // current row, IndexOf gives -1, the loop never runs, and the selection is
                        // only cleared.
                        var index = this.RadGridView.Items.IndexOf(this.RadGridView.SelectedItem);
                        this.RadGridView.SelectedItems.Clear();
                        for (int i = index; i >= 0 && i < this.RadGridView.Items.Count; i++)
                        {
                            this.RadGridView.SelectedItems.Add(this.RadGridView.Items[i]);
                        }

                        break;
                    }

                case CsoportosKijelolesMode.Aktualisig:
                    {
                        // This mode selects only the rows before the current one, not the current
                        // row itself. With the current row at index 2, indexes 0 and 1 are
                        // selected. With the first row current or no row current, the selection
                        // ends up empty.
                        var index = this.RadGridView.Items.IndexOf(this.RadGridView.SelectedItem);
                        this.RadGridView.SelectedItems.Clear();
                        for (int i = 0; i < index; i++)
                        {
                            this.RadGridView.SelectedItems.Add(this.RadGridView.Items[i]);
                        }

                        break;
                    }

                case CsoportosKijelolesMode.SorszamTartomany:
                    // The range is inclusive in 1-based terms. The start is clamped to 0 and the
                    // end is min(Count, zaroSorszam), excluded. For example, kezdo 3 and zaro 5 on
                    // 10 rows selects indexes 2 to 4, which are rows 3 to 5. If the start lies
                    // past the end of the list, the selection is left untouched.
                    if (kezdoSorszam - 1 <= this.RadGridView.Items.Count)
                    {
                        this.RadGridView.SelectedItems.Clear();
                        for (int i = Math.Max(kezdoSorszam - 1, 0); i < Math.Min(this.RadGridView.Items.Count, zaroSorszam); i++)
                        {
                            this.RadGridView.SelectedItems.Add(this.RadGridView.Items[i]);
                        }

                        break;
                    }

                    break;
                case CsoportosKijelolesMode.Osszes:
                    this.RadGridView.SelectAll();
                    break;
                case CsoportosKijelolesMode.Egyedi:
                    // Items are matched by Id against the view model's Kuldemenyek, so the grid
                    // selects its own bound instances rather than the objects passed in. Ids that
                    // are not found are skipped. A null list leaves the current selection
                    // unchanged.
                    if (kuldemenyek != null)
                    {
                        this.RadGridView.SelectedItems.Clear();
                        foreach (var kd in kuldemenyek)
                        {
                            KuldemenyListaViewModel vm = this.RadGridView.DataContext as KuldemenyListaViewModel;
                            if (vm != null)
                            {
                                var sikerult = vm.Kuldemenyek.FirstOrDefault(kdb => kdb.Id == kd.Id);

                                if (sikerult != null)
                                {
                                    this.RadGridView.SelectedItems.Add(sikerult);
                                }
                            }
                        }
                    }

                    break;
                case CsoportosKijelolesMode.Semelyik:
                    this.RadGridView.SelectedItems.Clear();
                    break;
            }
        }

        /// <summary>
        /// The old view model's listeners are removed before the new ones are added, so the control
        /// never listens to a replaced view model.
        /// </summary>
        private void RadGridView_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (e.OldValue != null)
            {
                KuldemenyListaViewModel.SelectionChangeRequestedEventManager.RemoveListener(e.OldValue, this);
                KuldemenyListaViewModel.SelectedItemsRequestedEventManager.RemoveListener(e.OldValue, this);
            }

            if (e.NewValue != null)
            {
                App.Current.ActivateMainWindow();
                this.Focus();
                if (sender is RadGridView)
                {
                    (sender as RadGridView).Focus();
                }

                KuldemenyListaViewModel.SelectionChangeRequestedEventManager.AddListener(e.NewValue, this);
                KuldemenyListaViewModel.SelectedItemsRequestedEventManager.AddListener(e.NewValue, this);

                // A pending _selectedItems list is applied once and then set to null, even when
                // Kuldemenyek is null, so later DataContext changes do not apply it again. Only if
                // no such list exists is KivalasztottKuldemeny scrolled to, and in that case it is
                // not selected.
                if (e.NewValue is KuldemenyListaViewModel && (e.NewValue as KuldemenyListaViewModel)._selectedItems != null)
                {
                    if ((e.NewValue as KuldemenyListaViewModel).Kuldemenyek != null)
                    {
                        // The first item is taken before ModifySelection runs, and it becomes the
                        // scroll target.
                        var first = (e.NewValue as KuldemenyListaViewModel)._selectedItems.FirstOrDefault();
                        this.ModifySelection(
                            CsoportosKijelolesMode.Egyedi,
                            0,
                            0,
                            (e.NewValue as KuldemenyListaViewModel)._selectedItems);

                        // The position scrolled to is the item's index in the view model's
                        // Kuldemenyek list.
                        this.ScrollItemIntoView(first, (e.NewValue as KuldemenyListaViewModel).Kuldemenyek);
                    }

                    (e.NewValue as KuldemenyListaViewModel)._selectedItems = null;
                }
                else if (e.NewValue is KuldemenyListaViewModel && (e.NewValue as KuldemenyListaViewModel).KivalasztottKuldemeny != null)
                {
                    Kuldemeny kd = (e.NewValue as KuldemenyListaViewModel).KivalasztottKuldemeny;
                    this.ScrollItemIntoView(kd, (e.NewValue as KuldemenyListaViewModel).Kuldemenyek);
                }
            }
        }

        /// <summary>
        /// Items are matched by Id rather than by reference, and the index of the first match is
        /// scrolled to. A null item or no match does nothing.
        /// </summary>
        private void ScrollItemIntoView(Kuldemeny selectedKuldemeny, System.Collections.IList items)
        {
            if (selectedKuldemeny == null)
            {
                return;
            }

            Kuldemeny itemKuldemeny = null;
            int index = -1;

            for (int i = 0; i < items.Count; i++)
            {
                var item = items[i] as Kuldemeny;
                if (item != null)
                {
                    itemKuldemeny = item;
                    if (itemKuldemeny.Id == selectedKuldemeny.Id)
                    {
                        index = i;
                        break;
                    }
                }
            }

            if (index >= 0)
            {
                RadGridView.ScrollIndexIntoView(index);
            }
        }

        private void Hyperlink_navigate(object sender, RequestNavigateEventArgs e)
        {
            // The link's OriginalString is opened through Browser instead of letting the hyperlink
            // navigate itself.
            if (e.Uri != null)
            {
                Browser browser = new Browser();
                browser.OpenNyomkovetesLink(e.Uri.OriginalString);
            }
        }

        /// <summary>
        /// The return value tells WPF's weak-event system whether this listener handled the event.
        /// Only the two KuldemenyListaViewModel managers are handled.
        /// </summary>
        public bool ReceiveWeakEvent(Type managerType, object sender, EventArgs e)
        {
            if (managerType == typeof(KuldemenyListaViewModel.SelectionChangeRequestedEventManager))
            {
                this.SelectionChangeRequested(sender, (KuldemenyListaViewModel.SelectionChangeRequestedEventArgs)e);
            }
            else if (managerType == typeof(KuldemenyListaViewModel.SelectedItemsRequestedEventManager))
            {
                this.SelectedItemsRequested(sender, (KuldemenyListaViewModel.SelectedItemsRequestedEventArgs)e);
            }
            else
            {
                return false;
            }

            return true;
        }

        private void CopyToClipboard_Click(object sender, RoutedEventArgs e)
        {
            // The sender must be a RadButton with a non-null CommandParameter, and that
            // parameter's string form is what gets copied.
            Clipboard.SetText((sender as RadButton).CommandParameter.ToString());
        }
    }
}
