namespace Cimiratkitolto.Gui.View
{
	using Cimiratkitolto.Gui.Controls;
	using Cimiratkitolto.Gui.ViewModel.Nemzetkozi;
	using Telerik.Windows.Controls;

	/// <summary>
	/// Interaction logic for ucNemzetkoziPartnerekControl.xaml.
	/// </summary>
	public partial class ucNemzetkoziPartnerekControl
    {
		/// <summary>
		/// Initializes a new instance of the <see cref="ucNemzetkoziPartnerekControl"/> class.
		/// </summary>
		public ucNemzetkoziPartnerekControl()
        {
            this.InitializeComponent();

            // At design time the grid state store and view models are unavailable, so none of the
            // runtime wiring below is attached.
            if (System.ComponentModel.DesignerProperties.GetIsInDesignMode(this))
            {
                return;
            }

			PartnerekGridView.Loaded += (o, e) =>
			{
				// The saved layout is restored before the save handlers exist, so applying it does
				// not immediately write it back.
				PartnerekGridView.LoadState("NEMZETKOZI_PARTNER_GRID_OSSZLOP_SORREND");

				PartnerekGridView.ColumnReordered += (o2, e2) =>
				{
					PartnerekGridView.SaveState("NEMZETKOZI_PARTNER_GRID_OSSZLOP_SORREND");
				};

				PartnerekGridView.ColumnWidthChanged += (o2, e2) =>
				{
					PartnerekGridView.SaveState("NEMZETKOZI_PARTNER_GRID_OSSZLOP_SORREND");
				};
			};

			// Add handlers.
			this.DataContextChanged += (o, a) =>
			{
				// Unsubscribing from the old view model keeps it from scrolling this control after
				// the DataContext is replaced.
				if (a.OldValue is ucNemzetkoziPartnerekViewModel oldModel)
				{
					oldModel.MoveToPostionEvent -= this.ImportalandoPartnerek_MoveToItem;
				}

				if (a.NewValue is ucNemzetkoziPartnerekViewModel modelPartnerAdatok)
				{
					modelPartnerAdatok.ReloadPartnerAdatokControl = (ucNemzetkoziPartnerAdatokViewModel model) =>
					{
						var ctr = new ucNemzetkoziPartnerAdatokControl();
						// The DataContext is assigned only once the panel has loaded, and a new
						// panel replaces the old one on every reload.
						ctr.Loaded += (o2, a2) =>
						{
							ctr.DataContext = model;
						};

						this.ContPartnerAdatokView.Content = ctr;
					};

					modelPartnerAdatok.MoveToPostionEvent += this.ImportalandoPartnerek_MoveToItem;
				}
			};
        }

		private void ImportalandoPartnerek_MoveToItem(object sender, Cimiratkitolto.Gui.ViewModel.MoveToPostionEventArgs e)
		{
			this.MoveToItem(e.MoveToItem);
		}

		/// <summary>
		/// Move to item.
		/// </summary>
		/// <param name="item">Item to move.</param>
		private void MoveToItem(object item)
		{
			if (this.ImportalandoPartnerek != null && this.ImportalandoPartnerek.Columns != null)
			{
				// Scrolling uses the first column, so it is skipped when the columns collection is
				// null; the row is selected only after it has been realized.
				this.ImportalandoPartnerek.ScrollIntoViewAsync(item, this.ImportalandoPartnerek.Columns[0], (System.Windows.FrameworkElement f) =>
				{
					if (f is Telerik.Windows.Controls.GridView.GridViewRow row)
					{
						row.IsSelected = true;
					}

					if (this.DataContext is ucNemzetkoziPartnerekViewModel p)
					{
						// The view model gets the scrolled-to item as a single-element selection,
						// whatever the grid reported.
						p.SetKivalasztottImportalandoCimadatok(new System.Collections.ObjectModel.ObservableCollection<object> { item });
					}
				},
				() =>
				Cimiratkitolto.Logic.Common.Logolas.Instance.Error("Nem sikerült a scroll!"));
			}
		}

		/// <summary>
		/// Handles the SelectionChanged event of the RadGridView control.
		/// </summary>
		/// <param name="sender">The object in which the event is occured.</param>
		/// <param name="e">The event of the RadGridView control.</param>
		private void RadGridView_SelectionChanged(object sender, Telerik.Windows.Controls.SelectionChangeEventArgs e)
		{
			if (this.DataContext is ucNemzetkoziPartnerekViewModel model)
			{
				// The grid's live SelectedItems collection is passed on rather than the event's
				// added or removed items.
				model.SetKivalasztottCimadatok(this.PartnerekGridView.SelectedItems);
			}
		}

		/// <summary>
		/// Handles the SelectionChanged event of the ImportalandoPartnerek control.
		/// </summary>
		/// <param name="sender">The object in which the event is occured.</param>
		/// <param name="e">The event of the ImportalandoPartnerek control.</param>
		private void ImportalandoPartnerek_SelectionChanged(object sender, Telerik.Windows.Controls.SelectionChangeEventArgs e)
		{
			if (this.DataContext is ucNemzetkoziPartnerekViewModel model)
			{
				model.SetKivalasztottImportalandoCimadatok(this.ImportalandoPartnerek.SelectedItems);
			}
		}
    }
}
