namespace Cimiratkitolto.Model
{
    /// <summary>
    /// Mail server settings. bAuthNeeded, cramMD5 and sslEnabled are independent flags here, and
    /// nothing in this class ties them to each other or to the credentials.
    /// </summary>
    public class SmtpBeallitasok
    {
        //
        // Summary:
        //     Gets or sets the name or IP address of the host used for SMTP transactions.
        //
        // Returns:
        //     The name or IP address of the host used for SMTP transactions.
        public string smtpServerName { get; set; }
        //
        // Summary:
        //     Gets or sets the port used for SMTP transactions.
        //
        // Returns:
        //     The port number to use for SMTP transactions.
        public int smtpPort { get; set; }
        //
        // Summary:
        //     Gets or sets a value that specifies whether the SmtpClient uses Secure Sockets
        //     Layer (SSL) to encrypt the connection.
        //
        // Returns:
        //     True if email is sent via SSL, false otherwise.
        public bool sslEnabled { get; set; }
        //
        // Summary:
        //     This object needs to be set to true to send email via basic authentication
        //
        // Returns:
        //     True if the email needs authenticating, false if not
        public bool bAuthNeeded { get; set; }
        //
        // Summary:
        //     This object tells the smtp client to use CramMD5 rather than standard authentication
        //
        // Returns:
        //     True if we want to send with CramMD5 security
        public bool cramMD5 { get; set; }

        /// <summary>
        /// Both credentials may be null; this class does not check or transform them.
        /// </summary>
        public string smtpUser { get; set; }
        public string smtpPassword { get; set; }
    }
}
