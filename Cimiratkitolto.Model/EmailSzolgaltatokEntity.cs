using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// A known e-mail provider with its SMTP settings, offered on the e-mail settings screen. A
    /// missing value means the screen keeps its own default.
    /// </summary>
    public class EmailSzolgaltatokEntity
    {
        [Key]
        public long Id { get; set; }
        public string Nev { get; set; }

        public string SMTP_SERVER_NAME { get; set; }
        public int? SMTP_PORT { get; set; }
        public bool? SMTP_IS_SSL_ENABLED { get; set; }
        public bool? SMTP_IS_NEED_AUTH { get; set; }
        public string SMTP_USER_NAME { get; set; }
        public string SMTP_PASSWORD { get; set; }
    }
}
