namespace Cimiratkitolto.Logic.PdfTools
{
    using System.Collections.Generic;
    using System.Xml;

    /// <summary>
    /// Holds one template's parsed XML plus a name-to-value map that fills it; managers and pages
    /// share instances, so a change here shows up everywhere the item is placed.
    /// </summary>
    public class PdfItemBase
    {
        /// <summary>
        /// Dictionary for template's variables.
        /// </summary>
        internal Dictionary<string, object> Varaibles { get; set; }

        internal PdfItemBase(string pConfigXml)
        {
            Varaibles = new Dictionary<string, object>();

            this.ConfigXml = new XmlDocument();
            // LoadXml throws on malformed or empty template text, so a bad resource fails at
            // construction, not at render time.
            this.ConfigXml.LoadXml(pConfigXml);
        }

        /// <summary>
        /// Template's ID.
        /// </summary>
        internal string ID { get; set; }

        /// <summary>
        /// Current document.
        /// </summary>
        internal PdfDocument Document { get; set; }

        /// <summary>
        /// Template's horizontal position.
        /// </summary>
        public int X { get; set; }

        /// <summary>
        /// Template's vertical position.
        /// </summary>
        public int Y { get; set; }

        /// <summary>
        /// Offset for item.
        /// </summary>
        public int Eltolas { get; set; }

        public bool NeedEltolas { get; set;  }


        public XmlDocument ConfigXml { get; set;   }


        /// <summary>
        /// Returns a value from the Variable-list. If there is no variable with given name, returns null.
        /// </summary>
        /// <param name="pName">
        /// Name of the variable.
        /// </param>
        /// <returns>
        /// A obj, represent the value of the variable.
        /// </returns>
        internal object GetProperty(string pName)
        {
            // A missing name yields null rather than throwing, so typed getters that cast with
            // "as" also read null for unset fields.
            if (!this.Varaibles.ContainsKey(pName))
            {
                return null;
            }


            return this.Varaibles[pName];
        }

        /// <summary>
        /// Modify variable's value.
        /// </summary>
        /// <param name="pName">
        /// Name of the variable.
        /// </param>
        /// <param name="value">
        /// Value of the variable.
        /// </param>
        internal void SetProperty(string pName, object value)
        {
            // Setting a name twice overwrites instead of adding, so a property can be reassigned
            // any number of times; null values are stored as given.
            if (this.Varaibles.ContainsKey(pName))
            {
                this.Varaibles[pName] = value;
            }
            else
            {
                this.Varaibles.Add(pName, value);
            }
        }

    }
}
