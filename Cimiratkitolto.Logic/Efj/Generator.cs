/*
 * Builds e-FJ XML documents from a Feladojegyzek, writes them to disk and dispatches them by the
 * configured channel: queued e-mails, web-service upload, or, for any other channel, saving only.
 * Start checks the loaded settings; if they fall short, it raises WizardRequested and stops, and
 * the host then calls Continue, optionally with new settings, or Cancel. Continue runs
 * CreateEfjAdatok, SaveEfjs and the channel step in that order, then saves the jegyzek's EfjStatus
 * and raises Completed. The instance also serves as ISorszamProvider, so the item objects it
 * creates draw sequence numbers from its shared counter.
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
  /// Each DalvorixCsomag receives this instance and can draw numbers from it through GetSorszam.
  /// </summary>
  public class Generator : ISorszamProvider, EfjGenerator
  {
    public event EventHandler<WizardRequestedEventArgs> WizardRequested;
    public event EventHandler Completed;
    public event EventHandler Canceled;

    /// <summary>
    /// Settings and recipient data are loaded once here. Later changes reach this instance only
    /// through Continue's argument or the CimzesiAdatok setter.
    /// </summary>
    public Generator(Feladojegyzek feladojegyzek)
    {
      if (feladojegyzek == null)
        throw new ArgumentNullException("feladojegyzek");

      _jegyzek = feladojegyzek;
      _beallitas = new BeallitasokManager().GetEfjKuldesBeallitas();
      _cimzesiAdatok = new EmailCimManager().GetEFJEmailCimek(_jegyzek);
    }

    private readonly Feladojegyzek _jegyzek;
    private EfjKuldesBeallitas _beallitas;
    private EmailCimzesAdatok _cimzesiAdatok;

    /// <summary>
    /// Replacing the recipient data affects both the validation in GetBeallitasok and the addresses
    /// that SendEmail uses.
    /// </summary>
    public EmailCimzesAdatok CimzesiAdatok { get { return _cimzesiAdatok; } set { _cimzesiAdatok = value; } }

    /// <summary>
    /// A given channel overrides the loaded one for this run, in memory only; nothing here saves
    /// it.
    /// </summary>
    public void Start(EfjCsatorna? efjCsatorna = null)
    {
      if (efjCsatorna.HasValue)
        _beallitas.Csatorna = efjCsatorna.Value;

      //Ha nem megfelelőek a beállítások, akkor megjelenítjük a párbeszédablakot
      if (!GetBeallitasok())
        return;

      Continue();
    }

    /// <summary>
    /// The order matters, because SendEmail and SendWS read the files that SaveEfjs has just
    /// written to the jegyzek's EFJ folder. A non-null argument replaces the current settings
    /// before anything is built.
    /// </summary>
    public void Continue(EfjKuldesBeallitas efjKuldesBeallitasok = null)
    {
      if (efjKuldesBeallitasok != null)
        _beallitas = efjKuldesBeallitasok;

      //1. Elkészítjük az e-FJ-ket
      IList<IJegyzekXml> efjk = CreateEfjAdatok();
      //2. Elmentjük és másoljuk az e-FJ-ket az XML konyvtárból a jegyzék eFJ könyvtárába
      SaveEfjs(efjk);

      //3. Csatorna alapján cselekszünk.
      if (_beallitas.Csatorna == EfjCsatorna.Email)
      {
        // The failure status is saved before sending. Within this method the e-mail branch never
        // upgrades it, because SendEmail only queues the messages.
        _jegyzek.EfjStatus = EfjAllapot.EmailSikertelen;
        _jegyzek.Save(); // csak mentünk, hogy futtatni lehessen...

        //EFJ-hez tartozó loggokat töröljük
        foreach (var log in EmailManager.Instance.hibaLista.Where(e => e.Tipus == EmailTipus.EFJ && e.Feladojegyzek != null && e.Feladojegyzek.Id == _jegyzek.Id).ToList())
        {
          EmailManager.Instance.hibaLista.Remove(log);
        }

        //4. Küldünk összesítő e-mailt
        SendEmail(efjk);
      }
      else if (_beallitas.Csatorna == EfjCsatorna.Kozvetlen)
      {
        _jegyzek.EfjStatus = EfjAllapot.KozvetlenSikertelen;
        _jegyzek.Save(); // csak mentünk, hogy futtatni lehessen...
        // The jegyzek is taken out of efjUploadList before the upload and added back at the end,
        // whatever the result.
        EmailManager.Instance.efjUploadList.Remove(_jegyzek);

        //5. Küldünk Webszolgáltatás e-feljegyzéket.

        if (string.IsNullOrWhiteSpace(SendWS(efjk)))
        {//sikeres
          // An empty or whitespace result from SendWS counts as success; any error text leaves the
          // status at KozvetlenSikertelen.
          _jegyzek.EfjStatus = EfjAllapot.KozvetlenSikeres;
          _jegyzek.Save();
          //EFJ-hez tartozó loggokat töröljük
          foreach (var log in EmailManager.Instance.hibaLista.Where(e => e.Tipus == EmailTipus.EFJ && e.Feladojegyzek != null && e.Feladojegyzek.Id == _jegyzek.Id).ToList())
          {
            EmailManager.Instance.hibaLista.Remove(log);
          }
        }

        EmailManager.Instance.efjUploadList.Add(_jegyzek);
      }
      else
      {
        // Any other channel only records the Adathordozo status, since SaveEfjs has already
        // written the files.
        _jegyzek.EfjStatus = EfjAllapot.Adathordozo;
        _jegyzek.Save();
      }

      // Tudatjuk a hívó félt, hogy vége a folyamatnak
      OnCompleted();
    }

    public void Cancel()
    {
      OnCanceled();
    }

    /// <summary>
    /// Writes every e-FJ into the jegyzek's EFJ folder and copies it into a per-user, per-run
    /// folder under CelMappa. One timestamp, taken at the start, names the run folder and is stored
    /// as UtolsoEfjGeneralas, so all files of a call share it. Any failure is logged and rethrown,
    /// which stops the remaining files.
    /// </summary>
    private void SaveEfjs(IList<IJegyzekXml> efjk)
    {
      DateTime datum = DateTime.Now;
      _jegyzek.UtolsoEfjGeneralas = datum;
      foreach (var efj in efjk)
      {
        try
        {
        // The run folder is CelMappa, then the user name with invalid file-name characters
        // removed, then the timestamp in yyyy.MM.dd. HH.mm.ss form.
        var felhasznaloMappa = Path.Combine(_beallitas.CelMappa, Path.Combine(ToFileName(FelhasznaloEntity.AktualisFelhasznalo.FelhasznaloNev), datum.ToString("yyyy.MM.dd. HH.mm.ss")));
        if (!Directory.Exists(felhasznaloMappa))
        {
          try
          {
            Directory.CreateDirectory(felhasznaloMappa);
          }
          catch (Exception ex)
          {
            Logolas.Instance.Error("Nem sikerült létrehozni az EFJ célkönyvtárat!", ex);
            felhasznaloMappa = _beallitas.CelMappa;
            throw ex;
          }
        }

        //Ha már van mappa, amiben tároljuk a jegyzék EFJ-ket, akkor azt nem töröljük. ez fontos új vagy törölt EFJ kezelésénél XP-n
        //Ha nincs, akkor csináljunk.
        if (!Directory.Exists(_jegyzek.GetEfjFolder()))
        {
          try
          {
            Directory.CreateDirectory(_jegyzek.GetEfjFolder());
          }
          catch (Exception ex)
          {
            Logolas.Instance.Error("Nem sikerült létrehozni az EFJ célkönyvtárat!", ex);
            throw ex;
          }
        }

        //Elmentjük a jegyzék EFJ mappájába az EFJ-t.
        var efjFile = Path.Combine(_jegyzek.GetEfjFolder(), efj.FajlNev);

        // Written in Windows-1250; false overwrites an existing file of the same name instead of
        // appending to it.
        using (var stream = new StreamWriter(efjFile, false, Encoding.GetEncoding("WINDOWS-1250")))
        {
          stream.Write(efj.ToString());
        }

        //Lemásoljuk a generált XML-ek közé is.
        File.Copy(efjFile, Path.Combine(felhasznaloMappa, efj.FajlNev), true);
      }
      catch (Exception ex)
      {
        Logolas.Instance.Error("Váratlan hiba történt az EFJ-k mentése közben!", ex);
        throw ex;
      }
        }
    }

    /// <summary>
    /// Queues one e-mail per e-FJ file, each with that file as its attachment. Any exception is
    /// logged, so some of the mails may already be queued when it stops.
    /// </summary>
    private void SendEmail(IList<IJegyzekXml> efjk)
    {
      try
      {
        foreach (var efj in efjk)
        {
          var email = new EmailMessage();
          var log = new Email(_jegyzek);

          email.Sender = new EmailAddress(_cimzesiAdatok.Felado);

          // Recipients may be separated by ';' or ',', and empty parts are dropped.
          foreach (var emailCim in _cimzesiAdatok.Cimzett.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
          {
            if (!string.IsNullOrEmpty(emailCim))
            {
              email.To.Add(emailCim);
            }
          }

          // CC is optional, and unlike the recipients each CC entry is trimmed.
          if (!string.IsNullOrEmpty(_cimzesiAdatok.CC))
          {
            foreach (var emailCim in _cimzesiAdatok.CC.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
              if (!string.IsNullOrEmpty(emailCim))
              {
                email.Cc.Add(emailCim.Trim());
              }
            }
          }

          log.Tipus = EmailTipus.EFJ;
          email.Subject = _cimzesiAdatok.Targy;
          var attachement = Path.Combine(_jegyzek.GetEfjFolder(), efj.FajlNev);
          email.Attachments.Add(new EmailAttachment(attachement));
          email.Body = "Az e-feladójegyzékek csatolásra kerültek.";
          log.Uzenet = "";
          log.Message = email;
          // AddEmail receives the log record that holds the message; nothing here waits for
          // delivery.
          EmailManager.Instance.AddEmail(log);
        }

      }
      catch (Exception ex)
      {
        Logolas.Instance.Error("Váratlan hiba történt az EFJ e-mailek összeállítása közben!", ex);
      }

    }

    /// <summary>
    /// Uploads the files one by one and joins each returned text onto rLog with a space. Continue
    /// treats an empty or whitespace result as success, so two uploads returning "" give "  ",
    /// which counts as success. An exception stops the remaining uploads and appends a fixed error
    /// text, which counts as failure.
    /// </summary>
    private string SendWS(IList<IJegyzekXml> efjk)
    {
      var rLog = string.Empty;
      //Az efj-ket egyenként feltöltjük a webszolgáltatásra
      try
      {
        foreach (var efj in efjk)
        {
          var attachement = Path.Combine(_jegyzek.GetEfjFolder(), efj.FajlNev);
          rLog = string.Join(" ", rLog, EFJUploadManager.UploadEfjFile(attachement));
        }
      }
      catch
      {
        rLog = string.Join(" ", rLog, "Hiba történt a beküldés során!");
      }
      return rLog;
    }


    /// <summary>
    /// Builds one JegyzekAdat for all normal shipments, plus one JegyzekAdat per inverz shipment
    /// wrapped in a single JegyzekAdatok. The EfjSzoftver label is the configured version, then "
    /// Online" or " Offline", then a space and date text from the newest IrasvedettAdat record. If
    /// that lookup throws, as it does on an empty table, the date text stays empty.
    /// </summary>
    private IList<IJegyzekXml> CreateEfjAdatok()
    {
      string efjSzoftver = ConfigurationManager.AppSettings.Get("version");
      // OnLineMode is compared case-insensitively, so "true" and "TRUE" also select online mode.
      if (string.Compare(ConfigurationManager.AppSettings.Get("OnLineMode"), "True", true) == 0)
      {
        efjSzoftver += " Online";
        using (var uow = new UnitOfWorkGlobalDb())
        {
          string lekerdezesiDatum = "";
          try
          {
            var irasvedettAdat = uow.IrasvedettAdatRepo.GetList().OrderByDescending(t => t.BetoltesDatuma).FirstOrDefault();
            // Online mode joins the load date and production date of the most recently loaded
            // record, each as yyyy.MM.dd, with no separator between them.
            lekerdezesiDatum = irasvedettAdat.BetoltesDatuma.ToString("yyyy.MM.dd") + irasvedettAdat.EloallitasDatuma.ToString("yyyy.MM.dd");
          }
          catch { }
          efjSzoftver = efjSzoftver + " " + lekerdezesiDatum;
        }
      }
      else
      {
        efjSzoftver += " Offline";
        using (var uow = new UnitOfWorkGlobalDb())
        {
          string lekerdezesiDatum = "";
          try
          {
            // Offline mode uses only the production date of the record with the newest production
            // date.
            lekerdezesiDatum = uow.IrasvedettAdatRepo.GetList().OrderByDescending(t => t.EloallitasDatuma).FirstOrDefault().EloallitasDatuma.ToString("yyyy.MM.dd");
          }
          catch { }
          efjSzoftver = efjSzoftver + " " + lekerdezesiDatum;
        }
      }

      //1. Adat előállítása
      var efjAdat = new Adat
      {
        EfjSzoftver = efjSzoftver,
        EfjZaras = _jegyzek.Zaras.Value
      };


      //2. Ugyfel adatok előállítása
      var ugyfelAdat = new UgyfelAdat
      {
        Engedelyszam = string.Empty,
        FeladoHazszam = _jegyzek.FeladoHazszam,
        FeladoHelyseg = _jegyzek.FeladoTelepules,
        FeladoIrsz = _jegyzek.FeladoIranyitoszam,
        FeladoKozelebbiCim = _jegyzek.FeladoTeljeKozelebbiCim,
        FeladoKozteruletJelleg = _jegyzek.FeladoJelleg,
        FeladoKozteruletNev = _jegyzek.FeladoKozteruletNev,
        FeladoMegallapodas = _jegyzek.Megallapodas.Azonosito,
        FeladoMegjegyzes = null,
        FeladoNev = _jegyzek.FeladoNev,
        FeladoSzamlaszam = _jegyzek.UvKezMod != "UV_KP" ? _jegyzek.Szamlaszam : string.Empty,
        FeladoVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito,
        KezdoAllas = null,
        ZaroAllas = null,
        UvFizMod = _jegyzek.UvKezMod,
        FeladoSzamlaszamRef = null,
        Dijszamitas = _jegyzek.Dijszamitas
      };

      //3. eFJ-k létrehozása megadott mennyiségű kuldemény alapján.
      var listEfj = new List<IJegyzekXml>();
      // Both queries are lazy, so each Any and Select below reads Kuldemenyek again.
      var kuldemenyNormal = _jegyzek.Kuldemenyek.Where(k => k.IsInverz == false);
      var kuldemenyInverz = _jegyzek.Kuldemenyek.Where(k => k.IsInverz == true);

      #region Preparálás
      if (kuldemenyNormal.Any())
      {
        // Item numbering restarts at 1 for every JegyzekAdat, because DalvorixCsomag takes its numbers
        // from GetSorszam on this instance.
        ResetSorszam();
        var efj = new JegyzekAdat
        {
          EfjAdat = efjAdat,
          IsInverz = false,
          IsLehivasos = _jegyzek.IsLehivasos,
          UgyfelAdat = ugyfelAdat,
          TomegesAdat = new TomegesAdat
              {
                //Normal kuldemenyeket hozzaadjuk a eFJ-hez
                NyilvantartottTetelek = kuldemenyNormal.Select(k => new DalvorixCsomag(k, _jegyzek, this, false)).ToArray(),
              }
        };
        efj.FajlNev = GetFileName(efj.TipusChar, 1);

        listEfj.Add(efj);
      }

      // Each inverz shipment gets its own JegyzekAdat whose sender fields hold that shipment's
      // recipient address, with IsLehivasos false and no account number.
      if (kuldemenyInverz.Any())
      {
        var osszesitett = true;

        var inverzEFjList = new List<JegyzekAdat>();
        var i = 1;
        foreach (var kuldemeny in kuldemenyInverz)
        {
          // Restarting the counter for each shipment means every single-item e-FJ numbers its item
          // from 1.
          ResetSorszam();

          var efj = new JegyzekAdat
          {
            EfjAdat = efjAdat,
            IsInverz = true,
            IsLehivasos = false,
            UgyfelAdat = new UgyfelAdat
            {
              Engedelyszam = string.Empty,
              FeladoHazszam = kuldemeny.CimzettKozteruletHazszam,
              FeladoHelyseg = kuldemeny.CimzettTelepules,
              FeladoIrsz = kuldemeny.CimzettIranyitoszam,
              FeladoKozelebbiCim = kuldemeny.CimzettCim,
              FeladoKozteruletJelleg = kuldemeny.CimzettKozteruletJelleg,
              FeladoKozteruletNev = kuldemeny.CimzettKozteruletNev,
              FeladoMegallapodas = _jegyzek.Megallapodas.Azonosito,
              FeladoMegjegyzes = null,
              FeladoNev = kuldemeny.CimzettNev,
              FeladoSzamlaszam = string.Empty,
              FeladoVevoKod = FelhasznaloEntity.AktualisFelhasznalo.Azonosito,
              KezdoAllas = null,
              ZaroAllas = null,
              UvFizMod = _jegyzek.UvKezMod,
              FeladoSzamlaszamRef = null,
              Dijszamitas = _jegyzek.Dijszamitas
            },
            TomegesAdat = new TomegesAdat()
            {
              NyilvantartottTetelek = new[] { new DalvorixCsomag(kuldemeny, _jegyzek, this, true) }
            }
          };
          // Numbers run 1, 2, 3 across the inverz e-FJs. They keep file names distinct when built
          // within the same second, since GetFileName's timestamp only has second resolution.
          efj.FajlNev = GetFileName(efj.TipusChar, i++);

          inverzEFjList.Add(efj);
        }

        if (osszesitett)
        {
          // The wrapper gets a fresh GUID as OsszesitettJegyzekId and its own file name with type
          // 'I' and sequence 1, and in this branch only the wrapper is added to listEfj.
          var efj = new JegyzekAdatok
          {
            OsszesitettJegyzekId = Guid.NewGuid().ToString(),
            FajlNev = GetFileName('I', 1),
            JegyzekdAdatok = inverzEFjList.ToArray()
          };

          listEfj.Add(efj);
        }
        else
        {
          listEfj.AddRange(inverzEFjList);
        }
      }
      #endregion

      return listEfj;
    }

    /// <summary>
    /// The wizard is requested when the settings are invalid, when automatic sending is off, or
    /// when the e-mail channel lacks valid recipient data; Start then returns without sending.
    /// </summary>
    private bool GetBeallitasok()
    {
      //Meghívjuk a wizardot, ha nem megfelelőek a beállítások
      if (!_beallitas.IsValid() || !_beallitas.EFJAutoKuldes || (_beallitas.Csatorna == EfjCsatorna.Email && !_cimzesiAdatok.IsValid()))
      {
        var e = new WizardRequestedEventArgs(this);
        OnWizardRequested(e);

        return false;
      }

      return true;
    }

    private void OnWizardRequested(WizardRequestedEventArgs e)
    {
      if (WizardRequested != null)
        WizardRequested(this, e);
    }

    private void OnCompleted()
    {
      if (Completed != null)
        Completed(this, EventArgs.Empty);
    }

    private void OnCanceled()
    {
      if (Canceled != null)
        Canceled(this, EventArgs.Empty);
    }

    #region Segédmetódusok

    /// <summary>
    /// Type 'I' and sequence 1 give "mpefj_&lt;user Azonosito&gt;_&lt;yyMMddHHmmss&gt;_I001.xml",
    /// and sequences above 999 simply grow wider.
    /// </summary>
    private string GetFileName(char tipus, int sorszam)
    {
      var sb = new StringBuilder("mpefj");
      sb.Append("_");
      sb.Append(FelhasznaloEntity.AktualisFelhasznalo.Azonosito);
      sb.Append("_");
      sb.Append(DateTime.Now.ToString("yyMMddHHmmss"));
      sb.Append("_");
      sb.Append(tipus);
      sb.Append(sorszam.ToString("000"));
      sb.Append(".xml");

      return sb.ToString();
    }

    /// <summary>
    /// Removes every character that is invalid in a file name, and null or empty input is returned
    /// unchanged.
    /// </summary>
    private string ToFileName(string name)
    {
      if (!string.IsNullOrEmpty(name))
      {
        foreach (char c in Path.GetInvalidFileNameChars())
        {
          name = name.Replace(c.ToString(), string.Empty);
        }
      }
      return name;
    }
    #endregion
    #region ISorszamProvider

    private int sorszam;

    /// <summary>
    /// Returns the current number and then increments it, so after ResetSorszam the calls give 1,
    /// 2, 3.
    /// </summary>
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
