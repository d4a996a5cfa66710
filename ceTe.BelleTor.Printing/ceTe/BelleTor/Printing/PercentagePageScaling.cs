using System;

namespace ceTe.BelleTor.Printing
{
    /// <summary>
    /// The PercentagePageScaling class specifies that the input PDF content is
    /// printed using a percentage scale.
    /// </summary>
    public class PercentagePageScaling : AutoPageScaling
    {
        private Single scaleXf;
        private Single scaleYf;

		/// <summary>
		/// The main constructor.
		/// </summary>
		/// <param name="scaleX">
        /// The horizontal scale.
		/// </param>
		/// <param name="scaleY">
        /// The vertical scale.
        /// </param>
        public PercentagePageScaling(Single scaleX,Single scaleY)
            :base(ScaleTo.PagePrintableArea,false,false)
        {
            scaleXf = scaleX;
            scaleYf = scaleY;
            
        }

		/// <summary>
		/// Main construct for setting the same scale for both horizontal and
        /// vertical printing.
		/// </summary>
		/// <param name="scale">
        /// The scale to use for printing.
        /// </param>
        public PercentagePageScaling(Single scale)
            :base(ScaleTo.PagePrintableArea,false,false)
        {
            scaleXf = scale;
            scaleYf = scale;
        }

        /// <summary>
        /// Gets or sets the horizontal scale.
        /// </summary>
        public Single ScaleX
        {
            get { return scaleXf; }
            set { scaleXf = value; }
        }

        /// <summary>
        /// Gets or sets the vertical scale.
        /// </summary>
        public Single ScaleY
        {
            get { return scaleYf; }
            set { scaleYf = value; }
        }


        /// <summary>
        /// Each scale multiplies the input page size directly, so 1.0 is full size. For example, a
        /// 612-point wide page at 0.5 becomes 306.
        /// </summary>
        unsafe internal override void Print(PrintJobPage printJobPage)
        {
            // Both results (the physical page width and height) are device units, and only their
            // relative size is used below to tell whether the printable area is taller or wider.
            Int32 printableHeight = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALWIDTH);
            Int32 printableWidth = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALHEIGHT);

            OrientationType o = printJobPage.InheritedOrientation.Type;

            switch(o)
            {
                case (OrientationType.Auto):

                    // When the page's shape disagrees with the printable area's shape (portrait
                    // content on a landscape area or the reverse), the page is rotated. Equal
                    // sides on either side fall through to the unrotated branch.
                    if((printableHeight > printableWidth &&
                        printJobPage.InputPdfPage.Width < printJobPage.InputPdfPage.Height) ||
                       (printableHeight < printableWidth &&
                        printJobPage.InputPdfPage.Width > printJobPage.InputPdfPage.Height))
                    {
                        // In the rotated branches the X and Y scales are swapped against width and
                        // height, so ScaleX still applies along the page's own horizontal axis
                        // after rotation.
                        this.PrintScaledRotated(1, printJobPage, printableHeight, printableWidth,
                            printJobPage.InputPdfPage.Width * scaleYf, printJobPage.InputPdfPage.Height * scaleXf);
                    }
                    else
                    {

                        this.PrintScaled(printJobPage, printableHeight, printableWidth,
                            printJobPage.InputPdfPage.Width * scaleXf, printJobPage.InputPdfPage.Height * scaleYf);
                    }
                    break;
                
                case(OrientationType.Landscape):

                    // A landscape request on an area that is already wider than tall prints
                    // unrotated. Only a taller area needs rotation.
                    if(printableHeight > printableWidth)
                    {
                        this.PrintScaled(printJobPage, printableHeight, printableWidth,
                           printJobPage.InputPdfPage.Width * scaleXf, printJobPage.InputPdfPage.Height *
                           scaleYf);
                    }
                    else
                    {

                        this.PrintScaledRotated(1,printJobPage, printableHeight, printableWidth,
                            printJobPage.InputPdfPage.Width * scaleYf, printJobPage.InputPdfPage.Height * scaleXf);

                    }

                    break;


                // Every orientation other than Auto and Landscape takes this path and is treated
                // as portrait.
                default:

                    if(printableWidth > printableHeight)
                    {
                        this.PrintScaled(printJobPage, printableHeight, printableWidth,printJobPage.InputPdfPage.Width * scaleXf,
                            printJobPage.InputPdfPage.Height * scaleYf);

                    }
                    else
                    {
                        this.PrintScaledRotated(1,printJobPage, printableHeight, printableWidth, printJobPage.InputPdfPage.Width * scaleYf,
                            printJobPage.InputPdfPage.Height * scaleXf);
                    }

                    break;
            }
        }
    }
}
