using System;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using Cimiratkitolto.Logic;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Controls
{
    /// <summary>
    /// A special type of <seealso cref="GridViewImageColumn"/> that lets you apply image filters on the displayed images.
    /// </summary>
    public class KuldemenyIranyImageFilterColumn : GridViewImageColumn
    {
        private static readonly BitmapImage Left;
        private static readonly BitmapImage Right;
        private static readonly BitmapImage Down;
        private static readonly BitmapImage Leftright;

        /// <summary>
        /// Initializes a new instance of the <see cref="KuldemenyIranyImageFilterColumn"/> class.
        /// </summary>
        static KuldemenyIranyImageFilterColumn()
        {
            // The images load once per type. A load failure is swallowed and leaves the field
            // null, so that direction shows an empty image.
            try
            {
                Left = new BitmapImage(new Uri("../Images/left.png", UriKind.Relative));
                Right = new BitmapImage(new Uri("../Images/right.png", UriKind.Relative));
                Down = new BitmapImage(new Uri("../Images/down.png", UriKind.Relative));
                Leftright = new BitmapImage(new Uri("../Images/leftright.png", UriKind.Relative));
            }
            catch
            { }
        }

        /// <summary>
        /// Gets the function that will provide the images for the grid column based on the provided data item which represents the row value.
        /// Displays only the Image specified by the <seealso cref="GridViewColumn.FilteringBinding"/>.
        /// </summary>
        protected override Func<object, object> FilteringDisplayFunc
        {
            // The filter list reuses the cell image logic, so filter entries show the same
            // direction icons.
            get { return ConvertUriStringToImage; }
        }

        /// <summary>
        /// Creates an image showing the shipment direction.
        /// </summary>
        /// <returns>The image for the given direction</returns>
        public static object ConvertUriStringToImage(object uriString)
        {
            // A new Image is created on each call because a WPF element can have only one visual
            // parent. The BitmapImage sources are shared.
            var image = new Image();
            BitmapImage source = null;

            // Only a KuldemenyIrany value is mapped. Any other value, including null, gives an
            // Image with no source.
            if (uriString is KuldemenyIrany)
            {
                switch ((KuldemenyIrany)uriString)
                {
                    // An enum value not listed here also leaves the source null.
                    case KuldemenyIrany.Inverz:
                        source = Left;
                        break;
                    case KuldemenyIrany.Lehivasos:
                        source = Down;
                        break;
                    case KuldemenyIrany.NormalInverzNelkul:
                        source = Right;
                        break;
                    case KuldemenyIrany.NormalInverzzel:
                        source = Leftright;
                        break;
                }
            }

            image.Source = source;
            return image;
        }
    }
}
