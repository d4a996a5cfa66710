/*
 * Pairs a Name string with a Value string; both start as null until set.
 */
namespace Cimiratkitolto.Model
{
    public class NameValuePair
    {
        public string Name { get; set; }

        public string Value { get; set; }
    }
}
