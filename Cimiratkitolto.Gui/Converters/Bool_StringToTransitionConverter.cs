/*
 * Picks a Telerik transition provider for a multi-binding: values[1] names the transition, and
 * values[0] is a bool that chooses the forward or backward variant for the directional
 * transitions. The providers are settable properties, and Convert returns whichever one matches,
 * which is null if that property was never assigned. Conversion runs one way only.
 */
using System;
using System.Windows.Data;
using Telerik.Windows.Controls.TransitionControl;

namespace Cimiratkitolto.Gui.Converters
{
    public class Bool_StringToTransitionConverter : IMultiValueConverter
    {
        public TransitionProvider TRFade { get; set; }

        public TransitionProvider TRFlipWrap { get; set; }

        public TransitionProvider TRLinearFadeForward { get; set; }

        public TransitionProvider TRLinearFadeBackward { get; set; }

        public TransitionProvider TRMotionBlurredZoomForward { get; set; }

        public TransitionProvider TRMotionBlurredZoomBackward { get; set; }

        public TransitionProvider TRRollForward { get; set; }

        public TransitionProvider TRRollBackward { get; set; }

        public TransitionProvider TRSlideAndZoomForward { get; set; }

        public TransitionProvider TRSlideAndZoomBackward { get; set; }

        public TransitionProvider TRWave { get; set; }

        public TransitionProvider TRLayoutClip { get; set; }

        public TransitionProvider TRPerspectiveRotationForward { get; set; }

        public TransitionProvider TRPerspectiveRotationBackward { get; set; }

        public TransitionProvider TRPixelate { get; set; }

        #region IMultiValueConverter Members
        /// <summary>
        /// Convert needs at least two values, because reading values[0] and values[1] throws on a
        /// shorter array. Both values must also have the expected types, otherwise null is
        /// returned.
        /// </summary>
        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (values[0] is bool && values[1] is string)
            {
                switch ((string)values[1])
                {
                    // Names without a direction ignore the bool, so {false, "Fade"} and {true,
                    // "Fade"} both return TRFade.
                    case "Fade":
                        return this.TRFade;
                    case "FlipWrap":
                        return this.TRFlipWrap;
                    case "LinearFade":
                        // For example, {false, "LinearFade"} returns TRLinearFadeBackward and
                        // {true, "LinearFade"} returns TRLinearFadeForward. Roll,
                        // MotionBlurredZoom, SlideAndZoom and PerspectiveRotation follow the same
                        // pattern.
                        bool isForward0 = (bool)values[0];
                        if (!isForward0)
                        {
                            return this.TRLinearFadeBackward;
                        }
                        else
                        {
                            return this.TRLinearFadeForward;
                        }
                    case "MotionBlurredZoom":
                        bool isForward1 = (bool)values[0];
                        if (!isForward1)
                            return this.TRMotionBlurredZoomBackward;
                        else
                            return this.TRMotionBlurredZoomForward;
                    case "Roll":
                        bool isForward2 = (bool)values[0];
                        if (!isForward2)
                            return this.TRRollBackward;
                        else
                            return this.TRRollForward;
                    case "SlideAndZoom":
                        bool isForward3 = (bool)values[0];
                        if (!isForward3)
                            return this.TRSlideAndZoomBackward;
                        else
                            return this.TRSlideAndZoomForward;
                    case "Wave":
                        return this.TRWave;
                    case "LayoutClip":
                        return this.TRLayoutClip;
                    case "PerspectiveRotation":
                        bool isForward4 = (bool)values[0];
                        if (!isForward4)
                            return this.TRPerspectiveRotationBackward;
                        else
                            return this.TRPerspectiveRotationForward;
                    case "Pixelate":
                        return this.TRPixelate;
                }
            }
            // Reached when either value has the wrong type or the name matches no case. Because
            // string switch matching is case-sensitive, "fade" in lowercase also ends up here.
            return null;
        }

        /// <summary>
        /// No values are produced back for the sources.
        /// </summary>
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            return null;
        }
        #endregion
    }
}
