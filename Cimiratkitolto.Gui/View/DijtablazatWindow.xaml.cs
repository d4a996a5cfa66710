/*
 * Window for the fee table ("Díjtáblázat"). It opens itself as soon as it is constructed and shows
 * its hosting window in the taskbar with that title.
 */
using System;
using Telerik.Windows.Controls;
using System.Windows;

namespace Cimiratkitolto.Gui.View
{
    public partial class DijtablazatWindow : RadWindow
    {
        public DijtablazatWindow()
        {
            InitializeComponent();
            ShowInTaskbar(this, "Díjtáblázat");
        }

        /// <summary>
        /// The host Window is looked up only after Show. Its taskbar flag and title are then set on
        /// that host window, not on the RadWindow itself.
        /// </summary>
        public static void ShowInTaskbar(RadWindow control, String title)
        {
            control.Show();
            var window = control.ParentOfType<Window>();
            window.ShowInTaskbar = true;
            window.Title = title;
        }
    }
}
