/*
 * Settings with an Aktiv flag and a custom HTML string, both plain auto-properties.
 */
namespace Cimiratkitolto.Model
{
    public class TajekoztatoEmailBeallitas
    {
        public bool Aktiv { get; set; }
        public string HtmlCustom { get; set; }
    }
}
