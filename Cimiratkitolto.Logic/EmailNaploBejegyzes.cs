using System;
using System.Diagnostics;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// One entry of the e-mail sender's log (EmailManager.naploLista), stamped when it is made.
    /// </summary>
    public class EmailNaploBejegyzes
    {
        public EmailNaploBejegyzes(string uzenet, EventLogEntryType tipus)
        {
            Idopont = DateTime.Now;
            Uzenet = uzenet;
            Tipus = tipus;
        }

        public DateTime Idopont { get; private set; }
        public string Uzenet { get; private set; }
        public EventLogEntryType Tipus { get; private set; }

        public override string ToString()
        {
            return string.Format("{0:yyyy.MM.dd. HH:mm:ss} {1}", Idopont, Uzenet);
        }
    }
}
