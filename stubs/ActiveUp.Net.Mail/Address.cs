// Stand-in for ActiveUp.Net.Mail.Address and AddressCollection: an e-mail address with an optional display name
// (which may come RFC 2047 encoded).
using System.Collections.Generic;

namespace ActiveUp.Net.Mail
{
    public class Address
    {
        public Address(string email)
            : this(email, string.Empty)
        {
        }

        public Address(string email, string name)
        {
            Email = email ?? string.Empty;
            Name = name ?? string.Empty;
        }

        public string Email { get; set; }

        public string Name { get; set; }
    }

    public class AddressCollection : List<Address>
    {
    }
}
