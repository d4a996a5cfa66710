/*
 * Code-behind for a Telerik RadGridView that lists NemzetkoziKuldemeny items. The grid's column
 * layout is restored under one fixed key when the grid loads, and saved again whenever a column is
 * reordered or resized. While the control is visible, App.KeyboardScan input selects the rows
 * whose UgyfelAdat1 or UgyfelAdat2 equals the scanned text, and then the view model is asked to
 * print. The view model drives selection through two weak events, which the view handles via
 * ReceiveWeakEvent. Those listeners move with each DataContext change, and any pending
 * _selectedItems is applied once.
 */
using Cimiratkitolto.Gui.Controls;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.ViewModel.Nemzetkozi;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace Cimiratkitolto.Gui.View
{
	public partial class ucNemzetkoziKuldemenyListaView : UserControl, IWeakEventListener
	{
		public ucNemzetkoziKuldemenyListaView()
		{
			InitializeComponent();

			// The save handlers are attached inside Loaded, after LoadState. From then on, each
			// column reorder or width change writes the layout back under the same key that
			// LoadState read.
			RadGridView.Loaded += (o, e) =>
			{
				RadGridView.LoadState("NEMZETKOZI_KULDEMENY_GRID_OSSZLOP_SORREND");
				this.RadGridView.ColumnReordered += (o2, e2) =>
				{
					RadGridView.SaveState("NEMZETKOZI_KULDEMENY_GRID_OSSZLOP_SORREND");
				};

				this.RadGridView.ColumnWidthChanged += (o2, e2) =>
				{
					RadGridView.SaveState("NEMZETKOZI_KULDEMENY_GRID_OSSZLOP_SORREND");
				};
			};

			// Scan input is subscribed only while the control is visible and unsubscribed when it
			// is hidden, so a hidden instance does not change its selection on a scan.
			this.IsVisibleChanged += VisibleChanged;

			// Only the selection-change listener is registered here;
			// RadGridView_DataContextChanged registers both listeners for each new DataContext.
			if (this.DataContext != null)
			{
				NemzetkoziKuldemenyListaViewModel.SelectionChangeRequestedEventManager.AddListener(this.DataContext, this);
			}
		}

		private void VisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			if ((bool)e.NewValue)
			{
				App.Current.KeyboardScan += Current_KeyboardScan;
			}
			else
			{
				App.Current.KeyboardScan -= Current_KeyboardScan;
			}
		}
		/// <summary>
		/// Executing this command clears the grid selection; it can execute only when at least one
		/// row is selected.
		/// </summary>
		public static RoutedCommand ClearSelectionCommand = new RoutedCommand();
		private void ExecutedClearSelectionCommand(object sender, ExecutedRoutedEventArgs e)
		{
			this.RadGridView.SelectedItems.Clear();
		}

		private void CanExecuteClearSelectioncommand(object sender, CanExecuteRoutedEventArgs e)
		{
			e.CanExecute = this.RadGridView != null && this.RadGridView.SelectedItems.Count > 0;
		}

		protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
		{
			base.OnGotKeyboardFocus(e);

			// When the focus scope has no focused element, or a RadButton holds it, logical focus
			// is moved to the grid. The same applies to keyboard focus when the new focus is null
			// or a RadButton.
			var oldFocusedElement = FocusManager.GetFocusedElement(this);
			if (oldFocusedElement == null || oldFocusedElement is RadButton)
			{
				FocusManager.SetFocusedElement(this, this.RadGridView);
			}

			var newFocusedElement = e.NewFocus;
			if (newFocusedElement == null || newFocusedElement is RadButton)
			{
				this.RadGridView.Focus();
			}
		}

		/// <summary>
		/// The selection is cleared first, even for an empty buffer, in which case nothing is
		/// selected and nothing is printed. Matching uses exact, case-sensitive string equality,
		/// every matching row is selected, and only the first match is scrolled to. The print call
		/// runs whenever the buffer is non-empty, even if no row matched.
		/// </summary>
		void Current_KeyboardScan(object sender, App.KeyboardScanEventArgs e)
		{
			bool isFirst = false;
			NemzetkoziKuldemeny vmSelectedItem = null;
			this.RadGridView.SelectedItems.Clear();
			if (!String.IsNullOrEmpty(e.Buffer))
			{
				foreach (NemzetkoziKuldemeny item in this.RadGridView.Items)
				{
					if (String.Equals(item.UgyfelAdat1, e.Buffer) || String.Equals(item.UgyfelAdat2, e.Buffer))
					{
						if (!isFirst)
						{
							isFirst = true;
							vmSelectedItem = item;
						}
						this.RadGridView.SelectedItems.Add(item);
					}
				}

				if (vmSelectedItem != null)
				{
					ScrollItemIntoView(vmSelectedItem, this.RadGridView.Items);
				}

				if (this.DataContext is NemzetkoziKuldemenyListaViewModel)
				{
					(this.DataContext as NemzetkoziKuldemenyListaViewModel).VonalkodOlvasoAutomatikusNyomtatasa();
				}
			}
		}

		void RadGridView_SelectionChanged(object sender, Telerik.Windows.Controls.SelectionChangeEventArgs e)
		{
			var vm = this.DataContext as NemzetkoziKuldemenyListaViewModel;
			if (vm != null)
			{
				// Reports the selected count, or 0 when SelectedItems is null.
				vm.KuldemenySelectionChanged(this.RadGridView.SelectedItems != null ? this.RadGridView.SelectedItems.Count : 0);
			}
		}

		/// <summary>
		/// Fills the caller's list in the grid's row order rather than in the order the rows were
		/// selected.
		/// </summary>
		void SelectedItemsRequested(object sender, NemzetkoziKuldemenyListaViewModel.SelectedItemsRequestedEventArgs e)
		{
			e.SelectedItems.Clear();
			foreach (var item in this.RadGridView.Items)
			{
				if (this.RadGridView.SelectedItems.Contains(item))
				{
					e.SelectedItems.Add((NemzetkoziKuldemeny)item);
				}
			}
		}

		void SelectionChangeRequested(object sender, NemzetkoziKuldemenyListaViewModel.SelectionChangeRequestedEventArgs e)
		{
			ModifySelection(e.Mode, e.KezdoSorszam, e.ZaroSorszam, e.Kuldemenyek);
		}

		void ModifySelection(CsoportosKijelolesMode mode, int kezdoSorszam, int zaroSorszam, IEnumerable<NemzetkoziKuldemeny> kuldemenyek)
		{
			switch (mode)
			{
				case CsoportosKijelolesMode.Aktualistol:
					{
						// When nothing is selected IndexOf returns -1, and then no row is
						// selected.
						int selectedIndex = this.RadGridView.Items.IndexOf(this.RadGridView.SelectedItem);
						this.RadGridView.SelectedItems.Clear();

						for (int i = selectedIndex; i >= 0 && i < this.RadGridView.Items.Count; i++)
						{
							this.RadGridView.SelectedItems.Add(this.RadGridView.Items[i]);
						}
					}
					break;
				case CsoportosKijelolesMode.Aktualisig:
					{
						// Selects the rows before the current one and excludes the current row.
						// With selectedIndex 3 this gives rows 0, 1 and 2; with -1 or 0 nothing is
						// selected.
						int selectedIndex = this.RadGridView.Items.IndexOf(this.RadGridView.SelectedItem);
						this.RadGridView.SelectedItems.Clear();
						for (int i = 0; i < selectedIndex; i++)
						{
							this.RadGridView.SelectedItems.Add(this.RadGridView.Items[i]);
						}
					}
					break;
				// The row numbers are 1-based and inclusive. With kezdoSorszam 2, zaroSorszam 5
				// and 10 rows, indexes 1 to 4 are selected. The end is clamped to the row count
				// and the start to 0. If the start is past the end of the list, the selection is
				// left unchanged. If zaroSorszam is below kezdoSorszam, the selection ends up
				// empty.
				case CsoportosKijelolesMode.SorszamTartomany:
					if ((kezdoSorszam - 1) <= this.RadGridView.Items.Count)
					{
						this.RadGridView.SelectedItems.Clear();
						for (int i = Math.Max(kezdoSorszam - 1, 0); i < Math.Min(this.RadGridView.Items.Count, zaroSorszam); i++)
						{
							this.RadGridView.SelectedItems.Add(this.RadGridView.Items[i]);
						}

					}
					break;
				case CsoportosKijelolesMode.Osszes:
					this.RadGridView.SelectAll();
					break;
				// Items are matched by Id against viewModel.Kuldemenyek, so the instances actually
				// in the list get selected. Ids with no match are skipped, and a null list leaves
				// the selection unchanged.
				case CsoportosKijelolesMode.Egyedi:
					if (kuldemenyek != null)
					{
						this.RadGridView.SelectedItems.Clear();
						foreach (NemzetkoziKuldemeny k in kuldemenyek)
						{
							NemzetkoziKuldemenyListaViewModel viewModel = RadGridView.DataContext as NemzetkoziKuldemenyListaViewModel;
							if (viewModel != null)
							{
								NemzetkoziKuldemeny kd = viewModel.Kuldemenyek.FirstOrDefault(kd2 => kd2.Id == k.Id);
								if ((object)kd != null)
								{
									this.RadGridView.SelectedItems.Add(kd);
								}
							}
						}
					}
					break;
				case CsoportosKijelolesMode.Semelyik:
					this.RadGridView.SelectedItems.Clear();
					break;
				default:
					break;
			}
		}

		private void RadGridView_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			// The old view model's listeners are removed before the new one's are added, so
			// requests from the detached view model no longer reach this view.
			if (e.OldValue != null)
			{
				NemzetkoziKuldemenyListaViewModel.SelectionChangeRequestedEventManager.RemoveListener(e.OldValue, this);
				NemzetkoziKuldemenyListaViewModel.SelectedItemsRequestedEventManager.RemoveListener(e.OldValue, this);
			}

			if (e.NewValue != null)
			{
				App.Current.ActivateMainWindow();

				this.Focus();

				var radGridView = sender as RadGridView;
				if (radGridView != null)
				{
					radGridView.Focus();
				}

				NemzetkoziKuldemenyListaViewModel.SelectionChangeRequestedEventManager.AddListener(e.NewValue, this);
				NemzetkoziKuldemenyListaViewModel.SelectedItemsRequestedEventManager.AddListener(e.NewValue, this);

				var viewModel = e.NewValue as NemzetkoziKuldemenyListaViewModel;
				// A pending _selectedItems is consumed exactly once: it is selected and its first
				// item scrolled to, then it is set to null even when Kuldemenyek is null.
				// Otherwise the view only scrolls to KivalasztottKuldemeny.
				if (viewModel != null && viewModel._selectedItems != null)
				{
					if (viewModel.Kuldemenyek != null)
					{
						var firstSelectedItem = viewModel._selectedItems.FirstOrDefault();

						ModifySelection(CsoportosKijelolesMode.Egyedi, 0, 0, viewModel._selectedItems);

						ScrollItemIntoView(firstSelectedItem, viewModel.Kuldemenyek);
					}

					viewModel._selectedItems = null;
				}
				else
				{
					var viewModel2 = e.NewValue as NemzetkoziKuldemenyListaViewModel;
					if (viewModel2 != null && viewModel2.KivalasztottKuldemeny != null)
					{
						var lastItem = viewModel2.KivalasztottKuldemeny;

						ScrollItemIntoView(lastItem, viewModel2.Kuldemenyek);
					}
				}
			}
		}

		/// <summary>
		/// Finds the first item with the same Id in the given list and scrolls the grid to that
		/// index. It does nothing for a null item or when no Id matches.
		/// </summary>
		private void ScrollItemIntoView(NemzetkoziKuldemeny selectedKuldemeny, IList items)
		{
			if ((object)selectedKuldemeny == null)
			{
				return;
			}

			NemzetkoziKuldemeny k = null;
			int foundIndex = -1;
			for (int i = 0; i < items.Count; ++i)
			{
				k = items[i] as NemzetkoziKuldemeny;
				if ((object)k != null && k.Id == selectedKuldemeny.Id)
				{
					foundIndex = i;
					break;
				}
			}

			if (foundIndex >= 0)
			{
				this.RadGridView.ScrollIndexIntoView(foundIndex);
			}
		}

		private void Hyperlink_navigate(object sender, System.Windows.Navigation.RequestNavigateEventArgs e)
		{
			// A null Uri is ignored; otherwise the link's original text is handed to
			// Browser.OpenNyomkovetesLink.
			if (e.Uri != null)
			{
				Browser browser = new Cimiratkitolto.Logic.Common.Browser();

				browser.OpenNyomkovetesLink(e.Uri.OriginalString);
			}
		}

		#region IWeakEventListener Members

		/// <summary>
		/// Returns true only for the two known managers; returning false tells the weak event
		/// manager that the event was not handled.
		/// </summary>
		public bool ReceiveWeakEvent(Type managerType, object sender, EventArgs e)
		{
			if (managerType == typeof(NemzetkoziKuldemenyListaViewModel.SelectionChangeRequestedEventManager))
			{
				SelectionChangeRequested(sender, (NemzetkoziKuldemenyListaViewModel.SelectionChangeRequestedEventArgs)(object)e);
			}
			else if (managerType == typeof(NemzetkoziKuldemenyListaViewModel.SelectedItemsRequestedEventManager))
			{
				SelectedItemsRequested(sender, (NemzetkoziKuldemenyListaViewModel.SelectedItemsRequestedEventArgs)(object)e);
			}
			else
			{
				return false;
			}
			return true;
		}

		#endregion

		/// <summary>
		/// Copies the clicked button's CommandParameter, as text, to the clipboard.
		/// </summary>
		private void CopyToClipboard_Click(object sender, RoutedEventArgs e)
		{
			Clipboard.SetText((sender as RadButton).CommandParameter.ToString());
		}
	}
}
