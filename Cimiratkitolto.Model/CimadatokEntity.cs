/*
 * An address-data record keyed by Id that holds postcode, settlement, type code, name,
 * description, street name, kind and house number as plain properties. Unlike the setters in
 * CimekEntity, these keep a null value as given.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    public class CimadatokEntity : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            // Copying the event to a local first means a handler removed after the null check
            // cannot cause a null reference; the event is raised only when someone is subscribed.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
        /// <summary>
        /// Only TelvoTia is defined; CimTipus is a plain int, so other values are not rejected.
        /// </summary>
        public enum Tipus
        {
            TelvoTia = 1
        }

        [Key]
        public long Id { get; set; }
        public string Irszam { get; set; }

        public string Telepules { get; set; }
        public int CimTipus { get; set; }
        public string Megnevezes { get; set; }
        public string Leiras { get; set; }
        public string KozteruletNev { get; set; }
        public string Jelleg { get; set; }
        public string Hazszam { get; set; }

    }
}
