/*
 * Common output pipeline for the form managers. Subclasses register template items with AddItem
 * and implement CreateDocuments. The three output methods build the document list lazily on first
 * use and then feed its pages to a PdfGenerator. Nyomtatas sends the generated bytes to
 * PdfPrinter, MentesPdfbe returns one combined byte array, and Mentes writes one file per named
 * document. Because the list is built once and cached in _documents, items or settings changed
 * after the first output add no pages and change no orientation.
 */
namespace Cimiratkitolto.Logic.PdfTools
{
    using ceTe.BelleTor.Printing;
    using System.Collections.Generic;
    using System.Drawing.Printing;

    public abstract class PdfManagerBase
    {

        private PdfSaver _saver;
        private PdfPrinter _printer;
        private PdfGenerator _generator;


        /// <summary>
        /// Null until the first output call; after that every output reuses the same documents.
        /// </summary>
        private List<PdfDocument> _documents;

        /// <summary>
        /// Read each time a generator is created, so a change takes effect on the next output.
        /// </summary>
        public bool bUseUnicode = false;

        protected List<PdfItemBase> _items;

        public PdfManagerBase()
        {
            this._items = new List<PdfItemBase>();
            this.ItemPerPage = 1;
        }

        /// <summary>
        /// Number of elements per page. Default value: 1.
        /// </summary>
        protected int ItemPerPage { get;set; }

        /// <summary>
        /// QR code generator.
        /// </summary>
        public QrKodManager QrKodGenerator { get; set;  }



        /// <summary>
        /// Default page size.
        /// </summary>
        /// <returns></returns>
        protected virtual ceTe.BelleTor.PageDimensions GetDefaultDimension()
        {
            return null;
        }

        /// <summary>
        /// Document's pages will be created by PdfItemBase and PdfPag classes.
        /// </summary>
        protected abstract void CreateDocuments(List<PdfDocument> documents);

        protected void AddItem(PdfItemBase item)
        {
            this._items.Add(item);
        }

        /// <summary>
        /// Create a byte array from the documents by the documents and send to printer.
        /// </summary>
        public virtual void Nyomtatas(PrinterSettings ps)
        {
            // One landscape page anywhere switches the whole job to landscape. For example, a
            // portrait first page and a landscape second page both print in landscape.
            bool Fekvo = false;

            if (this._documents == null)
            {
                this._documents = new List<PdfDocument>();
                this.CreateDocuments(this._documents);
            }

            this._generator = new PdfGenerator(bUseUnicode);

            foreach (PdfDocument d in this._documents)
            {
                foreach (PdfPage p in d.Pages)
                {
                    if (p.Orientation == ceTe.BelleTor.PageOrientation.Landscape)
                    {
                        Fekvo = true;
                    }

                    this._generator.AddPage(p);
                }
            }

            if (Fekvo)
            {
                // The caller's PrinterSettings object is changed in place, and PdfPrinter reads
                // this flag to set the job orientation.
                ps.DefaultPageSettings.Landscape = true;
            }
            else
            {
                ps.DefaultPageSettings.Landscape = false;
            }

            byte[] document = this._generator.GenerateDocument();

            this._printer = new PdfPrinter();
            // Returns once the job is spooled, not when printing finishes; a failure is thrown.
            this._printer.Print(document, ps);
            this._printer = null;
        }

        /// <summary>
        /// Writes every page of every document into a single file, whatever each document's own
        /// FileName is.
        /// </summary>
        public virtual void MentesEgyPdfbe(string pFileName)
        {
            new PdfSaver().Save(pFileName, this.MentesPdfbe());
        }

        public byte[] MentesPdfbe()
        {
            if (this._documents == null)
            {
                this._documents = new List<PdfDocument>();
                this.CreateDocuments(this._documents);
            }

            this._generator = new PdfGenerator(bUseUnicode);

            foreach (PdfDocument d in this._documents)
            {
                foreach (PdfPage p in d.Pages)
                {
                    this._generator.AddPage(p);
                }
            }


            return this._generator.GenerateDocument();
        }

        /// <summary>
        /// Create dokuments and save to files.
        /// </summary>
        public virtual void Mentes()
        {
            if (this._documents == null)
            {
                this._documents = new List<PdfDocument>();
                this.CreateDocuments(this._documents);
            }

            this._saver = new PdfSaver();

            foreach (PdfDocument d in this._documents)
            {
                // Documents without a FileName are skipped. Each named document gets its own
                // generator, so pages from different files never mix.
                if (string.IsNullOrEmpty(d.FileName) == false)
                {
                    this._generator = new PdfGenerator(bUseUnicode);

                    foreach (PdfPage p in d.Pages)
                    {
                        this._generator.AddPage(p);
                    }

                    this._saver.Save(d.FileName, this._generator.GenerateDocument());
                }
            }
        }

        /// <summary>
        /// Returns null until one of the output methods has built the list.
        /// </summary>
        protected List<PdfDocument> GetDocuments()
        {
            return this._documents;
        }

      
    }
}
