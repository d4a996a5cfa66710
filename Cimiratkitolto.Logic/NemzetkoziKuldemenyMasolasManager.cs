/*
 * Copies a shipment inside its list a given number of times, then keeps or throws away the change
 * depending on the list's returned error text.
 */
using Cimiratkitolto.DataRepository;

namespace Cimiratkitolto.Logic
{
    public static class NemzetkoziKuldemenyMasolasManager
    {
        public static string Masolas(NemzetkoziFeladojegyzek feladojegyzek, NemzetkoziKuldemeny masolandoKuldemeny, int darab, bool utanvetelMasolasa)
        {
            var kuldmeny = masolandoKuldemeny.GetEntity();
            bool masolasElegszo = true;
            string hibauzenet = feladojegyzek.NemzetkoziJegyzek.KuldemenyMasolas(kuldmeny, darab, utanvetelMasolasa, masolasElegszo);

            // A null or empty message counts as success and calls Save; otherwise Reset runs. The
            // message is returned in both cases.
            if (string.IsNullOrEmpty(hibauzenet))
            {

                feladojegyzek.Save();

                return hibauzenet;
            }
            else
            {
                feladojegyzek.Reset();
                return hibauzenet;
            }




        }
        
    }
}
