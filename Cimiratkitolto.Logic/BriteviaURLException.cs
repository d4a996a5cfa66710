using System;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// A failure of an address (URL) call made during the fee calculation, with the category of
    /// the failure; the shipment wizard passes it on to its caller.
    /// </summary>
    public class BriteviaURLException : Exception
    {
        public BriteviaURLException(string message, string category) : base(message)
        {
            Category = category;
        }

        public string Category { get; private set; }
    }
}
