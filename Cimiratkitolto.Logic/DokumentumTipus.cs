/*
 * Plain data holder that pairs a numeric Id with a Megnevezes text and has no behaviour.
 */
namespace Cimiratkitolto.Logic
{
    public class DokumentumTipus
    {
        public int Id
        {
            get;
            set;
        }

        public string Megnevezes
        {
            get;
            set;
        }
    }
}
