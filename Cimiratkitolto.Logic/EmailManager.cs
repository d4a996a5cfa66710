/*
 * Runs a single, process-wide outgoing e-mail queue with a background worker thread and list-based
 * status for a bound UI. Callers add mail through AddEmail, which puts it in the pending list on
 * the UI thread and signals the worker. The worker waits on stop, work and SMTP-change events. On
 * a work signal it drains the pending list through BulkSend and Send, which move each mail into
 * the sent or the failed list. Each list change recomputes the matching counter, and
 * NaploBejegyzes keeps the newest 100 log entries. BeginStop followed by EndStop shuts the worker
 * down.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Services.EmailSenderService.Definition;
using Cimiratkitolto.Logic.Services.EmailSenderService.Implementation;
using Cimiratkitolto.Model;
using System;
using System.Collections.Concurrent;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// As a DependencyObject it takes the Dispatcher of the thread that creates the instance, and
    /// every list change below is marshalled to that dispatcher. The first thread to touch Instance
    /// should therefore be the UI thread.
    /// </summary>
    public class EmailManager : DependencyObject, INotifyPropertyChanged
    {
        #region *** EmailManager Instance
        /// <summary>
        /// The static initializer runs the private constructor once, on first use of the type, and
        /// that also starts the worker thread.
        /// </summary>
        private static readonly EmailManager _instance = new EmailManager();
        public static EmailManager Instance
        {
            get
            {
                return _instance;
            }
        }
        private EmailManager()
        {
            try
            {
                // A missing key gives a null string, which Convert.ToBoolean turns into false.
                // Text that is not a boolean throws, the catch swallows it, and the flag stays
                // false.
                _debugMode = Convert.ToBoolean(System.Configuration.ConfigurationManager.AppSettings["IsDebug"]);
            }
            catch { }
            try
            {
                _debugSimulateSending = Convert.ToBoolean(System.Configuration.ConfigurationManager.AppSettings["DebugSimulateSendingEmail"]);
            }
            catch { }
            try
            {
                _debugToAddress = System.Configuration.ConfigurationManager.AppSettings["DebugEmailToAddress"];
            }
            catch { }
            // The three counters take the same category labels and differ only in their title key.
            // Their numbers are filled in later by UpdateSzamlalo when the lists change.
            SikeresSzamlalo = new EmailSzamlalok(Lokalizacio.Instance.GetUIString("ELKULLDOTT_EMAILEK"), Lokalizacio.Instance.GetUIString("EMAIL_SZALLITAS_ELORE"), Lokalizacio.Instance.GetUIString("EMAIL_SZALLITAS_MEGRENDELES"), Lokalizacio.Instance.GetUIString("EMAIL_CIMIRAT"), Lokalizacio.Instance.GetUIString("EMAIL_EFJ"), Lokalizacio.Instance.GetUIString("EMAIL_TAJEKOZTATO"));
            SikertelenSzamlalo = new EmailSzamlalok(Lokalizacio.Instance.GetUIString("HIBAS_EMAILEK"), Lokalizacio.Instance.GetUIString("EMAIL_SZALLITAS_ELORE"), Lokalizacio.Instance.GetUIString("EMAIL_SZALLITAS_MEGRENDELES"), Lokalizacio.Instance.GetUIString("EMAIL_CIMIRAT"), Lokalizacio.Instance.GetUIString("EMAIL_EFJ"), Lokalizacio.Instance.GetUIString("EMAIL_TAJEKOZTATO"));
            SorbanSzamlalo = new EmailSzamlalok(Lokalizacio.Instance.GetUIString("FOLYAMATBAN_LEVO_EMAILEK"), Lokalizacio.Instance.GetUIString("EMAIL_SZALLITAS_ELORE"), Lokalizacio.Instance.GetUIString("EMAIL_SZALLITAS_MEGRENDELES"), Lokalizacio.Instance.GetUIString("EMAIL_CIMIRAT"), Lokalizacio.Instance.GetUIString("EMAIL_EFJ"), Lokalizacio.Instance.GetUIString("EMAIL_TAJEKOZTATO"));
            // Checked before the worker starts, so the first work request already sees SmtpHelyes
            // and a sender service if the settings are valid.
            SetSmtpHelyes();
            feldolgozandoLista.ListChanged += new ListChangedEventHandler(feldolgozandoLista_ListChanged);
            feldolgozottLista.ListChanged += new ListChangedEventHandler(feldolgozottLista_ListChanged);
            hibaLista.ListChanged += new ListChangedEventHandler(hibaLista_ListChanged);
            naploLista.ListChanged += new ListChangedEventHandler(naploLista_ListChanged);
            // Upload-list changes reuse the failed-list handler, so only the failure counter's
            // UploadEFJ value is refreshed when this list changes. The other counters pick it up
            // on their own list's next change.
            efjUploadList.ListChanged += new ListChangedEventHandler(hibaLista_ListChanged);
            UtolsoNaploBejegyzes = "";
            FeldolgozasAlatt = false;
            // A background thread does not keep the process alive once the foreground threads have
            // ended.
            _feldolgozoSzal = new Thread(DoWork)
            {
                IsBackground = true
            };
            _feldolgozoSzal.Start();
        }

        #endregion

        #region *** főbb változók

        private readonly Thread _feldolgozoSzal;
        /// <summary>
        /// All four are manual-reset events. Set calls from the public methods stay signalled until
        /// the worker resets them, so repeated signals collapse into one. _stopped is set once,
        /// when DoWork ends, and EndStop reads it.
        /// </summary>
        private readonly ManualResetEvent _changeSmtpRequested = new ManualResetEvent(false);
        private readonly ManualResetEvent _stopRequested = new ManualResetEvent(false);
        private readonly ManualResetEvent _stopped = new ManualResetEvent(false);
        private readonly ManualResetEvent _workRequested = new ManualResetEvent(false);
        private readonly bool _debugMode;
        private readonly bool _debugSimulateSending;
        private readonly string _debugToAddress;
        private SmtpBeallitasok _smtpBeallitasok;
        #endregion

        #region *** Bindable properties

        #region *** Listák

        /// <summary>
        /// Pending mail is taken from index 0 first. Sent and failed mail is only appended. Log
        /// entries are kept newest first.
        /// </summary>
        private BindingList<Email> _feldolgozandoLista = new BindingList<Email>();
        private BindingList<Email> _feldolgozottLista = new BindingList<Email>();
        private BindingList<Email> _hibaLista = new BindingList<Email>();
        private BindingList<EmailNaploBejegyzes> _naploLista = new BindingList<EmailNaploBejegyzes>();
        private BindingList<IFeladojegyzek> _efjUploadList = new BindingList<IFeladojegyzek>();

        /// <summary>
        /// The ListChanged handlers are attached in the constructor to the initial list instances
        /// only. A list assigned through one of these setters gets no handler, so its counter is
        /// not recomputed.
        /// </summary>
        public BindingList<Email> feldolgozandoLista
        {
            get
            {
                return _feldolgozandoLista;
            }
            set
            {
                _feldolgozandoLista = value;
                OnPropertyChanged("feldolgozandoLista");
            }
        }

        public BindingList<Email> feldolgozottLista
        {
            get
            {
                return _feldolgozottLista;
            }
            set
            {
                _feldolgozottLista = value;
                OnPropertyChanged("feldolgozottLista");
            }
        }

        public BindingList<Email> hibaLista
        {
            get
            {
                return _hibaLista;
            }
            set
            {
                _hibaLista = value;
                OnPropertyChanged("hibaLista");
            }
        }

        public BindingList<EmailNaploBejegyzes> naploLista
        {
            get
            {
                return _naploLista;
            }
            set
            {
                _naploLista = value;
                OnPropertyChanged("naploLista");
            }
        }

        public BindingList<IFeladojegyzek> efjUploadList
        {
            get
            {
                return _efjUploadList;
            }
            set
            {
                _efjUploadList = value;
                OnPropertyChanged("efjUploadList");
            }
        }

        #endregion


        private bool _myFeldolgozasAlatt;
        /// <summary>
        /// Set by the worker thread around each BulkSend pass, so its PropertyChanged is raised on
        /// that thread, not on the UI thread.
        /// </summary>
        public bool FeldolgozasAlatt
        {
            get { return _myFeldolgozasAlatt; }
            set
            {
                _myFeldolgozasAlatt = value;
                OnPropertyChanged("FeldolgozasAlatt");
            }
        }
        private string _myUtolsoNaploBejegyzes;
        /// <summary>
        /// Written by NaploBejegyzes on whichever thread logs, and it holds the latest message
        /// only.
        /// </summary>
        public string UtolsoNaploBejegyzes
        {
            get { return _myUtolsoNaploBejegyzes; }
            set
            {
                _myUtolsoNaploBejegyzes = value;
                OnPropertyChanged("UtolsoNaploBejegyzes");
            }
        }

        private EmailSzamlalok _mySikeresSzamlalo;
        private EmailSzamlalok _mySikertelenSzamlalo;
        private bool _mySmtpHelyes;
        private EmailSzamlalok _mySorbanSzamlalo;

        /// <summary>
        /// Written only by SetSmtpHelyes. The worker reads it before each send pass and skips
        /// sending while it is false.
        /// </summary>
        public bool SmtpHelyes
        {
            get { return _mySmtpHelyes; }
            set
            {
                _mySmtpHelyes = value;
                OnPropertyChanged("SmtpHelyes");
            }
        }

        public EmailSzamlalok SikeresSzamlalo
        {
            get { return _mySikeresSzamlalo; }
            set
            {
                _mySikeresSzamlalo = value;
                OnPropertyChanged("SikeresSzamlalo");
            }
        }

        public EmailSzamlalok SikertelenSzamlalo
        {
            get { return _mySikertelenSzamlalo; }
            set
            {
                _mySikertelenSzamlalo = value;
                OnPropertyChanged("SikertelenSzamlalo");
            }
        }

        public EmailSzamlalok SorbanSzamlalo
        {
            get { return _mySorbanSzamlalo; }
            set
            {
                _mySorbanSzamlalo = value;
                OnPropertyChanged("SorbanSzamlalo");
            }
        }

        #endregion

        #region *** INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string prop)
        {
            // The handler is copied to a local first, so an unsubscribe between the null check and
            // the call cannot leave a null delegate to invoke.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                PropertyChangedEventArgs e = new System.ComponentModel.PropertyChangedEventArgs(prop);
                handler(this, e);
            }
        }

        #endregion

        #region *** Listák változásai

        void hibaLista_ListChanged(object sender, ListChangedEventArgs e)
        {
            // The counter object is changed in place, not replaced, so its own property setter
            // never fires. The notifications below are raised by hand instead.
            UpdateSzamlalo(ref _mySikertelenSzamlalo, ref _hibaLista);
            OnPropertyChanged("SikertelenSzamlalo");
            OnPropertyChanged("SikertelenSzamlalo.sOsszes");
        }

        void feldolgozottLista_ListChanged(object sender, ListChangedEventArgs e)
        {
            UpdateSzamlalo(ref _mySikeresSzamlalo, ref _feldolgozottLista);
            OnPropertyChanged("SikeresSzamlalo");
            OnPropertyChanged("SikeresSzamlalo.sOsszes");
        }

        /// <summary>
        /// Unlike the sent and failed handlers, this one raises no "sOsszes" notification.
        /// </summary>
        private void feldolgozandoLista_ListChanged(object sender, ListChangedEventArgs e)
        {
            UpdateSzamlalo(ref _mySorbanSzamlalo, ref _feldolgozandoLista);
            OnPropertyChanged("SorbanSzamlalo");
        }

        private void naploLista_ListChanged(object sender, ListChangedEventArgs e)
        {
            OnPropertyChanged("naploLista");
        }
        #endregion

        #region *** Public methods

        /// <summary>
        /// Stamps the mail and queues it through a blocking Dispatcher.Invoke, logs it, then wakes
        /// the worker. EFJ mail goes to the front. For example, with [A, B] queued, adding EFJ mail
        /// E gives [E, A, B], so E is sent next, though never ahead of a mail already being sent.
        /// </summary>
        public Guid AddEmail(Email level)
        {
            if (level != null)
            {
                // An identifier set by the caller is kept, so the caller can know it before
                // queueing. Only an unset one is replaced with a new Guid.
                if (level.Azonosito == default(Guid))
                    level.Azonosito = Guid.NewGuid();
                level.Idopont = DateTime.Now;
                level.Uzenet = Lokalizacio.Instance.GetUIString("EF_ROGZITVE");

                if (level.Tipus == EmailTipus.EFJ)
                {
                    this.Dispatcher.Invoke(new Action(() =>
                    {
                        lock (this)
                        {
                            feldolgozandoLista.Insert(0, level);
                        }
                    }));
                }
                else
                {
                    this.Dispatcher.Invoke(new Action(() =>
                    {
                        lock (this)
                        {
                            feldolgozandoLista.Add(level);
                        }
                    }));
                }


                NaploBejegyzes(string.Format(Lokalizacio.Instance.GetUIString("EF_FELVEVE"),
                    level.Tipus,
                    level.sTo,
                    level.Azonosito), EventLogEntryType.Information);
                // If the worker is busy, this leaves the event set. Because the worker resets it
                // before draining, mail added during a pass is either picked up by that pass or
                // triggers another one.
                _workRequested.Set();
            }
            return level.Azonosito;
        }

        /// <summary>
        /// This only signals the stop. BulkSend does not check the event, so a pass already running
        /// drains the whole pending list before the worker loop sees it.
        /// </summary>
        public void BeginStop()
        {
            _stopRequested.Set();
            NaploBejegyzes(Lokalizacio.Instance.GetUIString("EF_LEALL"), EventLogEntryType.Information);
        }

        public bool EndStop(int timeout)
        {
            // Waits up to timeout milliseconds and returns true once DoWork has reached its
            // finally block.
            return _stopped.WaitOne(timeout);
        }

        public void EndStop(bool force)
        {
            // WaitOne(0) tests the event without blocking. The abort only happens when the worker
            // has not yet stopped. DoWork catches the abort, and its finally still sets _stopped.
            if (force && !_stopped.WaitOne(0))
            {
                NaploBejegyzes(Lokalizacio.Instance.GetUIString("EF_F_LEALL"), EventLogEntryType.Warning);
                _feldolgozoSzal.Abort();
            }
        }

        #endregion

        #region *** private methods

        private void DoWork()
        {
            Thread.CurrentThread.Name = "Email küldő szál";
            try
            {
                NaploBejegyzes(Lokalizacio.Instance.GetUIString("EF_ELINDULT"), EventLogEntryType.Information);
                while (!_stopRequested.WaitOne(0))
                {
                    // Blocks until any of the three events is set. The checks below handle work
                    // before an SMTP change. If both are set, the change stays signalled and is
                    // handled on the next iteration, because WaitAny returns at once for a set
                    // event. With stop and work both set, the work is done before the loop
                    // condition ends the loop.
                    WaitHandle.WaitAny(new WaitHandle[] { _stopRequested, _workRequested, _changeSmtpRequested });

                    if (_workRequested.WaitOne(0))
                    {
                        // Reset before sending, not after, so an AddEmail during the pass sets the
                        // event again instead of being lost.
                        _workRequested.Reset();
                        if (SmtpHelyes)
                        {
                            FeldolgozasAlatt = true;
                            NaploBejegyzes(Lokalizacio.Instance.GetUIString("EF_FELADAT"), EventLogEntryType.Information);
                            try
                            {
                                BulkSend();
                            }
                            finally
                            {
                                FeldolgozasAlatt = false;
                                NaploBejegyzes(Lokalizacio.Instance.GetUIString("EF_FELADAT_VEGE"), EventLogEntryType.Information);
                            }
                        }
                        else
                        {
                            // The pending mail stays queued. The SMTP-change branch below requests
                            // work again, so it is sent once valid settings are applied.
                            NaploBejegyzes(Lokalizacio.Instance.GetUIString("EF_FELADAT_SMTP_ROSSZ"), EventLogEntryType.Warning);
                        }
                    }
                    else if (_changeSmtpRequested.WaitOne(0))
                    {
                        _changeSmtpRequested.Reset();
                        SetSmtpHelyes();
                        // Re-requests work after the settings are checked again, so mail that
                        // waited while SMTP was invalid gets sent.
                        _workRequested.Set();
                    }

                }
            }
            catch (ThreadAbortException) { }
            finally
            {
                // In finally, so EndStop returns after a normal exit, after an exception, and
                // after an abort.
                _stopped.Set();
                NaploBejegyzes(Lokalizacio.Instance.GetUIString("EF_LEALLITVA"), EventLogEntryType.Information);
            }
        }

        private void BulkSend()
        {
            // Runs on the worker thread, so the UI stays free while mail is sent. The lock is held
            // only while the next e-mail is read: Send marshals its list changes to the UI thread,
            // where AddEmail takes the same lock, so holding it across a send would deadlock.
            while (true)
            {
                Email level;
                lock (this)
                {
                    if (feldolgozandoLista.Count == 0)
                        break;
                    // The mail is only read here. Every path in Send removes it with
                    // feldolgozandoLista.Remove, and that removal is what lets this loop move on
                    // to the next mail.
                    level = feldolgozandoLista[0];
                }
                Send(level);
            }
        }

        private void Send(Email level)
        {
            try
            {
                bool result = false;
                NaploBejegyzes(string.Format(Lokalizacio.Instance.GetUIString("EF_KULDES"),
                    level.Tipus,
                    level.sTo,
                    level.Azonosito), EventLogEntryType.Information);

                try
                {
                    // In debug mode with a debug address, all recipients of the message are
                    // replaced by that one address. The Message object itself is changed, so the
                    // change stays on the mail shown in the lists.
                    if (_debugMode && !String.IsNullOrEmpty(_debugToAddress))
                    {
                        level.Message.Bcc.Clear();
                        level.Message.Cc.Clear();
                        level.Message.To.Clear();
                        level.Message.To.Add(_debugToAddress);
                    }
                    // Sending is skipped only when debug mode and simulation are both on. result
                    // is still set to true then, so a simulated mail is handled as sent.
                    if (!_debugMode || !_debugSimulateSending)
                    {
                        _emailSenderService.SendMail(level.Message);
                    }
                    result = true;
                }
                catch (Exception e)
                {
                    Logolas.Instance.Error("Nem sikerült az emailt elküldeni!", e);
                    NaploBejegyzes(
                        String.Format(
                            Lokalizacio.Instance.GetUIString("EF_HIBAA"),
                            level.Tipus,
                            level.sTo,
                            level.Azonosito,
                            e.Message),
                        EventLogEntryType.Error);
                    // A failed send keeps result false, so the else branch below moves the mail to
                    // the failed list with this message and time.
                    level.Uzenet = String.Format("{0}{1}", Lokalizacio.Instance.GetUIString("EF_HIBA"), e.Message);
                    level.Idopont = DateTime.Now;
                }
                if (result)
                {
                    level.Idopont = DateTime.Now;
                    level.Uzenet = Lokalizacio.Instance.GetUIString("EF_SIKERESEN");
                    // The completion callback runs on the worker thread before the mail is moved
                    // between lists.
                    if (level.KuldesBefejezodott != null) level.KuldesBefejezodott.KuldesVege(true);
                    // The mail is added to the sent list before it is removed from the pending
                    // list, so for a moment it is counted in both counters.
                    this.Dispatcher.Invoke(new Action<Email>(feldolgozottLista.Add), level);
                    this.Dispatcher.Invoke(new Func<Email, bool>(feldolgozandoLista.Remove), level);

                    //Ha nincs több EFJ email ugyanehhez a feladó jegyzékhez, akkor a szerepük lesz a feltöltési folyamatban, ValamintEFJ allapota EmailSikeres
                    // Checked and saved on the UI thread, where the lists change and the list is in use.
                    this.Dispatcher.Invoke(new Action(() =>
                    {
                        // The mail was already removed from the pending list above, so it does not
                        // count against itself here. For example, with three EFJ mails for the
                        // same Feladojegyzek Id, nothing happens until the third is sent. If any
                        // of them is in the failed list, this status is never set by this path.
                        if (level.Feladojegyzek != null && !feldolgozandoLista.Any<Email>(e => e.Tipus == EmailTipus.EFJ && e.Feladojegyzek != null && e.Feladojegyzek.Id == level.Feladojegyzek.Id)
                            && !hibaLista.Any<Email>(e => e.Tipus == EmailTipus.EFJ && e.Feladojegyzek != null && e.Feladojegyzek.Id == level.Feladojegyzek.Id))
                        {
                            // The status change is saved immediately, and the matching upload
                            // entries are then taken off efjUploadList.
                            level.Feladojegyzek.EfjStatus = EfjAllapot.EmailSikeres;
                            level.Feladojegyzek.Save();
                            // Entries still in the KozvetlenSikertelen state are kept. ToList takes a copy
                            // first, because removing items from efjUploadList while enumerating it
                            // would throw.
                            foreach (IFeladojegyzek f in efjUploadList.Where(e => e.Id == level.Feladojegyzek.Id && e.EfjStatus != EfjAllapot.KozvetlenSikertelen).ToList())
                            {
                                this.Dispatcher.Invoke(new Func<IFeladojegyzek, bool>(efjUploadList.Remove), f);
                            }
                        }
                    }));

                    NaploBejegyzes(string.Format(Lokalizacio.Instance.GetUIString("EF_SIKERESENA"),
                        level.Tipus,
                        level.sTo,
                        level.Azonosito), EventLogEntryType.Information);
                }
                else
                {
                    // Without an exception the mail still goes to the failed list, with the error
                    // text and time that were set in the inner catch.
                    if (level.KuldesBefejezodott != null) level.KuldesBefejezodott.KuldesVege(false);
                    this.Dispatcher.Invoke(new Action<Email>(hibaLista.Add), level);
                    this.Dispatcher.Invoke(new Func<Email, bool>(feldolgozandoLista.Remove), level);
                }
            }
            catch (Exception e)
            {
                Logolas.Instance.Error("Nem sikerült az emailt elküldeni!", e);
                NaploBejegyzes(string.Format(Lokalizacio.Instance.GetUIString("EF_HIBAS_EMAIL_KULDES"),
                    level.Tipus,
                    level.sTo,
                    level.Azonosito, e.Message), EventLogEntryType.Error);
                level.Uzenet = String.Format("{0}{1}", Lokalizacio.Instance.GetUIString("EF_HIBA"), e.Message);
                if (level.KuldesBefejezodott != null) level.KuldesBefejezodott.KuldesVege(false);
                level.Idopont = DateTime.Now;
                this.Dispatcher.Invoke(new Action<Email>(hibaLista.Add), level);
                this.Dispatcher.Invoke(new Func<Email, bool>(feldolgozandoLista.Remove), level);
            }
        }

        /// <summary>
        /// Counts are rebuilt from scratch on every list change. For example, a list holding two
        /// Cimirat mails and one EFJ mail gives Osszes 3, Cimirat 2, EFJ 1 and 0 for the rest. A
        /// type outside the five cases counts only toward Osszes.
        /// </summary>
        private void UpdateSzamlalo(ref EmailSzamlalok szamlalo, ref BindingList<Email> lista)
        {
            szamlalo.Osszes = 0;
            szamlalo.Szallitas_elorejelzes = 0;
            szamlalo.Szallitas_megrendeles = 0;
            szamlalo.Cimirat = 0;
            szamlalo.EFJ = 0;
            szamlalo.Tajekoztato = 0;

            szamlalo.Osszes = lista.Count;
            //UploadEFJ szamláló
            szamlalo.UploadEFJ = efjUploadList.Count(e => e.EfjStatus == EfjAllapot.KozvetlenSikeres);

            foreach (Email e in lista)
            {
                switch (e.Tipus)
                {
                    case EmailTipus.Szallitas_elorejelzes: szamlalo.Szallitas_elorejelzes++; break;
                    case EmailTipus.Szallitas_megrendeles: szamlalo.Szallitas_megrendeles++; break;
                    case EmailTipus.Cimirat: szamlalo.Cimirat++; break;
                    case EmailTipus.EFJ: szamlalo.EFJ++; break;
                    case EmailTipus.Tajekoztato: szamlalo.Tajekoztato++; break;
                }
            }
        }

        /// <summary>
        /// Can be called from any thread. The entry is inserted at index 0 directly on the UI
        /// thread, or through a blocking Dispatcher.Invoke from any other thread.
        /// </summary>
        public void NaploBejegyzes(string uzenet, EventLogEntryType tipus)
        {
            UtolsoNaploBejegyzes = uzenet;
            if (this.Dispatcher.CheckAccess())
            {
                naploLista.Insert(0, new EmailNaploBejegyzes(uzenet, tipus));
            }
            else
            {
                this.Dispatcher.Invoke(new Action<int, EmailNaploBejegyzes>
                    (naploLista.Insert), 0, new EmailNaploBejegyzes(uzenet, tipus));

            }

            // Trims from the end, where the oldest entries are. For example, with 101 entries
            // after an insert, the last one is removed and 100 remain.
            if (naploLista.Count > 100)
                while (naploLista.Count > 100)
                {
                    if (this.Dispatcher.CheckAccess())
                    {
                        var de = naploLista[naploLista.Count - 1];
                        naploLista.Remove(de);
                    }
                    else
                    {
                        var de = naploLista[naploLista.Count - 1];
                        this.Dispatcher.Invoke(new Func<EmailNaploBejegyzes, bool>
                           (naploLista.Remove), de);
                    }
                }
        }

        public void SmtpBeallitasokValtoztak()
        {
            // Only signals. The settings are reread and the sender rebuilt on the worker thread,
            // in DoWork.
            _changeSmtpRequested.Set();
            NaploBejegyzes(Lokalizacio.Instance.GetUIString("EF_SMTP_CHANGED"), EventLogEntryType.Information);
        }

        /// <summary>
        /// Loads the stored SMTP settings and does work only when they differ from the last applied
        /// ones. In that case it stores them, validates the server name and builds a new sender.
        /// When they are unchanged, SmtpHelyes keeps its previous value. Any exception leaves
        /// SmtpHelyes false, and the warning is logged after every call that ends with it false.
        /// </summary>
        private void SetSmtpHelyes()
        {
            try
            {
                using (BeallitasokManager man = new BeallitasokManager())
                {
                    SmtpBeallitasok sbj = man.GetSmtpBeallitasok();
                    if (!man.SmtpBeallitasEgyezik(sbj, _smtpBeallitasok))
                    {
                        // Stored before validation, so invalid settings are remembered too. A
                        // later identical set is then skipped, and SmtpHelyes stays false.
                        _smtpBeallitasok = sbj;
                        try
                        {
                            if (ValidSmtpServerName())
                            {
                                SetSmtpClient();
                                SmtpHelyes = true;
                            }
                            else
                            {
                                SmtpHelyes = false;
                            }
                        }
                        catch
                        {
                            SmtpHelyes = false;
                        }
                    }
                }
            }
            catch
            {
                SmtpHelyes = false;
            }
            if (!SmtpHelyes)
            {
                NaploBejegyzes(Lokalizacio.Instance.GetUIString("EF_ROSSZ_SMTP"), EventLogEntryType.Warning);
            }
        }

        private void SetSmtpClient()
        {
            // Copies the stored settings into a new SmtpSettings and replaces the service used by
            // Send. It runs from the constructor before the worker starts, and later only on the
            // worker thread, which is also the thread that calls Send.
            var settings = new SmtpSettings
            {
                AuthenticationNeeded = _smtpBeallitasok.bAuthNeeded,
                Password = _smtpBeallitasok.smtpPassword,
                UserName = _smtpBeallitasok.smtpUser,
                ServerName = _smtpBeallitasok.smtpServerName,
                SmtpPort = _smtpBeallitasok.smtpPort,
                SslEnabled = _smtpBeallitasok.sslEnabled,
                UseCramMd5Authentication = _smtpBeallitasok.cramMD5
            };
            _emailSenderService = EmailSenderServiceFactory.Create(settings);
        }

        private bool ValidSmtpServerName()
        {
            // Ellenőrzi, hogy a domain név rendben van-e.
            return (Regex.IsMatch(_smtpBeallitasok.smtpServerName, @"^([A-Za-z0-9]+)(([\.\-]?[a-zA-Z0-9]+)*)\.([A-Za-z]{2,})$") ||
                // vagy azt, hogy az IP cím érvényes-e.
                Regex.IsMatch(_smtpBeallitasok.smtpServerName, @"^([1-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])" +
                    @"\.(([0-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])\.){2}([0-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])$"));
        }

        /// <summary>
        /// Stays null until a valid configuration is applied. SmtpHelyes is set true only after
        /// this has been assigned, so Send never reaches it while it is null.
        /// </summary>
        private IEmailSenderService _emailSenderService;

        #endregion

    }
}
