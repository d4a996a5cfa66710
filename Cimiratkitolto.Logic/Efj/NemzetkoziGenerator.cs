/*
 * Builds the international e-FJ XML files for one NemzetkoziFeladojegyzek, writes each into the
 * list's own e-FJ folder and a per-user timestamped copy folder, and then queues e-mails, uploads
 * through the web service, or only marks the list, depending on the channel. Start checks the
 * settings and either raises WizardRequested and stops, or goes on to Continue; Continue can also
 * be called directly with replacement settings. CreateEfjAdatok puts all normal items into one 'N'
 * entry and wraps a separate entry for each inverse item into one summary 'I' file. The instance
 * is its own ISorszamProvider, and the counter is reset before each entry so item numbers restart
 * at 1.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Text;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic.Efj
{
  /// <summary>
  /// The international twin of Generator: builds the e-FJ XML files of one NemzetkoziFeladojegyzek,
  /// saves them, then sends them by e-mail or web service depending on the configured channel, and
  /// reports back through events.
  /// </summary>
  public class NemzetkoziGenerator : ISorszamProvider, EfjGenerator
  {
    public event EventHandler<WizardRequestedEventArgs> WizardRequested;
    public event EventHandler Completed;
    public event EventHandler Canceled;

    /// <summary>
    /// Settings and addressing are loaded once here, so later edits to the stored settings do not
    /// reach this instance.
    /// </summary>
    public NemzetkoziGenerator(NemzetkoziFeladojegyzek feladojegyzek)
    {
      if (feladojegyzek == null)
        throw new ArgumentNullException("feladojegyzek");

      _jegyzek = feladojegyzek;
      _beallitas = new BeallitasokManager().GetEfjKuldesBeallitas();
      _cimzesiAdatok = new NemzetkoziEmailCimManager().GetEFJEmailCimek(_jegyzek);
    }

    private readonly NemzetkoziFeladojegyzek _jegyzek;
    private EfjKuldesBeallitas _beallitas;
    private EmailCimzesAdatok _cimzesiAdatok;

    /// <summary>
    /// Replacing this before Continue changes both the addresses SendEmail uses and what
    /// GetBeallitasok validates.
    /// </summary>
    public EmailCimzesAdatok CimzesiAdatok { get { return _cimzesiAdatok; } set { _cimzesiAdatok = value; } }

    /// <summary>
    /// A channel passed in overrides the stored one for this run only; if the settings are not
    /// valid, the wizard event fires and the flow waits for Continue to be called.
    /// </summary>
    public void Start(EfjCsatorna? efjCsatorna = null)
    {
      // The override is written into the loaded settings object, so a later Continue with non-null
      // settings replaces that object and drops the override.
      if (efjCsatorna.HasValue)
        _beallitas.Csatorna = efjCsatorna.Value;

      if (!GetBeallitasok())
        return;

      Continue();
    }

    /// <summary>
    /// Settings passed in replace the loaded ones entirely. The files are always created and saved
    /// before the channel decides what happens next.
    /// </summary>
    public void Continue(EfjKuldesBeallitas efjKuldesBeallitasok = null)
    {
      if (efjKuldesBeallitasok != null)
        _beallitas = efjKuldesBeallitasok;

      // If building or saving the files throws, the exception leaves Continue before any status
      // change, so no Save runs and Completed is not raised.
      IList<IJegyzekXml> efjk = CreateEfjAdatok();
      SaveEfjs(efjk);

      if (_beallitas.Csatorna == EfjCsatorna.Email)
      {
        // On this channel the status stays EmailSikertelen; nothing in this class raises it after
        // the mails are queued.
        _jegyzek.EfjStatus = EfjAllapot.EmailSikertelen;
        _jegyzek.Save();

        // Earlier EFJ error entries of this list are dropped before the new mails are queued.
        RemoveEfjLogs();
        SendEmail(efjk);
      }
      else if (_beallitas.Csatorna == EfjCsatorna.Kozvetlen)
      {
        _jegyzek.EfjStatus = EfjAllapot.KozvetlenSikertelen;
        _jegyzek.Save();
        // Removing first and adding afterwards keeps the list in efjUploadList exactly once,
        // whatever the upload result.
        EmailManager.Instance.efjUploadList.Remove(_jegyzek);

        // Example with two files: two empty upload results give "  ", which is whitespace and
        // counts as success; if the second result is "err", the result is "  err" and the status
        // stays KozvetlenSikertelen.
        if (string.IsNullOrWhiteSpace(SendWS(efjk)))
        {
          _jegyzek.EfjStatus = EfjAllapot.KozvetlenSikeres;
          _jegyzek.Save();
          RemoveEfjLogs();
        }

        EmailManager.Instance.efjUploadList.Add(_jegyzek);
      }
      else
      {
        // Any channel other than e-mail or web service only marks the list, and nothing is sent.
        _jegyzek.EfjStatus = EfjAllapot.Adathordozo;
        _jegyzek.Save();
      }

      OnCompleted();
    }

    public void Cancel()
    {
      OnCanceled();
    }

    private void RemoveEfjLogs()
    {
      // ToList copies the matches first, so removing from hibaLista does not change the collection
      // while it is being enumerated.
      foreach (var log in EmailManager.Instance.hibaLista.Where(e => e.Tipus == EmailTipus.EFJ && e.Feladojegyzek != null && e.Feladojegyzek.Id == _jegyzek.Id).ToList())
      {
        EmailManager.Instance.hibaLista.Remove(log);
      }
    }

    /// <summary>
    /// Same folder layout as Generator: CelMappa\&lt;user&gt;\&lt;timestamp&gt; and the list's own e-FJ
    /// folder. The files are written in UTF-8, the encoding the international list data declares.
    /// </summary>
    private void SaveEfjs(IList<IJegyzekXml> efjk)
    {
      // One timestamp serves every file of the batch, so they share one copy folder.
      // UtolsoEfjGeneralas reaches storage only with the later Save calls in Continue.
      DateTime datum = DateTime.Now;
      _jegyzek.UtolsoEfjGeneralas = datum;
      foreach (var efj in efjk)
      {
        try
        {
          // Invalid file-name characters are stripped from the user name, so a name such as "a/b"
          // gives the folder "ab".
          var felhasznaloMappa = Path.Combine(_beallitas.CelMappa, Path.Combine(ToFileName(FelhasznaloEntity.AktualisFelhasznalo.FelhasznaloNev), datum.ToString("yyyy.MM.dd. HH.mm.ss")));
          if (!Directory.Exists(felhasznaloMappa))
            Directory.CreateDirectory(felhasznaloMappa);

          // An existing e-FJ folder is kept, so older files stay beside the new ones, and a file
          // with the same name is overwritten.
          if (!Directory.Exists(_jegyzek.GetEfjFolder()))
            Directory.CreateDirectory(_jegyzek.GetEfjFolder());

          var efjFile = Path.Combine(_jegyzek.GetEfjFolder(), efj.FajlNev);
          // UTF8Encoding(false) writes no byte order mark.
          using (var stream = new StreamWriter(efjFile, false, new UTF8Encoding(false)))
          {
            stream.Write(efj.ToString());
          }

          File.Copy(efjFile, Path.Combine(felhasznaloMappa, efj.FajlNev), true);
        }
        catch (Exception ex)
        {
          Logolas.Instance.Error("Váratlan hiba történt az EFJ-k mentése közben!", ex);
          // A bare throw keeps the original stack trace. The first failing file stops the
          // remaining files.
          throw;
        }
      }
    }

    /// <summary>
    /// Queues one e-mail per e-FJ file, each with that file as its attachment.
    /// </summary>
    private void SendEmail(IList<IJegyzekXml> efjk)
    {
      try
      {
        foreach (var efj in efjk)
        {
          var email = new EmailMessage();
          var log = new Email(_jegyzek);

          // Addresses may be split by ';' or ','. To entries are added as they are, while Cc
          // entries are trimmed.
          email.Sender = new EmailAddress(_cimzesiAdatok.Felado);
          foreach (var emailCim in _cimzesiAdatok.Cimzett.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
          {
            if (!string.IsNullOrEmpty(emailCim))
              email.To.Add(emailCim);
          }

          if (!string.IsNullOrEmpty(_cimzesiAdatok.CC))
          {
            foreach (var emailCim in _cimzesiAdatok.CC.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
              if (!string.IsNullOrEmpty(emailCim))
                email.Cc.Add(emailCim.Trim());
            }
          }

          log.Tipus = EmailTipus.EFJ;
          email.Subject = _cimzesiAdatok.Targy;
          email.Attachments.Add(new EmailAttachment(Path.Combine(_jegyzek.GetEfjFolder(), efj.FajlNev)));
          email.Body = "Az e-feladójegyzékek csatolásra kerültek.";
          log.Uzenet = "";
          log.Message = email;
          EmailManager.Instance.AddEmail(log);
        }
      }
      catch (Exception ex)
      {
        // Errors are only logged, so Continue still raises Completed. Mails queued before the
        // failure stay queued.
        Logolas.Instance.Error("Váratlan hiba történt az EFJ e-mailek összeállítása közben!", ex);
      }
    }

    /// <summary>
    /// Returns the error text of all uploads; empty or whitespace means every upload succeeded.
    /// </summary>
    private string SendWS(IList<IJegyzekXml> efjk)
    {
      var rLog = string.Empty;
      try
      {
        foreach (var efj in efjk)
        {
          // An exception from one upload skips the remaining files and appends a fixed error text,
          // which makes the whole result count as a failure.
          rLog = string.Join(" ", rLog, EFJUploadManager.UploadEfjFile(Path.Combine(_jegyzek.GetEfjFolder(), efj.FajlNev)));
        }
      }
      catch
      {
        rLog = string.Join(" ", rLog, "Hiba történt a beküldés során!");
      }
      return rLog;
    }

    /// <summary>
    /// Same software string as Generator. Normal items go into one file of type 'N'; each inverse
    /// item gets its own entry, and these are wrapped into one summary file of type 'I'.
    /// </summary>
    private IList<IJegyzekXml> CreateEfjAdatok()
    {
      string efjSzoftver = ConfigurationManager.AppSettings.Get("version");
      // The key is compared with "True" ignoring case; any other value or a missing key means
      // offline.
      bool online = string.Compare(ConfigurationManager.AppSettings.Get("OnLineMode"), "True", true) == 0;
      efjSzoftver += online ? " Online" : " Offline";
      using (var uow = new UnitOfWorkGlobalDb())
      {
        string lekerdezesiDatum = "";
        try
        {
          if (online)
          {
            // Online mode takes the row with the newest load date and joins its load and creation
            // dates with no separator, as yyyy.MM.ddyyyy.MM.dd.
            var irasvedettAdat = uow.IrasvedettAdatRepo.GetList().OrderByDescending(t => t.BetoltesDatuma).FirstOrDefault();
            lekerdezesiDatum = irasvedettAdat.BetoltesDatuma.ToString("yyyy.MM.dd") + irasvedettAdat.EloallitasDatuma.ToString("yyyy.MM.dd");
          }
          else
          {
            lekerdezesiDatum = uow.IrasvedettAdatRepo.GetList().OrderByDescending(t => t.EloallitasDatuma).FirstOrDefault().EloallitasDatuma.ToString("yyyy.MM.dd");
          }
        }
        catch { }
        // With no rows, FirstOrDefault gives null and the member access throws. The empty catch
        // then leaves the date empty, so the string ends in a space.
        efjSzoftver = efjSzoftver + " " + lekerdezesiDatum;
      }

      // Zaras must have a value, because .Value throws InvalidOperationException on null.
      // Megallapodas below must also be set.
      var efjAdat = new NemzetkoziAdat
      {
        EfjSzoftver = efjSzoftver,
        EfjZaras = _jegyzek.Zaras.Value
      };

      // The account number is left empty when the cash-on-delivery mode is "UV_KP".
      var ugyfelAdat = new NemzetkoziUgyfelAdat
      {
        FeladoVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito,
        FeladoNev = _jegyzek.FeladoNev,
        FeladoSzervezet = _jegyzek.FeladoCegMegnevezes,
        FeladoMegallapodas = _jegyzek.Megallapodas.Azonosito,
        FeladoMegjegyzes = null,
        FeladoSzamlaszam = _jegyzek.UvKezMod != "UV_KP" ? _jegyzek.Szamlaszam : string.Empty,
        FeladoOrszag = _jegyzek.FeladoOrszagKod,
        FeladoIrsz = _jegyzek.FeladoIranyitoszam,
        FeladoHelyseg = _jegyzek.FeladoTelepules,
        FeladoKozelebbiCim = _jegyzek.FeladoTeljeKozelebbiCim,
        FeladoKozteruletNev = _jegyzek.FeladoKozteruletNev,
        FeladoKozteruletJelleg = _jegyzek.FeladoJelleg,
        FeladoHazszam = _jegyzek.FeladoHazszam,
        VarhatFeladasiDatum = _jegyzek.Feladas.ToString("yyyy.MM.dd")
      };

      var listEfj = new List<IJegyzekXml>();
      // Both queries are lazy, so Any and the later Select or foreach each enumerate Kuldemenyek
      // again.
      var kuldemenyNormal = _jegyzek.Kuldemenyek.Where(k => k.IsInverz == false);
      var kuldemenyInverz = _jegyzek.Kuldemenyek.Where(k => k.IsInverz == true);

      if (kuldemenyNormal.Any())
      {
        // ToArray runs right after the reset, so with three normal items the sequence numbers come
        // out as 1, 2 and 3.
        ResetSorszam();
        var efj = new NemzetkoziJegyzekAdat
        {
          EfjAdat = efjAdat,
          UgyfelAdat = ugyfelAdat,
          TomegesAdat = new NemzetkoziTomegesAdat
          {
            NyilvantartottTetelek = kuldemenyNormal.Select(k => new NemzetkoziCsomag(k, _jegyzek, this, false)).ToArray()
          }
        };
        efj.FajlNev = GetFileName(efj.TipusChar, 1);
        listEfj.Add(efj);
      }

      if (kuldemenyInverz.Any())
      {
        var inverzEFjList = new List<NemzetkoziJegyzekAdat>();
        var i = 1;
        foreach (var kuldemeny in kuldemenyInverz)
        {
          // Each inverse entry holds one item, which therefore always gets sequence number 1.
          ResetSorszam();
          // The item's recipient fills the sender block of its own entry, with an empty account
          // number. Street name, street type and house number are not set here.
          var efj = new NemzetkoziJegyzekAdat
          {
            EfjAdat = efjAdat,
            UgyfelAdat = new NemzetkoziUgyfelAdat
            {
              FeladoVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito,
              FeladoNev = kuldemeny.CimzettNev,
              FeladoSzervezet = kuldemeny.CimzettSzervezet,
              FeladoMegallapodas = _jegyzek.Megallapodas.Azonosito,
              FeladoMegjegyzes = null,
              FeladoSzamlaszam = string.Empty,
              FeladoOrszag = kuldemeny.CimzettOrszag,
              FeladoIrsz = kuldemeny.CimzettIranyitoszam,
              FeladoHelyseg = kuldemeny.CimzettTelepules,
              FeladoKozelebbiCim = kuldemeny.CimzettCim,
              VarhatFeladasiDatum = _jegyzek.Feladas.ToString("yyyy.MM.dd")
            },
            TomegesAdat = new NemzetkoziTomegesAdat
            {
              NyilvantartottTetelek = new[] { new NemzetkoziCsomag(kuldemeny, _jegyzek, this, true) }
            }
          };
          // These names only label the inner entries; SaveEfjs writes only the summary file that
          // holds them.
          efj.FajlNev = GetFileName(efj.TipusChar, i++);
          inverzEFjList.Add(efj);
        }

        // A new Guid is generated on every run, so regenerating the same list gives a different
        // summary id.
        listEfj.Add(new NemzetkoziJegyzekAdatok
        {
          OsszesitettJegyzekId = Guid.NewGuid().ToString(),
          FajlNev = GetFileName('I', 1),
          JegyzekdAdatok = inverzEFjList.ToArray()
        });
      }

      return listEfj;
    }

    /// <summary>
    /// The wizard is also requested when automatic sending is turned off, so in that case the user
    /// is always asked.
    /// </summary>
    private bool GetBeallitasok()
    {
      // The e-mail addressing is checked only when the channel is Email.
      if (!_beallitas.IsValid() || !_beallitas.EFJAutoKuldes || (_beallitas.Csatorna == EfjCsatorna.Email && !_cimzesiAdatok.IsValid()))
      {
        OnWizardRequested(new WizardRequestedEventArgs(this));
        return false;
      }

      return true;
    }

    private void OnWizardRequested(WizardRequestedEventArgs e)
    {
      // ?.Invoke reads the delegate once, so with no subscribers nothing happens.
      WizardRequested?.Invoke(this, e);
    }

    private void OnCompleted()
    {
      Completed?.Invoke(this, EventArgs.Empty);
    }

    private void OnCanceled()
    {
      Canceled?.Invoke(this, EventArgs.Empty);
    }

    #region Segédmetódusok

    /// <summary>
    /// For example: mpefj_&lt;user id&gt;_240115143005_N001.xml.
    /// </summary>
    private string GetFileName(char tipus, int sorszam)
    {
      // The name has one-second resolution. The summary file and the first inner inverse entry
      // both use 'I' and 1, so within the same second they get the same name.
      return $"mpefj_{FelhasznaloEntity.AktualisFelhasznalo.Azonosito}_{DateTime.Now:yyMMddHHmmss}_{tipus}{sorszam:000}.xml";
    }

    private string ToFileName(string name)
    {
      // A null or empty name is returned unchanged.
      if (!string.IsNullOrEmpty(name))
      {
        foreach (char c in Path.GetInvalidFileNameChars())
          name = name.Replace(c.ToString(), string.Empty);
      }
      return name;
    }
    #endregion

    #region ISorszamProvider
    /// <summary>
    /// The counter is 0 until ResetSorszam first sets it to 1. GetSorszam returns the value and
    /// then increments it.
    /// </summary>
    private int sorszam;

    public int GetSorszam()
    {
      return sorszam++;
    }

    private void ResetSorszam()
    {
      sorszam = 1;
    }
    #endregion
  }
}
