/*
 * Runs one settings page in one of two modes, picked by the kind passed to the constructor: the
 * notification email HTML, or the inverse label image. Both modes keep the edited content in
 * HtmlCustom. The constructor stores three delegates for preview, save and the back check, then
 * calls Restore to load stored values and Validate to set IsValid. Setting ElnozetKivalasztva to
 * true runs the preview delegate. SaveCommand and BackCommand report to the host through the
 * SaveSelected and BackSelected events. Before leaving, Back compares the edited values with the
 * stored ones and asks for confirmation when they differ.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Windows.Media.Imaging;
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Telerik.Windows.Controls;
using Telerik.Windows.Documents.Fixed;
using Telerik.Windows.Documents.FormatProviders.Html;
using Telerik.Windows.Documents.FormatProviders.Txt;

namespace Cimiratkitolto.Gui.ViewModel.Beallitasok
{
    /// <summary>
    /// Shared page for two settings kinds: the notification email (HTML with preview) and the
    /// inverse label image (PDF preview). Behaviour is chosen once, in the constructor, by setting
    /// the actions.
    /// </summary>
    internal class ucTajekoztatoEmailBeallitasViewModel : ViewModelBase
    {
        #region instance stuff

        /// <summary>
        /// The two page kinds. Each kind gets its own actions in the constructor and its own slot
        /// in the static instance dictionary.
        /// </summary>
        public enum TajekoztatoBeallitasTipus
        {
            Email = 0,
            InverzCimirat = 1
        }

        /// <summary>
        /// One page instance per kind is kept here. Writes are locked; reads are not.
        /// </summary>
        private static volatile Dictionary<TajekoztatoBeallitasTipus, ucTajekoztatoEmailBeallitasViewModel> instances;
        /// <summary>
        /// Guards the lazy creation of the dictionary and every write to it in SetInstance.
        /// </summary>
        private static readonly object syncRoot = new object();

        /// <summary>
        /// Fixed at construction. It keys the instance dictionary and decides whether Restore loads
        /// email settings.
        /// </summary>
        private readonly TajekoztatoBeallitasTipus _tipus;

        /// <summary>
        /// Reads without taking the lock: it checks ContainsKey and then uses the indexer.
        /// </summary>
        public static ucTajekoztatoEmailBeallitasViewModel GetInstance(TajekoztatoBeallitasTipus pTipus)
        {
            // Returns null when no instance of that kind has been registered.
            if (instances == null || !instances.ContainsKey(pTipus))
                return null;
            else
                return instances[pTipus];
        }

        /// <summary>
        /// The key comes from the model's own _tipus, so the caller passes only the instance.
        /// </summary>
        public static void SetInstance(ucTajekoztatoEmailBeallitasViewModel model)
        {
            lock (syncRoot)
            {
                // The dictionary is created inside the lock, so two first calls cannot each create
                // their own dictionary.
                if (instances == null)
                    instances = new Dictionary<TajekoztatoBeallitasTipus, ucTajekoztatoEmailBeallitasViewModel>();
                // Registering again for the same kind replaces the earlier instance.
                if (!instances.ContainsKey(model._tipus))
                    instances.Add(model._tipus, model);
                else
                    instances[model._tipus] = model;
            }
        }

        #endregion

        #region Constructor
        /// <summary>
        /// Both commands are created on first read of their properties.
        /// </summary>
        private RelayCommand _backCommand;
        private RelayCommand _saveCommand;
        /// <summary>
        /// Validate sets this once, at the end of the constructor. After that it changes only if
        /// IsValid is set from outside.
        /// </summary>
        private bool _isValid;

        // ACTION
        private readonly Func<bool> _backActionValidator;
        /// <summary>
        /// Called by the ElnozetKivalasztva setter each time it is set to true.
        /// </summary>
        private readonly Action _elonezetAction;
        /// <summary>
        /// Wrapped by SaveCommand the first time that property is read.
        /// </summary>
        private readonly Action _saveAction;

        public ucTajekoztatoEmailBeallitasViewModel(TajekoztatoBeallitasTipus pTipus) : base(false)
        {
            _tipus = pTipus;

            if (pTipus == TajekoztatoBeallitasTipus.Email)
            {
                // The email preview fills HtmlVegleges from Template, using the current htmlCustom
                // field as the text.
                _elonezetAction = () =>
                {
                    HtmlVegleges = TajekoztatoEmailBeallitas_CreateHtml(this.Base64Logo, this.htmlCustom);
                };

                _saveAction = () =>
                {
                    // An invalid page shows an alert and stops before the size check or any write.
                    if (!IsValid)
                    {
                        var dialogp = new DialogParameters
                        {
                            Content = Lokalizacio.Instance.GetUIString("BEALL_ROSSZ")
                        };
                        App.Current.SharedDialogService.ShowWindow(dialogp, DialogWindowType.Alert, null);
                        return;
                    }

                    // Texts over 1 MiB of characters are refused. Example: 1,572,864 characters
                    // gives a size of 1.5 in the message.
                    if (HtmlCustom.Length > 1024 * 1024)
                    {
                        // The decimal cast keeps the fraction; plain int division would turn 1.5
                        // into 1. The value is rounded to two places for the message.
                        decimal meret = HtmlCustom.Length / (decimal)(1024 * 1024);
                        var dialogp = new DialogParameters
                        {
                            Content = string.Format(Lokalizacio.Instance.GetUIString("HTML_NAGY"), Math.Round(meret, 2))
                        };
                        App.Current.SharedDialogService.ShowWindow(dialogp, DialogWindowType.Alert, null);

                        return;
                    }

                    try
                    {
                        // Only Aktiv and HtmlCustom go into the object that is saved.
                        TajekoztatoEmailBeallitas uj = new TajekoztatoEmailBeallitas();
                        uj.Aktiv = Aktiv;
                        uj.HtmlCustom = HtmlCustom;

                        // The manager is disposed when the block ends, after the save and after
                        // the alert has been requested.
                        using (BeallitasokManager mgr = new BeallitasokManager())
                        {
                            mgr.SaveTajekoztatoEmailBeallitas(uj);
                            var dialogp = new DialogParameters
                            {
                                Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_MENTVE")
                            };
                            // Note that OnSaveSelected is raised just below, and
                            // ProcessTheAnswerSaved raises BackSelected when the alert closes, so
                            // both events follow a successful save.
                            App.Current.SharedDialogService.ShowWindow(dialogp, DialogWindowType.Alert, this.ProcessTheAnswerSaved);
                        }

                        OnSaveSelected();

                    }
                    catch
                    {
                        // Any exception from building, saving or showing the alert lands here.
                        // OnSaveSelected sits inside the try, so it is not raised when the save
                        // fails.
                        var dialogp2 = new DialogParameters
                        {
                            Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_NEM_MENTVE"),
                        };
                        App.Current.SharedDialogService.ShowWindow(dialogp2, DialogWindowType.Alert, null);
                    }
                };

                // Returns true when the edited values match the stored ones; in that case Back
                // leaves without asking.
                _backActionValidator = () =>
                {
                    using (BeallitasokManager mgr = new BeallitasokManager())
                    {
                        TajekoztatoEmailBeallitas veled = mgr.GetTajekoztatoEmailBeallitas();
                        TajekoztatoEmailBeallitas begepelt = new TajekoztatoEmailBeallitas()
                        {
                            Aktiv = Aktiv,
                            HtmlCustom = HtmlCustom
                        };
                        // Whether the two values match is decided by the manager's
                        // TajekoztatoEmailBeallitasEgyezik.
                        return mgr.TajekoztatoEmailBeallitasEgyezik(begepelt, veled);
                    }
                };
            }
            else if (pTipus == TajekoztatoBeallitasTipus.InverzCimirat)
            {
                // Set before Restore, which changes these two flags only for the Email kind.
                ShowPdfViewer = true;
                // Hiding the email also forces Aktiv to false, so this kind is never active.
                ShowEmail = false;

                // The inverse preview renders a one-page sample PDF into Pdf instead of filling
                // HtmlVegleges.
                _elonezetAction = () =>
                {
                    using (BeallitasokManager mgr = new BeallitasokManager())
                    {
                        CimiratNyomtatasBeallitas veled = mgr.GetCimiratNyomtatasBeallitas();
                        // A clone is edited, so veled keeps the stored values for the restore in
                        // finally.
                        CimiratNyomtatasBeallitas ujParam = veled.Clone();
                        // For the preview, the edited image is saved temporarily into the print
                        // settings, because the PDF generator reads it from there.
                        ujParam.sInverzCimiratkep = HtmlCustom;

                        // The temporary settings are written to the store before generation
                        // starts; finally writes the originals back.
                        mgr.SaveCimiratNyomtatasBeallitas(ujParam);
                        try
                        {
                            // Renders a sample inverse label with placeholder data, only to build the
                            // preview.
                            var pdfman = new Logic.Cimirat.UzletiCsomagInverzCimiratManager(0,0,0,0,null);
                            // The QR generator is set before the shipment is added, taking the
                            // generating function from the App.
                            pdfman.QrKodGenerator = new QrKodManager(App.Current.QrCodeGenerateFunc);
                            // The sample shipment is built on a bare Feladojegyzek whose
                            // Megallapodas wraps a null entity.
                            Kuldemeny kuldemeny = Kuldemeny.GetUjKuldemeny(new Feladojegyzek {Megallapodas = new Megallapodas((MegallapodasEntity)null)}, null);
                            kuldemeny.KezbHely = "0000";
                            kuldemeny.IsInverz = true;
                            kuldemeny.Kulonszolgaltatasok.Add("K_INV");
                            pdfman.AddKuldemeny(kuldemeny);
                        
                            // The PDF bytes are wrapped in a MemoryStream for the viewer. The Pdf
                            // setter raises a change notice every time.
                            this.Pdf = new PdfDocumentSource(new MemoryStream(pdfman.MentesPdfbe()));
                        }
                        finally
                        {
                            // Puts the original print settings back, also when generation throws.
                            mgr.SaveCimiratNyomtatasBeallitas(veled);
                        }
                    }
                };

                // This kind writes nothing here; after the checks it only raises SaveSelected for
                // the host.
                _saveAction = () =>
                {
                    // Same validity and size checks as the email kind, with the same alerts.
                    if (!IsValid)
                    {
                        var dialogp = new DialogParameters
                        {
                            Content = Lokalizacio.Instance.GetUIString("BEALL_ROSSZ")
                        };
                        App.Current.SharedDialogService.ShowWindow(dialogp, DialogWindowType.Alert, null);
                        return;
                    }

                    if (HtmlCustom.Length > 1024*1024)
                    {
                        decimal meret = HtmlCustom.Length / (decimal)(1024 * 1024);
                        var dialogp = new DialogParameters
                        {
                            Content = string.Format(Lokalizacio.Instance.GetUIString("HTML_NAGY"), Math.Round(meret, 2))
                        };
                        App.Current.SharedDialogService.ShowWindow(dialogp, DialogWindowType.Alert, null);

                        return;
                    }

                    // There is no confirmation alert here, so unlike the email kind, BackSelected
                    // is not raised automatically after a save.
                    OnSaveSelected();
                };

                // Returns true when the stored inverse image matches the edited content, letting
                // Back leave without asking.
                _backActionValidator = () =>
                {
                    using (BeallitasokManager mgr = new BeallitasokManager())
                    {
                        // Read fresh on each Back, so it compares against what is stored at that
                        // moment.
                        CimiratNyomtatasBeallitas jelenlegi = mgr.GetCimiratNyomtatasBeallitas();
                        // An empty stored image counts as unchanged when the edited content is
                        // also empty in text terms (IsEmpty), even if the raw HTML differs.
                        return (string.IsNullOrEmpty(jelenlegi.sInverzCimiratkep) && IsEmpty) ||
                            string.Equals(jelenlegi.sInverzCimiratkep, HtmlCustom);
                    }
                };
            }
            

            // Restore and then Validate run after the actions exist, because the preview flag and
            // property setters may call them.
            Restore();

            // Uses the Validator from the base class over the values that Restore has just loaded.
            Validate();

        }

        /// <summary>
        /// For InverzCimirat this only clears the preview; HtmlCustom and the templates are not
        /// loaded from the store here. Because it is public, a host can call it again to throw away
        /// edits and reload the stored email settings.
        /// </summary>
        public void Restore()
        {
            // Clearing the preview flag empties HtmlVegleges.
            this.ElnozetKivalasztva = false;
            if (_tipus == TajekoztatoBeallitasTipus.Email)
            {
                ShowPdfViewer = false;
                // ShowEmail must be true before Aktiv is assigned below, because the Aktiv setter
                // turns a true value into false while the email section is hidden.
                ShowEmail = true;

                using (BeallitasokManager mgr = new BeallitasokManager())
                {
                    TajekoztatoEmailBeallitas test = mgr.GetTajekoztatoEmailBeallitas();
                    this.Aktiv = test.Aktiv;
                    // The HtmlCustom setter also recomputes IsEmpty and TxtCustom from the stored
                    // HTML.
                    this.HtmlCustom = test.HtmlCustom;

                    // The templates are loaded last. The HtmlCustom setter does not rebuild the
                    // preview, so this order does not affect HtmlVegleges.
                    TajekoztatoEmailBeallitasPostaTemplate a = mgr.GetTajekoztatoEmailBeallitasPostaTemplate();
                    this.Template = a.Template;
                    this.KuldemenyTemplate = a.KuldemenyTemplate;
                }
            }
        }


        #endregion

        #region Methods
        private void Validate()
        {
            // ValidateAll runs over all rules, and only the overall result is kept.
            this.IsValid = this.Validator.ValidateAll().IsValid;
        }

        /// <summary>
        /// Replace changes every occurrence of each marker. Example: Template
        /// "&lt;p&gt;|TEXT|&lt;/p&gt;|TABLE|" with Html_Custom "Hi" and KuldemenyTemplate
        /// "&lt;t/&gt;" gives "&lt;p&gt;Hi&lt;/p&gt;&lt;t/&gt;". |TABLE| is replaced first, so a
        /// |TEXT| inside KuldemenyTemplate is also replaced by the custom text.
        /// </summary>
        public string TajekoztatoEmailBeallitas_CreateHtml(string LogoBase64, string Html_Custom)
        {
            // An empty or missing template gives an empty preview. The logo argument is not used
            // in building the result.
            if (string.IsNullOrEmpty(Template))
                return "";

            return Template.Replace("|TABLE|", KuldemenyTemplate).Replace("|TEXT|", Html_Custom);
        }
        #endregion
        #region Commands
        /// <summary>
        /// Back does not leave directly; BackExecute first runs the kind's change check.
        /// </summary>
        public RelayCommand BackCommand
        {
            get
            {
                if (_backCommand == null)
                    _backCommand = new RelayCommand(this.BackExecute);
                return _backCommand;
            }
        }

        public RelayCommand SaveCommand
        {
            get
            {
                // Created lazily from the action chosen for this kind.
                if (_saveCommand == null)
                    _saveCommand = new RelayCommand(_saveAction);
                return _saveCommand;
            }
        }
        #endregion
        #region events
        /// <summary>
        /// Raised when the page may close, either with no unsaved changes or after the user
        /// confirms or closes the save alert.
        /// </summary>
        public event EventHandler BackSelected;
        protected void OnBackSelected()
        {
            if (this.BackSelected != null)
                this.BackSelected(this, EventArgs.Empty);
        }

        /// <summary>
        /// Raised after a successful email save, or after the inverse kind's checks pass.
        /// </summary>
        public event EventHandler SaveSelected;
        protected void OnSaveSelected()
        {
            if (this.SaveSelected != null)
                this.SaveSelected(this, EventArgs.Empty);
        }
        #endregion

        #region callbacks
        /// <summary>
        /// When values differ, leaving is postponed to the confirm dialog's callback.
        /// </summary>
        private void BackExecute()
        {
            if (_backActionValidator())
                this.OnBackSelected();
            else
            {
                DialogParameters dialogp = new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("BEALL_RAKERDEZES") };
                App.Current.SharedDialogService.ShowWindow(dialogp, DialogWindowType.Confirm, this.ProcessTheAnswerValtozasokElveszhetnek);
            }
        }

        #region ProcessTheAnswerValtozasokElveszhetnek

        /// <summary>
        /// Only an explicit true result leaves; false or no result keeps the page open with its
        /// edits.
        /// </summary>
        public void ProcessTheAnswerValtozasokElveszhetnek(WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
                OnBackSelected();
        }
        #endregion

        /// <summary>
        /// The file is read twice: the URI-based image is used only to compare width and height,
        /// and the raw bytes are decoded again at the reduced size. A square image is not wider
        /// than tall, so it is scaled to a height of 200.
        /// </summary>
        public void ProcessLogo(OpenFileDialog dialog, DialogResult res)
        {
            if (res == DialogResult.OK)
            {
                BitmapImage i = new BitmapImage();
                i.BeginInit();
                i.UriSource = new System.Uri("file:///" + dialog.FileName, System.UriKind.RelativeOrAbsolute);
                i.EndInit();

                byte[] binaryImageData = LoadImageData(dialog.FileName);
                BitmapImage image200;
                // The longer side is scaled to 200 pixels; the other side follows the aspect
                // ratio. Example: an 800×400 image becomes 200×100.
                if (i.Width > i.Height)
                    image200 = CreateImage(binaryImageData, 200, 0);
                else
                    image200 = CreateImage(binaryImageData, 0, 200);

                // The Base64Logo setter then rebuilds BitmapLogo and the HTML preview.
                this.Base64Logo = ImageToBase64(image200);
            }
        }

        #region ProcessTheAnswerSaved

        /// <summary>
        /// The result is ignored, so closing the save alert in any way returns to the host.
        /// </summary>
        public void ProcessTheAnswerSaved(WindowClosedEventArgs result)
        {
            OnBackSelected();
        }
        #endregion
        #endregion

        #region properties
        public bool IsValid
        {
            get { return _isValid; }
            set
            {
                if (_isValid != value)
                {
                    _isValid = value;
                    OnPropertyChanged("IsValid");
                }
            }
        }
        #region BitmapLogo
        private BitmapImage bitmapLogo;
        public System.Windows.Media.Imaging.BitmapImage BitmapLogo
        {
            get { return bitmapLogo; }
            set
            {
                if (bitmapLogo != value)
                {
                    bitmapLogo = value;
                    OnPropertyChanged("BitmapLogo");
                }
            }
        }
        #endregion
        #region Base64Logo
        private string base64Logo;
        public string Base64Logo
        {
            get { return base64Logo; }
            set
            {
                // On a real change it raises the notice, rebuilds BitmapLogo from the string (null
                // when it is empty), then regenerates the preview.
                if (this.base64Logo != value)
                {
                    this.base64Logo = value;
                    OnPropertyChanged("Base64Logo");
                    if (!string.IsNullOrEmpty(this.base64Logo))
                        BitmapLogo = Base64StringToImage(Base64Logo);
                    else
                        BitmapLogo = null;

                    // The preview is rebuilt whenever the logo changes.
                    this.HtmlVegleges = TajekoztatoEmailBeallitas_CreateHtml(this.base64Logo, this.htmlCustom);
                }
            }
        }
        #endregion
        #region Aktiv
        private bool aktiv;
        public bool Aktiv
        {
            get { return aktiv; }
            set
            {
                // When true is refused, aktiv stays false but the change notice is still raised,
                // so a bound control that set true reads back false.
                if (aktiv != value)
                {
                    // Aktiv can be set true only while the email section is shown.
                    if (!showEmail & value)
                    {
                        aktiv = false;
                    }
                    else
                    {
                        aktiv = value;
                    }
                    OnPropertyChanged("Aktiv");
                }
            }
        }
        #endregion
        #region ShowEmail
        private bool showEmail;
        public bool ShowEmail
        {
            get { return showEmail; }
            set
            {
                if (showEmail != value)
                {
                    showEmail = value;
                    // Aktiv is cleared before ShowEmail is announced, so listeners never see a
                    // hidden email section while Aktiv is true.
                    if (!showEmail)
                        Aktiv = false;
                    OnPropertyChanged("ShowEmail");
                }
            }
        }
        #endregion
        #region ShowPdfViewer
        private bool showPdfViewer;
        public bool ShowPdfViewer
        {
            get { return showPdfViewer; }
            set
            {
                if (showPdfViewer != value)
                {
                    showPdfViewer = value;
                    OnPropertyChanged("ShowPdfViewer");
                }
            }
        }
        #endregion
        #region Pdf
        /// <summary>
        /// There is no equality check; each assignment, even the same object, notifies the viewer.
        /// </summary>
        private PdfDocumentSource pdf;
        public PdfDocumentSource Pdf
        {
            get { return pdf; }
            set
            {
                pdf = value;
                OnPropertyChanged("Pdf");
            }
        }
        #endregion
        #region HtmlCustom
        /// <summary>
        /// Set only by the HtmlCustom setter. The inverse back check reads it to treat blank
        /// content as unchanged.
        /// </summary>
        public bool IsEmpty { get; private set; }
        /// <summary>
        /// When HtmlCustom is set to null or empty, this is not updated and keeps its previous
        /// text.
        /// </summary>
        public string TxtCustom { get; private set; }
        private string htmlCustom;
        public string HtmlCustom
        {
            get { return htmlCustom; }
            set
            {
                // Content counts as empty when its plain-text form is blank, unless the HTML has
                // an image or a table.
                IsEmpty = string.IsNullOrEmpty(value);
                if (!IsEmpty)
                {
                    HtmlFormatProvider hfp = new HtmlFormatProvider();
                    TxtFormatProvider tfp = new TxtFormatProvider();
                    // The HTML is imported and exported as plain text through the Telerik
                    // providers, then trimmed. For example, "<p> </p>" becomes "".
                    TxtCustom = tfp.Export(hfp.Import(value)).Trim();
                    IsEmpty = string.IsNullOrEmpty(TxtCustom);
                    if (IsEmpty)
                    {
                        // Example: "<p></p><img src=x>" has blank text but contains "img", so it
                        // does not count as empty. The test is a case-insensitive substring match
                        // on the raw HTML.
                        if (((value.ToLower().Contains("img")) || value.ToLower().Contains("table")))
                            IsEmpty = false;
                    }
                }
                // IsEmpty and TxtCustom above are recomputed even when the value is unchanged;
                // only the notice depends on a change.
                if (htmlCustom != value)
                {
                    htmlCustom = value;
                    OnPropertyChanged("HtmlCustom");
                }
            }
        }
        #endregion
        #region HtmlVegleges
        private string htmlVegleges;
        public string HtmlVegleges
        {
            get { return htmlVegleges; }
            set
            {
                if (htmlVegleges != value)
                {
                    htmlVegleges = value;
                    OnPropertyChanged("HtmlVegleges");
                }
            }
        }
        #endregion

        #region ElnozetKivalasztva
        private bool _elnozetKivalasztva;
        /// <summary>
        /// There is no equality check and no change notice. Setting true again reruns the preview,
        /// for the inverse kind including the temporary settings write.
        /// </summary>
        public bool ElnozetKivalasztva
        {
            get { return _elnozetKivalasztva; }
            set
            {
                // Setting true runs this kind's preview action; false clears the HTML preview.
                _elnozetKivalasztva = value;
                if (value)
                    _elonezetAction();
                else
                    this.HtmlVegleges = string.Empty;
            }
        }
        #endregion

        /// <summary>
        /// Filled by Restore for the email kind only. While it is empty, CreateHtml returns an
        /// empty preview.
        /// </summary>
        public string Template
        {
            get;
            set;
        }


        public string KuldemenyTemplate
        {
            get;
            set;
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// The image is encoded as JPEG, so any transparency in the source is not kept in the
        /// Base64 text.
        /// </summary>
        public string ImageToBase64(BitmapImage image)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                JpegBitmapEncoder encoder = new JpegBitmapEncoder();
                encoder.Frames.Add(BitmapFrame.Create(image));
                encoder.Save(stream);
                byte[] imageBytes = stream.ToArray();
                return Convert.ToBase64String(imageBytes);
            }
        }

        /// <summary>
        /// Reads the whole file into memory in one call, then closes the reader and the stream.
        /// </summary>
        private static byte[] LoadImageData(string filePath)
        {
            FileStream fs = new FileStream(filePath, FileMode.Open, FileAccess.Read);
            BinaryReader br = new BinaryReader(fs);
            // The cast to int limits reads to files under 2 GB.
            byte[] imageBytes = br.ReadBytes((int)fs.Length);
            br.Close();
            fs.Close();
            return imageBytes;
        }

        /// <summary>
        /// A null byte array returns null without creating an image.
        /// </summary>
        private static BitmapImage CreateImage(byte[] imageData, int decodePixelWidth, int decodePixelHeight)
        {
            if (imageData == null)
                return null;

            var image = new BitmapImage();
            image.BeginInit();
            // Only a positive size is applied; 0 leaves that side to follow the aspect ratio.
            if (decodePixelWidth > 0)
                image.DecodePixelWidth = decodePixelWidth;
            if (decodePixelHeight > 0)
                image.DecodePixelHeight = decodePixelHeight;

            image.StreamSource = new MemoryStream(imageData);
            image.CreateOptions = BitmapCreateOptions.None;
            image.CacheOption = BitmapCacheOption.Default;
            image.EndInit();
            return image;
        }

        /// <summary>
        /// Convert.FromBase64String throws a FormatException on invalid text. This method is
        /// reached from the Base64Logo setter, so such text makes that assignment throw.
        /// </summary>
        private BitmapImage Base64StringToImage(string base64ImageString)
        {
            // Convert Base64 String to byte[]
            byte[] imageBytes = Convert.FromBase64String(base64ImageString);
            BitmapImage image = new BitmapImage();
            image.BeginInit();
            image.StreamSource = new MemoryStream(imageBytes);
            image.EndInit();
            return image;
        }
        #endregion
    }
}
