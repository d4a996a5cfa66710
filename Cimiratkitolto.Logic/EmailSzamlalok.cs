namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Counts of one e-mail list (sent, failed or queued) by e-mail type, with the captions shown
    /// beside them. EmailManager.UpdateSzamlalo refills the counts whenever the list changes.
    /// </summary>
    public class EmailSzamlalok
    {
        public EmailSzamlalok(string megnevezes, string szallitasElorejelzesFelirat, string szallitasMegrendelesFelirat, string cimiratFelirat, string efjFelirat, string tajekoztatoFelirat)
        {
            Megnevezes = megnevezes;
            SzallitasElorejelzesFelirat = szallitasElorejelzesFelirat;
            SzallitasMegrendelesFelirat = szallitasMegrendelesFelirat;
            CimiratFelirat = cimiratFelirat;
            EfjFelirat = efjFelirat;
            TajekoztatoFelirat = tajekoztatoFelirat;
        }

        public string Megnevezes { get; private set; }
        public string SzallitasElorejelzesFelirat { get; private set; }
        public string SzallitasMegrendelesFelirat { get; private set; }
        public string CimiratFelirat { get; private set; }
        public string EfjFelirat { get; private set; }
        public string TajekoztatoFelirat { get; private set; }

        public int Osszes { get; set; }
        public int Szallitas_elorejelzes { get; set; }
        public int Szallitas_megrendeles { get; set; }
        public int Cimirat { get; set; }
        public int EFJ { get; set; }
        public int Tajekoztato { get; set; }
        public int UploadEFJ { get; set; }

        /// <summary>
        /// The caption with the total, e.g. "Elküldött e-mailek: 3".
        /// </summary>
        public string sOsszes
        {
            get { return string.Format("{0}: {1}", Megnevezes, Osszes); }
        }
    }
}
