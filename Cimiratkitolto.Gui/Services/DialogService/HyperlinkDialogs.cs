/*
 * Builds two message-box contents as StackPanels, each holding a message TextBlock above a
 * TextBlock that carries a hyperlink. All visible texts come from Lokalizacio. Clicking a link
 * passes its address to Process.Start.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using Telerik.Windows.Controls;
using System.Diagnostics;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    /// <summary>
    /// Üzenet ablak hiperhivatkozásos üzenetének osztálya.
    /// </summary>
    public static class HyperlinkDialogs
    {
        /// <summary>
        /// Létrehoz egy üzenet ablakot.
        /// </summary>
        /// <param name="message">Az üzenet szövege.</param>
        /// <returns>Az üzenet ablak.</returns>
        public static StackPanel TrackingNumber(string message)
        {
            // The panel shows the message first and the link line second, in the order the
            // children are added at the end.
            StackPanel stackPanel = new StackPanel();
            TextBlock messageTextBlock = new TextBlock();
            TextBlock linkTextBlock = new TextBlock();
            Hyperlink hyperLink = new Hyperlink() { NavigateUri = new Uri("https://www.mailservice.example/ugyfelszolgalat/webform/ragszam_igenyles") };

            messageTextBlock.Text = message;
            // Text is set before the inline is added, so the hyperlink appears after the localized
            // lead-in on the same line.
            linkTextBlock.Text = Lokalizacio.Instance.GetUIString("RAGSZAM_IGENY");
            
            hyperLink.Inlines.Add(Lokalizacio.Instance.GetUIString("HONLAP"));
            linkTextBlock.Inlines.Add(hyperLink);

            // Outside a navigation host a Hyperlink does not open its address by itself, so this
            // handler hands it to Process.Start.
            hyperLink.RequestNavigate += (sender, e) => { Process.Start(e.Uri.ToString()); };

            stackPanel.Children.Add(messageTextBlock);
            stackPanel.Children.Add(linkTextBlock);

            return stackPanel;
        }

        /// <summary>
        /// Builds the startup error content: the message, then a line in which the link sits
        /// between two localized text parts.
        /// </summary>
        public static StackPanel StartingErrorPage()
        {
            StackPanel stackPanel = new StackPanel();
            TextBlock messageTextBlock = new TextBlock();
            TextBlock linkTextBlock = new TextBlock();

            // Unlike TrackingNumber, every lookup here passes the current culture explicitly.
            messageTextBlock.Text = Lokalizacio.Instance.GetUIString("STARTING_ERROR", System.Globalization.CultureInfo.CurrentCulture);

            Hyperlink hyperLink = new Hyperlink() { NavigateUri = new Uri("https://mailservice.example/ujcimirat") };
            hyperLink.Inlines.Add(Lokalizacio.Instance.GetUIString("HOMEPAGE", System.Globalization.CultureInfo.CurrentCulture));

            // Text supplies the first run, then the hyperlink and MORE_INFO_2 are appended, giving
            // lead-in, link and trailing text in one line.
            linkTextBlock.Text = Lokalizacio.Instance.GetUIString("MORE_INFO_1", System.Globalization.CultureInfo.CurrentCulture);
            linkTextBlock.Inlines.Add(hyperLink);
            linkTextBlock.Inlines.Add(Lokalizacio.Instance.GetUIString("MORE_INFO_2", System.Globalization.CultureInfo.CurrentCulture));

            hyperLink.RequestNavigate += (sender, e) => { Process.Start(e.Uri.ToString()); };

            stackPanel.Children.Add(messageTextBlock);
            stackPanel.Children.Add(linkTextBlock);

            return stackPanel;
        }
    }
}
