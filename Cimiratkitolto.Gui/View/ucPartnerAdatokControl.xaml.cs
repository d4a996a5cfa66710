/*
 * Code-behind for a partner and address entry form that forwards focus, key and selection events
 * from Telerik auto-complete and combo boxes to the ucPartnerAdatokViewModel held in DataContext.
 * After a choice is made it moves keyboard focus to the next field, and it refreshes bindings so
 * that validation runs again. When the DataContext is set, it subscribes to the view model's
 * revalidation and change events, and those events call the Revalidate helpers. The three combo
 * boxes share one _selectedIndex field, which is recorded when a drop-down opens and compared when
 * it closes, to set the view model's IsDropDownOpened flag.
 */
using Cimiratkitolto.Gui.ViewModel;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucPartnerAdatokControl.xaml
    /// </summary>
    public partial class ucPartnerAdatokControl : UserControl
    {
        public Button fromButton { get; set; }

        /// <summary>
        /// All three combo boxes share this field; -1 means no index is recorded.
        /// </summary>
        private int _selectedIndex = -1;

        public ucPartnerAdatokControl()
        {
            InitializeComponent();

            // Each combo box gets the same open and close handlers, so each one records and
            // compares its index through _selectedIndex.
            cbCalaszthatoCimadatok.DropDownOpened += combobox_DropDownOpened;
            cbCalaszthatoCimadatok.DropDownClosed += comboBox_DropDownClosed;

            cbJelleg.DropDownOpened += combobox_DropDownOpened;
            cbJelleg.DropDownClosed += comboBox_DropDownClosed;

            cbValaszthatoSzallitasMod.DropDownOpened += combobox_DropDownOpened;
            cbValaszthatoSzallitasMod.DropDownClosed += comboBox_DropDownClosed;
        }

        private void combobox_DropDownOpened(object sender, EventArgs e)
        {
            // Stores the selection at the moment the list opens so the close handler can tell
            // whether the user picked something else.
            _selectedIndex = (sender as RadComboBox).SelectedIndex;
            ((ucPartnerAdatokViewModel)DataContext).PartnerVM.IsDropDownOpened = true;
        }

        private void comboBox_DropDownClosed(object sender, EventArgs e)
        {
            // The flag is cleared only when the selection did not change: if a box opens at index
            // 2 and closes at 2, the flag becomes false; if it closes at 4, the flag stays true
            // here.
            if (_selectedIndex == (sender as RadComboBox).SelectedIndex)
            {
                ((ucPartnerAdatokViewModel)DataContext).PartnerVM.IsDropDownOpened = false;
            }
            // Resets the field so the next drop-down, from any of the three boxes, starts with no
            // recorded index.
            _selectedIndex = -1;

        }

        private void RadAutoCompleteBox_KezbesitoHely_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (RadAutoCompleteBox_KezbesitoHely.SelectedItem != null)
            {
                // The Focus call is sent from a thread-pool callback back onto the UI dispatcher,
                // so it runs after this selection handler has returned rather than inside it.
                System.Threading.ThreadPool.QueueUserWorkItem(a =>
                {
                    App.Current.Dispatcher.Invoke(() => { cbMegjegyzes.Focus(); });
                });
            }
        }

        private void RadAutoCompleteBox_IranyitoszamEsTelepules_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (RadAutoCompleteBox_IranyitoszamEsTelepules.SelectedItem != null)
            {
                System.Threading.ThreadPool.QueueUserWorkItem(a =>
                {
                    App.Current.Dispatcher.Invoke(() => { cbKozteruletNev.Focus(); });
                });
            }
        }

        private void RadAutoCompleteBox_IranyitoszamEsTelepules_LostFocus(object sender, RoutedEventArgs e)
        {
            // Cimadat may be null, and in that case the null-conditional call does nothing.
            ucPartnerAdatokViewModel.Cimadat cimadat = ((ucPartnerAdatokViewModel)DataContext).PartnerVM.Cimadat;
            cimadat?.IranyitoszamEsTelepulesLostFocus();
        }

        private void RadAutoCompleteBox_KezbesitoHely_LostFocus(object sender, RoutedEventArgs e)
        {
            ucPartnerAdatokViewModel.Cimadat cimadat = ((ucPartnerAdatokViewModel)DataContext).PartnerVM.Cimadat;
            cimadat?.KezbesitoHelyLostFocus();
        }

        private void RadAutoCompleteBox_KozteruletNev_LostFocus(object sender, RoutedEventArgs e)
        {
            // KozteruletNevDarabolas reports success as a bool; focus moves on to Hazszam only
            // when it returns true.
            if (((ucPartnerAdatokViewModel)DataContext).KozteruletNevDarabolas())
            {
                System.Threading.ThreadPool.QueueUserWorkItem(a =>
                {
                    App.Current.Dispatcher.Invoke(() => { Hazszam.Focus(); });
                });
            }
        }

        private void RadAutoCompleteBox_PartnerKereses_LostFocus(object sender, RoutedEventArgs e)
        {
            ((ucPartnerAdatokViewModel)DataContext).PartnerKeresesLostFocus();
        }

        /// <summary>
        /// Like the focus handlers, the call is skipped when Cimadat is null.
        /// </summary>
        private void RadAutoCompleteBox_IranyitoszamEsTelepules_KeyUp(object sender, KeyEventArgs e)
        {
            ((ucPartnerAdatokViewModel)DataContext).PartnerVM.Cimadat?.IranyitoszamEsTelepulesKeyUp(e);
        }

        private void RadAutoCompleteBox_KezbesitoHely_KeyUp(object sender, KeyEventArgs e)
        {
            ((ucPartnerAdatokViewModel)DataContext).PartnerVM.Cimadat?.KezbesitoHelyKeyUp(e);
        }

        /// <summary>
        /// Each time DataContext becomes a ucPartnerAdatokViewModel, handlers are attached to its
        /// PartnerVM; they capture this control, so the revalidations act on these fields.
        /// </summary>
        private void UserControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (DataContext is ucPartnerAdatokViewModel)
            {
                ((ucPartnerAdatokViewModel)DataContext).PartnerVM.NeedRevalidation += (o, args) => { RevalidatePartnerKod(); RevalidateEmailEsTelefon(); };
                ((ucPartnerAdatokViewModel)DataContext).PartnerVM.PartnerChanged += (o, args) => { CommandManager.InvalidateRequerySuggested(); };
                ((ucPartnerAdatokViewModel)DataContext).PartnerVM.NeedRevalidationOnImport += (o, args) => { RevalidateOnImport(); };
                // Runs the postcode and partner code refresh once right away; email and phone are
                // refreshed only when NeedRevalidation fires.
                RevalidateOnImport();
                RevalidatePartnerKod();
            }
        }

        private void RadComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // UpdateTarget re-reads the bound SelectedItem from the source, so the postcode box
            // shows, and validates, the current view model value.
            RadAutoCompleteBox_IranyitoszamEsTelepules.GetBindingExpression(RadAutoCompleteBox.SelectedItemProperty).UpdateTarget();
        }

        private void txbPartnerKereso_GotFocus(object sender, RoutedEventArgs e)
        {
            // Ha nincs legördülve a RadAutoCompleteBox
            if (!txbPartnerKereso.IsDropDownOpen)
            {
                // A RadAutoCompleteBox szövegét alapértelmezett üres szövegre állítjuk.
                txbPartnerKereso.SearchText = "";
            }
        }

        private void RadAutoCompleteBox_KezbesitoHely_GotFocus(object sender, RoutedEventArgs e)
        {
            // Ha nincs legördülve a RadAutoCompleteBox
            if (!RadAutoCompleteBox_KezbesitoHely.IsDropDownOpen)
            {
                // A RadAutoCompleteBox szövegét alapértelmezett üres szövegre állítjuk.
                RadAutoCompleteBox_KezbesitoHely.SearchText = "";
            }
        }

        private void RadComboBox_KeyDown(object sender, KeyEventArgs e)
        {
            // Pressing Enter in a combo box moves focus straight to Hazszam.
            if (e.Key == Key.Return)
            {
                Hazszam.Focus();
            }
        }

        #region Revalidate

        private void RevalidateOnImport()
        {
            RadAutoCompleteBox_IranyitoszamEsTelepules.GetBindingExpression(RadAutoCompleteBox.SelectedItemProperty).UpdateTarget();
        }

        private void RevalidateEmailEsTelefon()
        {
            EmailMezo.GetBindingExpression(TextBox.TextProperty).UpdateTarget();
            TelefonszamMezo.GetBindingExpression(TextBox.TextProperty).UpdateTarget();
        }

        private void RevalidatePartnerKod()
        {
            // DataContext must be a ucPartnerAdatokViewModel here, because the result is used
            // without a null check.
            ucPartnerAdatokViewModel viewModell = DataContext as ucPartnerAdatokViewModel;
            viewModell.IsPartnerkodBlocked = true;
            // Any existing validation error is removed before the target is re-read, so the
            // partner code is validated again from a clean state; the same is done for the
            // auto-complete box.
            Validation.ClearInvalid(PartnerKodMezo.GetBindingExpression(TextBox.TextProperty));
            PartnerKodMezo.GetBindingExpression(TextBox.TextProperty).UpdateTarget();
            Validation.ClearInvalid(acbPartnerKod.GetBindingExpression(RadAutoCompleteBox.SearchTextProperty));
            acbPartnerKod.GetBindingExpression(RadAutoCompleteBox.SearchTextProperty).UpdateTarget();
        }

        #endregion

        private void SzallitasiMod_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // A change of delivery mode re-reads partner code, email and phone from their sources,
            // which runs their validation again with the new selection.
            PartnerKodMezo.GetBindingExpression(TextBox.TextProperty).UpdateTarget();
            EmailMezo.GetBindingExpression(TextBox.TextProperty).UpdateTarget();
            TelefonszamMezo.GetBindingExpression(TextBox.TextProperty).UpdateTarget();
        }

        private void PartnerKodMezo_LostFocus(object sender, RoutedEventArgs e)
        {
            (DataContext as ucPartnerAdatokViewModel).PartnerVM.PartnerKodLostFocus();
            // Forces a synchronous layout pass so the changes made by PartnerKodLostFocus are
            // measured before the handler returns.
            UpdateLayout();
        }

        private void RadAutoCompleteBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The condition checks cbKozteruletNev's selection, not the sender, and moves focus to
            // Hazszam only when an item is selected.
            if (cbKozteruletNev.SelectedItem != null)
            {
                System.Threading.ThreadPool.QueueUserWorkItem(a =>
                {
                    App.Current.Dispatcher.Invoke(() => { Hazszam.Focus(); });
                });
            }
        }
    }
}
