namespace Cimiratkitolto.Model
{
    /// <summary>
    /// Addressing of one kind of mail: sender, recipients and subject. Cimzett, CC and BCC may hold
    /// several addresses separated by ';' or ','.
    /// </summary>
    public class EmailCimzesAdatok
    {
        public string Felado { get; set; }
        public string Cimzett { get; set; }
        public string CC { get; set; }
        public string BCC { get; set; }
        public string Targy { get; set; }

        /// <summary>
        /// A mail can only be sent with both a sender and a recipient.
        /// </summary>
        public bool IsValid()
        {
            return !string.IsNullOrEmpty(Felado) && !string.IsNullOrEmpty(Cimzett);
        }
    }
}
