/*
 * Describes one A4 page in either orientation with all margins set to zero, holding the template
 * items drawn on it. Orientation is kept alongside the dimensions because the print path reads it
 * to choose the printer orientation.
 */
namespace Cimiratkitolto.Logic.PdfTools
{
    using ceTe.BelleTor;
    using System.Collections.Generic;

    public class PdfPage
    {
        public PdfPage(PageOrientation ori) 
        { 
            this.Elemek = new List<PdfItemBase>();
            PageDimensions pageDimensions = new PageDimensions(PageSize.A4, ori);

            this.Orientation = ori;

            pageDimensions.BottomMargin = 0f;
            pageDimensions.TopMargin = 0f;
            pageDimensions.LeftMargin = 0f;
            pageDimensions.RightMargin = 0f;

            this.Dimensions = pageDimensions;

            Irany = NyomtatasIranya.EgymasAla;
        }

        public enum NyomtatasIranya
        {
            EgymasAla,
            EgymasMelle
        }

        /// <summary>
        /// reflects page's elements
        /// </summary>
        public List<PdfItemBase> Elemek { get; set; }

        public NyomtatasIranya Irany { get; set; }

        public PageDimensions Dimensions { get; set;    }


        public PageOrientation Orientation { get; set;  }


    }
}
