/*
 * Drives the return-receipt printing dialog. It loads the saved orientation and X/Y offsets, shows
 * TertivevenyDialog modally with itself as the data context, and lets the dialog's commands either
 * print the filtered consignments or save them into one PDF. Both output paths set the dialog
 * result to true and close the dialog, and only then does Nyomtatas store the settings, mark each
 * consignment as printed and save. Cancelling closes the dialog without a result, so settings and
 * statuses stay untouched. The same offsets and orientation are applied to every consignment
 * handed to TertivevenyManager.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Xml;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.View;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nyomtatvanyok;
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;
using Telerik.Windows.Controls;
using WPFLocalizeExtension.Engine;
using System.Windows.Forms;

namespace Cimiratkitolto.Gui.ViewModel
{
    internal class TertivevenyDialogModel : ViewModelBase
    {
        private readonly XmlDocument SettingsXML;
        private PrintDocument PrintDocument;
        private List<Kuldemeny> _kuldemenyek;
        private TertivevenyBeallitasok beallitasok;
        private int counter;
        private RadBarcode128 generator;
        private bool isAllo;
        private bool isFekvo;
        /// <summary>
        /// Commands close the dialog through this field, so they rely on Nyomtatas having created
        /// the dialog first.
        /// </summary>
        private TertivevenyDialog td;
        private int xPos;
        private int yPos;

        public TertivevenyDialogModel()
            : base(false)
        {
            // Settings are loaded first because the IsAllo setter writes into beallitasok, which
            // must already exist when that setter runs.
            BeallitasokBetoltes();
            SettingsXML = new XmlDocument();
            SettingsXML.LoadXml(XmlTemplates.Tertiveveny_config);
        }

        public bool IsAllo
        {
            get
            {
                return isAllo;
            }
            set
            {
                // A change in orientation also swaps the preview picture, which is why
                // CurrentImage is notified as well.
                if (isAllo != value)
                {
                    isAllo = value;
                    beallitasok.IsAllo = value;
                    OnPropertyChanged("IsAllo");
                    OnPropertyChanged("CurrentImage");
                }
            }
        }

        public bool IsFekvo
        {
            get
            {
                return isFekvo;
            }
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
            get
            {
                return xPos;
            }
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
            get
            {
                return yPos;
            }
            set
            {
                if (yPos != value)
                {
                    yPos = value;
                    OnPropertyChanged("Y");
                }
            }
        }

        public string CurrentImage
        {
            get
            {
                // The preview is chosen only from isAllo: the portrait picture when it is true,
                // the landscape one otherwise. IsFekvo plays no part in the choice.
                if (isAllo)
                {
                    return "../Images/tertikepallo.jpg";
                }

                return "../Images/tertikepfekvo.jpg";
            }
        }

        public void Nyomtatas(IList<Kuldemeny> pKuldemenyek)
        {
            td = new TertivevenyDialog();
            counter = 0;
            // Only consignments whose Kulonszolgaltatasok contains K_TEV are kept, and the rest
            // are neither printed nor marked. For example, if only one of three consignments
            // carries K_TEV, only that one is printed.
            _kuldemenyek = pKuldemenyek.Where(k => k.Kulonszolgaltatasok.Contains("K_TEV")).ToList();
            td.DataContext = this;
            td.SetGenerator();
            // This call blocks until the dialog closes. StartPrinting and PDFKeszites set
            // DialogResult to true, while MegseCommand closes without it, so only a finished print
            // or PDF reaches the block below.
            td.ShowDialog();
            if (td.DialogResult.HasValue && td.DialogResult.Value)
            {
                BeallitasokMentese();
                foreach (var item in _kuldemenyek)
                {
                    item.TertivevenyStatusz = Kuldemeny.TertivevenyNyomtatasiStatus.Nyomtatva;
                }
                if (_kuldemenyek.Count > 0)
                {
                    // Saving goes through the first consignment's Feladojegyzek. With an empty
                    // list this step is skipped.
                    _kuldemenyek[0].Feladojegyzek.Save();
                }
            }
        }

        public void SetGenerator(RadBarcode128 pGenerator)
        {
            generator = pGenerator;
        }

        private void BeallitasokMentese()
        {
            BeallitasokManager bm = new BeallitasokManager();
            // Orientation and offsets are stored so the next dialog starts from them via
            // BeallitasokBetoltes. IsFekvo is not stored; on load it is set to the opposite of
            // IsAllo.
            bm.SaveTertivevenyBeallitasok(new TertivevenyBeallitasok
            {
                IsAllo = isAllo,
                XEltolas = xPos,
                YEltolas = yPos
            });
        }

        private void BeallitasokBetoltes()
        {
            BeallitasokManager bm = new BeallitasokManager();
            beallitasok = bm.GetTertivevenyBeallitasok();
            XPos = beallitasok.XEltolas;
            YPos = beallitasok.YEltolas;
            IsAllo = beallitasok.IsAllo;
            IsFekvo = !IsAllo;
        }

        private void StartPrinting(List<Kuldemeny> pKuldemenyek)
        {
            var printerSettings = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Tertiveveny);
            // Without printer settings for the receipt form, nothing happens and the dialog stays
            // open.
            if (printerSettings != null)
            {
                if (pKuldemenyek != null && pKuldemenyek.Count > 0)
                {
                    TertivevenyManager manager = new TertivevenyManager(new QrKodManager(App.Current.QrCodeGenerateFunc));
                    // Landscape follows IsFekvo, whereas the preview follows IsAllo.
                    manager.Landscape = IsFekvo;
                    foreach (var item in pKuldemenyek)
                    {
                        // Every consignment gets the same X and Y offsets.
                        manager.AddKuldemeny(item, XPos, YPos);
                    }
                    manager.Nyomtatas(printerSettings);
                }
                // The dialog closes with a positive result even when the list is empty, so
                // Nyomtatas still saves the settings in that case.
                td.DialogResult = true;
                td.Close();
            }
        }

        private void PDFKeszites(string path, List<Kuldemeny> pKuldemenyek)
        {
            if (pKuldemenyek != null && pKuldemenyek.Count > 0)
            {
                TertivevenyManager manager = new TertivevenyManager(new QrKodManager(App.Current.QrCodeGenerateFunc));
                manager.Landscape = IsFekvo;
                foreach (var item in pKuldemenyek)
                {
                    manager.AddKuldemeny(item, XPos, YPos);
                }

                // The timestamp is used both as a subfolder under the chosen path and as the
                // file-name suffix, giving path\stamp\tertiveveny_stamp.pdf.
                var filenameDate = DateTime.Now.ToString("yyyyMMdd_HHmmss");
                manager.MentesEgyPdfbe(string.Format("{0}\\{1}\\tertiveveny_{2}.pdf", path, filenameDate, filenameDate));
            }
            // The dialog closes with a positive result even if no PDF was written because the list
            // was empty.
            td.DialogResult = true;
            td.Close();
        }

        #region [ NyomtatasCommand ]

        private RelayCommand nyomtatasCommand;

        public RelayCommand NyomtatasCommand
        {
            get
            {
                return nyomtatasCommand ??
                       (nyomtatasCommand = new RelayCommand(NyomtatasExecute, NyomtatasCanExecute));
            }
        }

        private void NyomtatasExecute()
        {
            StartPrinting(_kuldemenyek);
        }

        private bool NyomtatasCanExecute()
        {
            // This check is always true, and the PDF command reuses it.
            return true;
        }

        #endregion

        #region [ NyomtatasPDFCommand ]

        private RelayCommand nyomtatasPDFCommand;

        public RelayCommand NyomtatasPDFCommand
        {
            get
            {
                return nyomtatasPDFCommand ?? (nyomtatasPDFCommand = new RelayCommand(NyomtatasPDFExecute, NyomtatasCanExecute));
            }
        }

        private void NyomtatasPDFExecute()
        {
            var selectedPath = string.Empty;
            string pdfMentesUtvonal;

            using (UnitOfWorkLocalDb _unitOfWork = new UnitOfWorkLocalDb())
            {
                var beallitasRepo = _unitOfWork.Beallitasok;
                // The last folder used is read from local settings and preselected in the folder
                // dialog. An empty string is the default.
                pdfMentesUtvonal = beallitasRepo.GetErtek<string>("TERTIVEVENY_PDF_MENTESIUTVONAL", string.Empty);

                var fbd = new FolderBrowserDialog { Description = Lokalizacio.Instance.GetUIString("CEL_MAPPA"), SelectedPath = pdfMentesUtvonal };
                App.Current.SharedDialogService.ShowFolderDialog(fbd, (dlg, res) =>
                {
                    if (res == System.Windows.Forms.DialogResult.OK)
                    {
                        // The PDF is produced only when the user confirms the folder dialog with
                        // OK.
                        PDFKeszites(dlg.SelectedPath, _kuldemenyek);
                    }

                    selectedPath = dlg.SelectedPath;
                });

                // The chosen folder is written back only when it differs from the stored one, so
                // nothing is committed when the path is unchanged.
                if (!pdfMentesUtvonal.Equals(selectedPath))
                {
                    beallitasRepo.InsertOrUpdate("TERTIVEVENY_PDF_MENTESIUTVONAL", selectedPath);
                    _unitOfWork.Commit();
                }
            }
        }

        #endregion

        #region [ MegseCommand ]

        private RelayCommand megseCommand;

        public RelayCommand MegseCommand
        {
            get
            {
                return megseCommand ??
                       (megseCommand = new RelayCommand(MegseExecute, MegseCanExecute));
            }
        }

        private void MegseExecute()
        {
            // The dialog closes without DialogResult being set, so Nyomtatas neither saves the
            // settings nor marks the consignments.
            td.Close();
        }

        private bool MegseCanExecute()
        {
            return true;
        }

        #endregion

    }
}
