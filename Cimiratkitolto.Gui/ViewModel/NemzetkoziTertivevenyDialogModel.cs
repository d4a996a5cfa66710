/*
 * Prints return-receipt forms for international shipments. Nyomtatas keeps only shipments whose
 * Kulonszolgaltatasok contain "K_TEV", binds this model to a new dialog and shows it modally. The
 * dialog's print command calls StartPrinting, which configures a PrintDocument.
 * PrintDocument_PrintPage then prints one page per shipment, advancing counter.
 * PrintDocument_EndPrint sets the dialog result to true and closes the dialog. Back in Nyomtatas,
 * a true result saves orientation and offsets, marks the shipments printed, and saves their
 * record. Fonts and positions come from an XML template, and XPos/YPos shift everything in
 * millimetres.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Media.Imaging;
using System.Xml;
using Cimiratkitolto.Gui.View;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;
using Telerik.Windows.Controls;
using Telerik.Windows.Media.Imaging;
using Point = System.Drawing.Point;

namespace Cimiratkitolto.Gui.ViewModel
{
    class NemzetkoziTertivevenyDialogModel : ViewModelBase
    {
        #region Fields
        /// <summary>
        /// Parsed once from XmlTemplates.Tertiveveny_config. Every font and position lookup reads
        /// it by XPath, so it must contain each node that is queried.
        /// </summary>
        private readonly XmlDocument SettingsXML;
        private PrintDocument PrintDocument;
        private List<NemzetkoziKuldemeny> _kuldemenyek;
        private TertivevenyBeallitasok beallitasok;
        /// <summary>
        /// Index of the next shipment to print. It is reset to 0 both when the dialog opens and
        /// when printing starts.
        /// </summary>
        private int counter;
        private Telerik.Windows.Controls.RadBarcode128 generator;
        private bool isAllo;
        private bool isFekvo;
        private NemzetkoziTertivevenyDialog td;
        private int xPos;
        private int yPos;
        private RelayCommand nyomtatasCommand;
        private RelayCommand megseCommand;
        #endregion

        #region Constructors

        public NemzetkoziTertivevenyDialogModel()
            : base(false)
        {
            // Settings are loaded before SettingsXML is assigned. This works because loading only
            // goes through property setters, which do not read the XML.
            BeallitasokBetoltes();
            SettingsXML = new XmlDocument();
            SettingsXML.LoadXml(XmlTemplates.Tertiveveny_config);
        }
        #endregion 

        #region Properties
        public bool IsAllo
        {
            get => isAllo;
            set
            {
                if (isAllo != value)
                {
                    isAllo = value;
                    // The loaded settings object is updated too. IsFekvo has no such
                    // write-through.
                    beallitasok.IsAllo = value;
                    OnPropertyChanged("IsAllo");
                    OnPropertyChanged("CurrentImage");
                }
            }
        }

        public bool IsFekvo
        {
            get => isFekvo;
            set
            {
                if (isFekvo != value)
                {
                    isFekvo = value;
                    OnPropertyChanged("IsFekvo");
                    OnPropertyChanged("CurrentImage");
                }
            }
        }
        public int XPos
        {
            get => xPos;
            set
            {
                if (xPos != value)
                {
                    xPos = value;
                    OnPropertyChanged("X");
                }
            }
        }
        public int YPos
        {
            get => yPos;
            set
            {
                if (yPos != value)
                {
                    yPos = value;
                    OnPropertyChanged("Y");
                }
            }
        }

        /// <summary>
        /// The preview image depends only on isAllo. Both orientation setters raise its change so
        /// the picture refreshes.
        /// </summary>
        public string CurrentImage => isAllo ? @"../Images/tertikepallo.jpg" : @"../Images/tertikepfekvo.jpg";

        #endregion

        #region Methods
        public void Nyomtatas(IList<NemzetkoziKuldemeny> pKuldemenyek)
        {
            // A new dialog is made on each call. The td field lets PrintDocument_EndPrint and
            // MegseExecute close it.
            td = new NemzetkoziTertivevenyDialog();
            counter = 0;
            // The filtered list drives the page count, the status updates and the save below.
            _kuldemenyek = pKuldemenyek.Where(k => k.Kulonszolgaltatasok.Contains("K_TEV")).ToList();
            td.DataContext = this;
            td.SetGenerator();
            td.ShowDialog();
            // Only a true result, which PrintDocument_EndPrint sets, saves settings and marks
            // shipments. The cancel command closes the dialog without setting a result.
            if (td.DialogResult.HasValue)
            {
                if (td.DialogResult.Value) // Print pressed in the td
                {
                    BeallitasokMentese();
                    foreach (NemzetkoziKuldemeny kuldemeny in _kuldemenyek)
                    {
                        kuldemeny.TertivevenyStatusz = NemzetkoziKuldemeny.TertivevenyNyomtatasiStatus.Nyomtatva;
                    }
                    // The shipments' record is saved through the first filtered shipment, if there is one.
                    if (_kuldemenyek.Count > 0)
                        _kuldemenyek[0].Feladojegyzek.Save();
                }
            }
        }
        /// <summary>
        /// PrintDocument_PrintPage draws the barcode with this control, so it must be set before
        /// printing starts.
        /// </summary>
        public void SetGenerator(Telerik.Windows.Controls.RadBarcode128 pGenerator)
        {
            generator = pGenerator;
        }

        private void BeallitasokMentese()
        //Save settings
        {
            var bm = new BeallitasokManager();
            // A fresh settings object is built from the current fields instead of saving the
            // loaded one.
            bm.SaveTertivevenyBeallitasok(
                new TertivevenyBeallitasok
                {
                    IsAllo = isAllo,
                    XEltolas = xPos,
                    YEltolas = yPos,
                });
        }

        private void BeallitasokBetoltes()
        //Load settings
        {
            var beallitasokLogic = new BeallitasokManager();
            beallitasok = beallitasokLogic.GetTertivevenyBeallitasok();
            XPos = beallitasok.XEltolas;
            YPos = beallitasok.YEltolas;
            IsAllo = beallitasok.IsAllo;
            // At load time IsFekvo is always the opposite of the stored IsAllo.
            IsFekvo = !IsAllo;
        }

        private void StartPrinting()
        {
            counter = 0;
            PrinterSettings printerSettings = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Tertiveveny, null, true, 1);
            // Without printer settings or without shipments nothing prints. The EndPrint handler
            // is then never attached, so the dialog stays open.
            if (printerSettings != null && _kuldemenyek.Count > 0)
            {
                PrintDocument = new PrintDocument();
                PrintDocument.PrintPage += PrintDocument_PrintPage;
                PrintDocument.EndPrint += PrintDocument_EndPrint;
                PrintDocument.PrinterSettings = printerSettings;
                // Landscape is set both on the document's page settings and on the printer
                // defaults whenever the portrait option is off.
                PrintDocument.DefaultPageSettings.Landscape = !isAllo;
                PrintDocument.PrinterSettings.DefaultPageSettings.Landscape = !isAllo;
                // PaperSize takes hundredths of an inch: 452 x 629 is about 115 x 160 mm.
                PrintDocument.PrinterSettings.DefaultPageSettings.PaperSize = new PaperSize("tertiveveny", 452, 629);
                PrintDocument.DefaultPageSettings.PaperSize.RawKind = 220;
                PrintDocument.DefaultPageSettings.Margins = new Margins(0, 0, 0, 0);
                PrintDocument.Print();
            }
        }
        private void PrintDocument_EndPrint(object sender, PrintEventArgs e)
        {
            td.DialogResult = true;
            td.Close();
        }
        private void PrintDocument_PrintPage(object sender, PrintPageEventArgs e)
        {
            ///Note: every data is in mm
            e.Graphics.PageUnit = GraphicsUnit.Millimeter;
            e.PageSettings.Margins = new Margins(0, 0, 0, 0);
            e.PageSettings.Margins.Left = 0;
            e.PageSettings.Margins.Top = 0;

            // Each PrintPage call prints exactly one shipment, the one at counter.
            var kuldemeny = _kuldemenyek[counter];

            // barcode
            generator.Text = kuldemeny.Azonosito.Replace(" ", "");
            generator.ShowChecksum = false;
            generator.UpdateLayout();
            MemoryStream ms = new MemoryStream();
            // The barcode control is rendered to PNG in memory, then loaded as a GDI+ bitmap so it
            // can be drawn on the page.
            generator.ExportToImage(ms, 300, 300, new PngBitmapEncoder());

            Bitmap barcode = new Bitmap(ms, false); //a Bitmap muködési elve nem emészti meg a MemoryStreamet ezért tovább utazik
            // The offsets come from XPos/YPos as currently set in the dialog.
            var xEltolas = xPos; //cimke eltolás x irányban
            var yEltolas = yPos; //cimke eltolás y irányban

            // Position is the template value plus the offset. Example: a template x of 10 with
            // XPos 3 draws the barcode at 13 mm.
            e.Graphics.DrawImage(barcode,
                Convert.ToSingle(SettingsXML.SelectSingleNode("//vonalkod/pozicio/x").InnerText) + xEltolas,
                Convert.ToSingle(SettingsXML.SelectSingleNode("//vonalkod/pozicio/y").InnerText) + yEltolas, 65, 12);

            //a címke nyomatatása, a méretek és azok pozíciói a konfigurációból jöttek

            Nyomtat(kuldemeny.GetTagoltAzonosito(), "//ragszam", e, xEltolas, yEltolas);
            Nyomtat(FelhasznaloEntity.AktualisFelhasznalo.Azonosito, "//azonosito", e, xEltolas, yEltolas);
            Nyomtat(kuldemeny.CimzettNev, "//cimzett_nev", e, xEltolas, yEltolas);
            Nyomtat(kuldemeny.CimzettTelepules, "//cimzett_telepules", e, xEltolas, yEltolas);
            // The pickup-place text gets a 30 x 7 mm box, so it is laid out inside that rectangle
            // rather than at a point.
            Nyomtat(kuldemeny.Feladojegyzek.FelvevoHelyMegnevezes, "//felvevohely", e, xEltolas, yEltolas, 30, 7);
            Nyomtat(kuldemeny.Feladojegyzek.Feladas.ToShortDateString(), "//feladas_datuma", e, xEltolas, yEltolas);
            Nyomtat(kuldemeny.CimzettCim, "//cimzett_utca", e, xEltolas, yEltolas);
            Nyomtat(kuldemeny.CimzettIranyitoszam, "//cimzett_irsz", e, xEltolas, yEltolas);
            Nyomtat(kuldemeny.UgyfelAdat1, "//ugyfel_adat_1", e, xEltolas, yEltolas);
            Nyomtat(kuldemeny.UgyfelAdat2, "//ugyfel_adat_2", e, xEltolas, yEltolas);
            Nyomtat(kuldemeny.Feladojegyzek.FeladoNev, "//felado_nev", e, xEltolas, yEltolas);
            Nyomtat(kuldemeny.Feladojegyzek.FeladoTelepules, "//felado_telepules", e, xEltolas, yEltolas);
            Nyomtat(kuldemeny.Feladojegyzek.FeladoTeljeKozelebbiCim, "//felado_utca", e, xEltolas, yEltolas);
            Nyomtat(kuldemeny.Feladojegyzek.FeladoIranyitoszam, "//felado_irsz", e, xEltolas, yEltolas);
            // An "X" is printed in the matching box only when the service code is present, or when
            // Utanvetel is positive.
            if (kuldemeny.Kulonszolgaltatasok.Contains("K_SKZ"))
                Nyomtat("X", "//x_skz", e, xEltolas, yEltolas);
            if (kuldemeny.Utanvetel > 0)
                Nyomtat("X", "//x_uv", e, xEltolas, yEltolas);
            // Each shipment is marked printed as its page is produced. Nyomtatas marks all of them
            // again after the dialog closes with true.
            kuldemeny.TertivevenyStatusz = NemzetkoziKuldemeny.TertivevenyNyomtatasiStatus.Nyomtatva;

            // Example with 3 shipments: pages are printed for counter 0, 1 and 2. After the third
            // page counter is 3, HasMorePages stays false, the job ends and EndPrint fires.
            counter++;
            if (counter < _kuldemenyek.Count)
            {
                e.HasMorePages = true;
            }
        }

        /// <summary>
        /// Font name and size in mm come from node/betu. When both Width and Height are positive,
        /// the text goes into a rectangle with integer coordinates. Otherwise, including the
        /// default -1, it is drawn at a float point.
        /// </summary>
        private void Nyomtat(string text, string node, PrintPageEventArgs e, int x, int y, int Width = -1, int Height = -1)
        {
            Font font = new Font(SettingsXML.SelectSingleNode(node + "/betu/nev").InnerText, Single.Parse(SettingsXML.SelectSingleNode(node + "/betu/meret").InnerText), FontStyle.Regular, GraphicsUnit.Millimeter);
            if (Width > 0 && Height > 0)
                e.Graphics.DrawString(text, font, Brushes.Black, new System.Drawing.Rectangle(Convert.ToInt32(SettingsXML.SelectSingleNode(node + "/pozicio/x").InnerText) + x, Convert.ToInt32(SettingsXML.SelectSingleNode(node + "/pozicio/y").InnerText) + y, Width, Height));
            else
                e.Graphics.DrawString(text, font, Brushes.Black, Convert.ToSingle(SettingsXML.SelectSingleNode(node + "/pozicio/x").InnerText) + x, Convert.ToSingle(SettingsXML.SelectSingleNode(node + "/pozicio/y").InnerText) + y);
        }
        #endregion

        #region RelayCommand
        /// <summary>
        /// Created on first access and always enabled.
        /// </summary>
        public RelayCommand NyomtatasCommand => nyomtatasCommand ?? (nyomtatasCommand = new RelayCommand(NyomtatasExecute, NyomtatasCanExecute));
        private void NyomtatasExecute()
        {
            StartPrinting();
        }
        private bool NyomtatasCanExecute()
        {
            return true;
        }
        public RelayCommand MegseCommand => megseCommand ?? (megseCommand = new RelayCommand(MegseExecute, MegseCanExecute));
        private void MegseExecute()
        {
            // Closes the dialog without setting DialogResult, so Nyomtatas neither saves nor marks
            // anything.
            td.Close();
        }
        private bool MegseCanExecute() => true;
        #endregion
    }
}
