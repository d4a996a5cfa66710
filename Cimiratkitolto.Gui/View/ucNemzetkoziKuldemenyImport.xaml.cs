/*
 * A grid of international shipments to import, kept in step with its
 * ucNemzetkoziKuldemenyImportViewModel in both directions: the model's MoveToPostionEvent scrolls
 * to and selects an item, a double-click runs the edit button's command, and after a user sort the
 * new row order goes back to the model keyed by each shipment's Sorszam.
 */
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic.Common;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace Cimiratkitolto.Gui.View
{
	public partial class ucNemzetkoziKuldemenyImport : UserControl
	{
		#region Constructor

		public ucNemzetkoziKuldemenyImport()
		{
			InitializeComponent();
			// Moving the handler from the old model to the new one on every data context change
			// stops a replaced model from still driving this grid.
			DataContextChanged += (o, a) =>
			{
				if (a.OldValue is ucNemzetkoziKuldemenyImportViewModel oldVM)
				{
					oldVM.MoveToPostionEvent -= ImportalandoKuldemenyek_MoveToItem;
				}

				if (a.NewValue is ucNemzetkoziKuldemenyImportViewModel vm)
				{
					vm.MoveToPostionEvent += ImportalandoKuldemenyek_MoveToItem;
				}
			};
		}

		#endregion

		#region Events handler

		private void ImportalandoKuldemenyek_MoveToItem(object sender, MoveToPostionEventArgs e)
		{
			MoveToItem(e.MoveToItem);
		}

		private void importKuldemenyek_MouseDoubleClick(object sender, MouseButtonEventArgs e)
		{
			btnModosit.Command.Execute(null);
		}

		private void importKuldemenyek_Sorted(object sender, GridViewSortedEventArgs e)
		{
			Dictionary<int, int> KuldemenyArrangement = new Dictionary<int, int>();
			foreach (var item in importKuldemenyek.Items)
			{
				if (item is Logic.NemzetkoziKuldemeny importedItem)
				{
					// Maps Sorszam to the item's position in the sorted grid, and Add throws if
					// two shipments share a Sorszam.
					KuldemenyArrangement.Add(importedItem.Sorszam, importKuldemenyek.Items.IndexOf(item));
				}
			}

			if (DataContext is ucNemzetkoziKuldemenyImportViewModel vm)
			{
				vm.OrderKuldemenyList(KuldemenyArrangement);
			}
		}

		#endregion

		/// <summary>
		/// Scrolls using the first column. On success the realized row is selected, and on failure
		/// the callback only writes to the log.
		/// </summary>
		private void MoveToItem(object item)
		{
			if (importKuldemenyek != null && importKuldemenyek.Columns != null)
			{
				// Scroll to the specified item and set it to selected
				importKuldemenyek.ScrollIntoViewAsync(item, importKuldemenyek.Columns[0], (f) =>
				{
					if (f is GridViewRow row)
					{
						row.IsSelected = true;
						return;
					}
				}, () =>
				{
					Logolas.Instance.Error("Nem sikerült a scroll!");
				});
			}
		}
	}
}
