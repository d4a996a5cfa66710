/*
 * Plain data holder that pairs a Kod string with a Megnevezes text and carries no logic.
 */
namespace Cimiratkitolto.Logic
{
    public class OrszagKod
    {
        
        public string Kod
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
