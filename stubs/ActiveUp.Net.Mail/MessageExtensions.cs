// Stand-in for ActiveUp.Net.Common.Extensions.Parameters: the ToMimeString form with named options that
// ActiveUpEmailSenderService calls for quoted-printable HTML bodies.
using ActiveUp.Net.Mail;

namespace ActiveUp.Net.Common.Extensions.Parameters
{
    public static class MessageExtensions
    {
        /// <summary>
        /// makeLinesCrlf false writes bare LF line ends. qp8Bit: 8-bit bytes of quoted-printable parts are written as
        /// =XX escapes, which MimeKit's encoder always does.
        /// </summary>
        public static string ToMimeString(this Message message, bool makeLinesCrlf, bool qp8Bit)
        {
            return message.ToMimeString(makeLinesCrlf);
        }
    }
}
