using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Cimiratkitolto.Gui.Controls
{
    /// <summary>
    /// Derived class of Border object that supports clipping of its child value.
    /// </summary>
    /// <value></value>
    /// <remarks>
    /// Border already contains the capability to clip its children
    /// (<see cref="System.Windows.UIElement.SnapsToDevicePixels"/>), however it
    /// does not clip on the RoundedCorners.  This class is designed to remedy
    /// this shortcoming be establishing a clipping region using a geometry
    /// calculations that take into account the RoundedCornders.
    /// </remarks>
    public class ClippingBorder : Border
    {
        public override UIElement Child
        {
            get { return base.Child; }
            set
            {
                // When the child is replaced, the old child gets back the Clip it had before. This
                // keeps the rounded clip from staying on a removed element.
                if (this.Child != value)
                {
                    if (this.Child != null)
                        this.Child.SetValue(UIElement.ClipProperty, this._oldClip);

                    // The new child's local Clip is saved before base.Child is set, so it can be
                    // restored when this child is replaced later.
                    this._oldClip = value != null ? value.ReadLocalValue(UIElement.ClipProperty) : null;

                    base.Child = value;
                }
            }
        }

        /// <summary>
        /// Renders the visual object if it is still part of the visual tree.
        /// </summary>
        /// <param name="dc">The drawing instructions for the visual.</param>
        /// <remarks>
        /// Approximates a clipping region by establishing a rectangular geometry
        /// and ajusting the radius to compensate for <see cref="Border.CornerRadius"/>.
        /// </remarks>
        protected override void OnRender(DrawingContext dc)
        {
            // The clip is recomputed on every render, so it follows the child's current RenderSize
            // and the border's CornerRadius.
            this.OnApplyChildClip();
            base.OnRender(dc);
        }
        /// <summary>
        /// Applies the rounded clipping geometry to the child element.
        /// </summary>
        /// <remarks>
        /// Approximates a clipping region by establishing a rectangular geometry
        /// and ajusting the radius to compensate for <see cref="Border.CornerRadius"/>.
        /// </remarks>
        protected virtual void OnApplyChildClip()
        {
            UIElement child = this.Child;
            if (child != null)
            {
                RectangleGeometry rectangle = this._clipRect;
                // All four corners use the top-left radius minus half the left border thickness,
                // and the result is never negative. For example, CornerRadius 10 with
                // BorderThickness 4 gives 8.
                rectangle.RadiusY = rectangle.RadiusX = Math.Max(0.0, CornerRadius.TopLeft - (BorderThickness.Left * 0.5));
                rectangle.Rect = new Rect(child.RenderSize);
                // The same geometry instance is assigned on every render, replacing any Clip the
                // child sets for itself while it is inside this border.
                child.Clip = this._clipRect;
            }
        }
        private readonly RectangleGeometry _clipRect = new RectangleGeometry();

        private object _oldClip;
    }
}
