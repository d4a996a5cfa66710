/*
 * Code-behind for an email status view in which one grid (RGVLista) shows one of the
 * EmailManager's lists, chosen through the outlook bar, and three list boxes narrow it to one
 * message type through a filter on the Tipus2 column. Resending selected emails goes through a
 * confirmation dialog, and on OK each selected email is cloned, queued with AddEmail and removed
 * from the error or processed list the grid is showing. A second grid (KozvetlenBekuldesLista)
 * holds direct-submission items, and resending one builds a generator for it, drops it from
 * efjUploadList and starts it on the direct channel. Wizard requests from those generators are
 * raised again as EfjWizardRequested for the hosting window, while ucEmailPici only loads its
 * markup.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using Cimiratkitolto.Model;
using System.Windows;
using Cimiratkitolto.Logic.Efj;
using Cimiratkitolto.Logic.Common;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucEmailNagy.xaml
    /// </summary>
    public partial class ucEmailNagy : UserControl
    {
        public ucEmailNagy()
        {
            InitializeComponent();
        }

        private void RadButton_Click(object sender, RoutedEventArgs e)
        {
            // With nothing selected no dialog appears, and the resend itself happens only in
            // OnConfirmClosed once the dialog closes.
            if (RGVLista.SelectedItems.Count > 0)
            {
                DialogParameters parameters = new DialogParameters()
                {
                    Owner = App.Current.MainWindow,
                    Content = Lokalizacio.Instance.GetUIString("UJRAKULDES_MEGEROSITES"),
                    OkButtonContent = Lokalizacio.Instance.GetUIString("CONFIRM"),
                    CancelButtonContent = Lokalizacio.Instance.GetUIString("CANCEL"),
                    Header = Lokalizacio.Instance.GetUIString("CONFIRM")
                };
                parameters.Closed += OnConfirmClosed;
                RadWindow.Confirm(parameters);
            }
        }

        private void OnConfirmClosed(object sender, WindowClosedEventArgs e)
        {
            // DialogResult is a nullable bool, so Cancel or closing the dialog any other way
            // resends nothing.
            if (e.DialogResult == true)
            {
                // ToList takes a snapshot so that removing items from the bound list inside the
                // loop does not change the collection being enumerated.
                foreach (Email item in RGVLista.SelectedItems.ToList())
                {
                    // The clone is what gets queued, while the original object is the one removed
                    // from the displayed list below.
                    Email clone = (Email)item.Clone();
                    App.Current.EmailManager.AddEmail(clone);
                    // A reference comparison picks the list to remove from, and when the queue
                    // list (feldolgozandoLista) is showing nothing is removed.
                    if (RGVLista.ItemsSource == App.Current.EmailManager.hibaLista)
                    {
                        App.Current.EmailManager.hibaLista.Remove(item);
                    }
                    else if (RGVLista.ItemsSource == App.Current.EmailManager.feldolgozottLista)
                    {
                        App.Current.EmailManager.feldolgozottLista.Remove(item);
                    }
                    // Clears the type list boxes and the Tipus2 filter after every resent item.
                    ListaNullazo();
                }
            }
        }

        private void btnKozvetlenUjrakuldes_Click(object sender, RoutedEventArgs e)
        {
            if (KozvetlenBekuldesLista.SelectedItems.Count > 0)
            {
                DialogParameters parameters = new DialogParameters()
                {
                    Owner = App.Current.MainWindow,
                    Content = Lokalizacio.Instance.GetUIString("UJRAKULDES_MEGEROSITES"),
                    OkButtonContent = Lokalizacio.Instance.GetUIString("CONFIRM"),
                    CancelButtonContent = Lokalizacio.Instance.GetUIString("CANCEL"),
                    Header = Lokalizacio.Instance.GetUIString("CONFIRM")
                };
                parameters.Closed += OnKozvetlenUjrakuldesConfirmClosed;
                RadWindow.Confirm(parameters);
            }
        }

        private void OnKozvetlenUjrakuldesConfirmClosed(object sender, WindowClosedEventArgs e)
        {
            if (e.DialogResult == true)
            {
                foreach (IFeladojegyzek item in KozvetlenBekuldesLista.SelectedItems.ToList())
                {
                    IGenerator efjGenerator;
                    // This is an exact type check, so only Logic.Feladojegyzek gets the domestic
                    // Generator and every other type goes to NemzetkoziGenerator through an 'as'
                    // cast.
                    if (item.GetType() == typeof(Logic.Feladojegyzek))
                    {
                        efjGenerator = new Logic.Efj.Generator(item as Logic.Feladojegyzek);
                    }
                    else
                    {
                        efjGenerator = new NemzetkoziGenerator(item as Logic.NemzetkoziFeladojegyzek);
                    }
                    // The handler is attached before Start so that a wizard request raised while
                    // the generator starts still reaches the host.
                    efjGenerator.WizardRequested += efjGenerator_WizardRequested;
                    // The item leaves the upload list before its generator starts.
                    App.Current.EmailManager.efjUploadList.Remove(item);
                    efjGenerator.Start(EfjCsatorna.Kozvetlen);
                }
            }
        }

        private void efjGenerator_WizardRequested(object sender, WizardRequestedEventArgs e)
        {
            OnEfjWizardRequested(e.Generator);
        }

        public event EventHandler<WizardRequestedEventArgs> EfjWizardRequested;

        protected void OnEfjWizardRequested(IGenerator generator)
        {
            // With no subscribers this does nothing.
            EfjWizardRequested?.Invoke(this, new WizardRequestedEventArgs(generator));
        }

        private void outlookBar_SelectionChanged(object sender, RadSelectionChangedEventArgs e)
        {
            // The item's Tag string picks the grid's source, and an unrecognised tag leaves the
            // current source in place.
            switch ((outlookBar.SelectedItem as RadOutlookBarItem).Tag as string)
            {
                case "Hiba":
                    RGVLista.ItemsSource = App.Current.EmailManager.hibaLista;
                    ListaNullazo();
                    break;
                case "Sor":
                    RGVLista.ItemsSource = App.Current.EmailManager.feldolgozandoLista;
                    ListaNullazo();
                    break;
                case "Sent":
                    RGVLista.ItemsSource = App.Current.EmailManager.feldolgozottLista;
                    ListaNullazo();
                    break;
                default:
                    break;
            }
            // The grid's selection is cleared in every case, including the default one.
            RGVLista.UnselectAll();
        }

        /// <summary>
        /// Resets the three type list boxes to no selection and removes the type filter, so the
        /// grid shows the whole chosen list again.
        /// </summary>
        private void ListaNullazo()
        {
            SorbanLista.SelectedIndex = -1;
            SikeresLista.SelectedIndex = -1;
            SikertelenLista.SelectedIndex = -1;
            RGVLista.Columns["Tipus2"].ClearFilters();
        }

        private void Lista_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The guard ignores the -1 index that ListaNullazo sets, so resetting the boxes does
            // not apply a new filter.
            if ((sender as ListBox).SelectedIndex > -1)
            {
                string szuroSzoveg = "";
                // The index maps to a type name, so for example index 2 filters the grid to rows
                // whose Tipus2 is exactly "Cimirat".
                switch ((sender as ListBox).SelectedIndex)
                {
                    case 0:
                        szuroSzoveg = "Szallitas_elorejelzes";
                        break;
                    case 1:
                        szuroSzoveg = "Szallitas_megrendeles";
                        break;
                    case 2:
                        szuroSzoveg = "Cimirat";
                        break;
                    case 3:
                        szuroSzoveg = "EFJ";
                        break;
                    case 4:
                        szuroSzoveg = "Tajekoztato";
                        break;
                    default:
                        break;
                }

                // Notifications are suspended so that clearing every column filter and setting the
                // new one cause a single refresh instead of one per change.
                RGVLista.FilterDescriptors.SuspendNotifications();

                foreach (var item in RGVLista.Columns)
                {
                    item.ClearFilters();
                }

                RGVLista.Columns["Tipus2"].ClearFilters();
                IColumnFilterDescriptor filterDescriptor = RGVLista.Columns["Tipus2"].ColumnFilterDescriptor;
                // This inner suspension groups the operator, value and case-sensitivity changes
                // into one filter update.
                filterDescriptor.SuspendNotifications();
                filterDescriptor.FieldFilter.Filter1.Operator = FilterOperator.IsEqualTo;
                filterDescriptor.FieldFilter.Filter1.Value = szuroSzoveg;
                filterDescriptor.FieldFilter.Filter1.IsCaseSensitive = true;
                filterDescriptor.ResumeNotifications();

                RGVLista.FilterDescriptors.ResumeNotifications();
            }
        }

        private void RGVLista_DistinctValuesLoading(object sender, GridViewDistinctValuesLoadingEventArgs e)
        {
        }
    }

    /// <summary>
    /// Interaction logic for ucEmailPici.xaml
    /// </summary>
    public partial class ucEmailPici : UserControl
    {
        public ucEmailPici()
        {
            InitializeComponent();
        }
    }
}
