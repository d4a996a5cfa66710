/*
 * Carries two template strings, Template and KuldemenyTemplate, with no processing here.
 */
namespace Cimiratkitolto.Model
{
    public class TajekoztatoEmailBeallitasPostaTemplate
    {
        public string Template { get; set; }
        public string KuldemenyTemplate { get; set; }
    }
}
