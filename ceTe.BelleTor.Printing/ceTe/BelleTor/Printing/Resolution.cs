using System;

namespace ceTe.BelleTor.Printing
{
    /// <summary>
    /// Specifies the possible print resolutions.
    /// </summary>
    public class Resolution
    {
        private Int32 horziontalDpi;
        private Int32 verticalDpi;
        private NativePrinter printer;

        /// <summary>
        /// The print resolution in dots per inch for printing horizontal lines.
        /// </summary>
        public Int32 HorizontalDpi
        {
            get { return horziontalDpi; }
        }

        /// <summary>
        ///  The print resolution in dots per inch for printing vertical lines.
        /// </summary>
        public Int32 VerticalDpi
        {
            get { return verticalDpi; }
        }
       
        internal Resolution(NativePrinter printer,Int32 horziontalDpi, Int32 verticalDpi)
        {
            this.printer = printer;
            this.horziontalDpi = horziontalDpi;
            this.verticalDpi = verticalDpi;
        }

        internal UInt32 Key
        {
            // Packs horizontal DPI into the high 16 bits and vertical DPI into the low 16 bits.
            // For example, 600x300 gives 0x0258012C. Values above 0xFFFF would overlap.
            get { return (UInt32)((horziontalDpi << 16) | verticalDpi); }
        }


        internal NativePrinter Printer
        {
            get { return printer; }
        }

        internal static UInt32 MakeKey(Int32 horzDpi, Int32 vertDpi)
        {
            return (UInt32)((horzDpi << 16) | vertDpi);
        }

        internal unsafe void WriteToDevMode(DevMode* devmode)
        {
            // DEVMODE printQuality holds the horizontal DPI when it is positive, and yResolution
            // holds the vertical DPI. Both are narrowed to Int16.
            devmode->printQuality = (Int16)horziontalDpi;
            devmode->yResolution = (Int16)verticalDpi;
        }
    }
}
