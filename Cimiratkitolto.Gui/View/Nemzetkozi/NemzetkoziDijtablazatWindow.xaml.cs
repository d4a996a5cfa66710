/*
 * Opens a rate table window as soon as it is constructed and gives it a taskbar entry with a
 * localized title.
 */
using Cimiratkitolto.Logic.Common;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View.Nemzetkozi
{
    public partial class NemzetkoziDijtablazatWindow : RadWindow
    {
        public NemzetkoziDijtablazatWindow()
        {
            InitializeComponent();

            ShowInTaskbar(this, Lokalizacio.Instance.GetUIString("NEMZETKOZIDIJTABLAZAT"));
        }

        public static void ShowInTaskbar(RadWindow control, string title)
        {
            // Show runs before the parent lookup so that the hosting Window can be found.
            control.Show();
            var win = control.ParentOfType<System.Windows.Window>();
            win.ShowInTaskbar = true;
            win.Title = title;
        }
    }
}
