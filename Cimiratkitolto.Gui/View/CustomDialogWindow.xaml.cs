/*
 * Dialog window that returns OK or Cancel as a nullable bool. It sets the result on the window and
 * also on any DataContext property named DialogResult of type bool?, and then it closes.
 */
using System.Reflection;
using System.Windows;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    public partial class CustomDialogWindow : RadWindow
    {
        public CustomDialogWindow()
        {
            InitializeComponent();
        }

        private void btnOk_Click(object sender, RoutedEventArgs e)
        {
            SetDialogResult(true);
            Close();
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            SetDialogResult(false);
            Close();
        }

        /// <summary>
        /// The DataContext property is written only if it exists with exactly the type bool?.
        /// Otherwise only the window's own DialogResult is set.
        /// </summary>
        private void SetDialogResult(bool? value)
        {
            if (DataContext != null)
            {
                var propInfo = DataContext.GetType().GetProperty("DialogResult", typeof(bool?));
                if (propInfo != null)
                {
                    propInfo.SetValue(DataContext, value, null);
                }
            }
            DialogResult = value;
        }

        /// <summary>
        /// Setting the size to NaN after loading lets the window size itself to its content.
        /// </summary>
        private void RadWindow_Loaded(object sender, RoutedEventArgs e)
        {
            this.Width = double.NaN;
            this.Height = double.NaN;
        }
    }
}
