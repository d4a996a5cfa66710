/*
 * Holds a column's name, identifier, type and Excel reference as plain string properties, and
 * turns itself into XML text through ToString. The constructors taking a name and identifier set
 * the type to MEMO, while the parameterless one leaves all four properties null, which is what
 * XmlSerializer needs to create the object when reading.
 */
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic
{

    public class OszlopHelper : INotifyPropertyChanged
    {
        #region INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Copies the event into a local before the null check, so a handler removed on another
        /// thread between the check and the call cannot leave a null delegate to invoke.
        /// </summary>
        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        #endregion

        public OszlopHelper()
        {

        }

        public OszlopHelper(string oszlopNev, string oszlopAzon)
        {
            this.OszlopNev  = oszlopNev;
            this.OszlopAzon = oszlopAzon;
            this.OszlopTipus = "MEMO";
            this.OszlopExcel = "";
        }

        public OszlopHelper(string oszlopNev, string oszlopAzon, string oszlopExcel)
        {
            this.OszlopNev = oszlopNev;
            this.OszlopAzon = oszlopAzon;
            this.OszlopTipus = "MEMO";
            this.OszlopExcel = oszlopExcel;
        }

        public string OszlopNev { get; set; }
        public string OszlopAzon { get; set; }
        public string OszlopTipus { get; set; }
        public string OszlopExcel { get; set; }


        public override string ToString()
        {
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            // Mapping the empty prefix to the empty namespace keeps the xsi and xsd declarations
            // off the root element.
            ns.Add("", "");

            using (MemoryStream ms = new MemoryStream())
            {
                // Serializing GetType() rather than a fixed type lets a derived class write its
                // own element name and members.
                XmlSerializer serializer = new XmlSerializer(GetType());
                Encoding enc = Encoding.GetEncoding("Windows-1250");
                XmlTextWriter textWriter = new XmlTextWriter(ms, enc);
                serializer.Serialize(textWriter, this, ns);
                // The bytes are decoded with the same Windows-1250 encoding the writer used, so
                // accented characters come back intact.
                return Encoding.GetEncoding("Windows-1250").GetString(ms.ToArray());
            }
        }




    }
}
