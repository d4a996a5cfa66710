/*
 * Covers the adorned element with a filled rectangle: each render paints the Color brush, with no
 * outline, from the top-left corner over the adorner's DesiredSize, and then runs the base
 * rendering.
 */
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;

namespace Cimiratkitolto.Gui.Controls
{
    public class ModalAdorner : Adorner
    {
        /// <summary>
        /// The default brush is read from the running application's resources when this type is
        /// first initialized, so that resource must already be available before any ModalAdorner is
        /// created.
        /// </summary>
        public static readonly DependencyProperty ColorProperty =
          DependencyProperty.Register("Color", typeof(Brush), typeof(ModalAdorner),
              new PropertyMetadata(App.Current.Resources["ZoldSzinAtlatszo"]));

        public static readonly DependencyProperty OpacityProperty =
          DependencyProperty.Register("Opacity", typeof(double), typeof(ModalAdorner),
              new PropertyMetadata(0.7));

        private static readonly Point startPoint = new Point(0, 0);

        public Brush Color
        {
            get
            {
                return (Brush)GetValue(ColorProperty);
            }
            set
            {
                SetValue(ColorProperty, value);
            }
        }

        public double Opacity
        {
            get
            {
                return (double)GetValue(OpacityProperty);
            }
            set
            {
                SetValue(OpacityProperty, value);
            }
        }

        public ModalAdorner(UIElement adornerElement) : base(adornerElement)
        {
        }
        protected override void OnRender(DrawingContext drawingContext)
        {
            // DesiredSize comes from the last measure pass, so the painted area follows
            // measurement rather than the arranged RenderSize.
            drawingContext.DrawRectangle(this.Color, null, new Rect(startPoint,
                this.DesiredSize));
            base.OnRender(drawingContext);
        }
    }
}
