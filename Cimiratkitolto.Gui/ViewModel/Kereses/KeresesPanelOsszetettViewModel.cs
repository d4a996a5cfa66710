/*
 * Holds the text of a detailed search form and turns it into one filter over Kuldemeny items. Each
 * setter stores its text and raises a change notification only when the value really changes, and
 * the phone number setter first strips the text down to digits. GetFeltetel chains an And term for
 * each non-empty field onto a builder that starts from true, then returns the built expression.
 * Which terms are present is fixed when GetFeltetel runs, but each term reads its field through
 * the instance when the expression is evaluated.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using System;
using System.Linq;
using System.Linq.Expressions;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    /// <summary>
    /// Detailed search: each filled field adds a condition, and an item must satisfy all of them.
    /// </summary>
    public class KeresesPanelOsszetettViewModel : KeresesPanelViewModelBase
    {
        /// <summary>
        /// Raw form text for each search field; a null or empty value leaves that field out of the
        /// filter entirely.
        /// </summary>
        private string _email;
        private string _jegyzekNev;
        private string _kozteruletNev;
        private string _megjegyzes;
        private string _nev;
        private string _partnerKod;
        private string _ragszam;
        private string _telefonszam;
        private string _telepules;
        private string _ugyfelAdat1;
        private string _ugyfelAdat2;


        /// <summary>
        /// Written values are discarded, and the localised label for detailed search is returned on
        /// every read.
        /// </summary>
        public string KeresesiModNev
        {
            get { return Lokalizacio.Instance.GetUIString("KERESES_OSSZETETT"); }
            set { }
        }

        /// <summary>
        /// Each property below follows the same pattern: store the value, then notify bindings by
        /// the property name, but only when the value differs.
        /// </summary>
        public string PartnerKod
        {
            get { return _partnerKod; }
            set
            {
                if (_partnerKod != value)
                {
                    _partnerKod = value;
                    OnPropertyChanged("PartnerKod");
                }
            }
        }

        public string Nev
        {
            get { return _nev; }
            set
            {
                if (_nev != value)
                {
                    _nev = value;
                    OnPropertyChanged("Nev");
                }
            }
        }

        public string Telepules
        {
            get { return _telepules; }
            set
            {
                if (_telepules != value)
                {
                    _telepules = value;
                    OnPropertyChanged("Telepules");
                }
            }
        }

        public string KozteruletNev
        {
            get { return _kozteruletNev; }
            set
            {
                if (_kozteruletNev != value)
                {
                    _kozteruletNev = value;
                    OnPropertyChanged("KozteruletNev");
                }
            }
        }

        public string UgyfelAdat1
        {
            get { return _ugyfelAdat1; }
            set
            {
                if (_ugyfelAdat1 != value)
                {
                    _ugyfelAdat1 = value;
                    OnPropertyChanged("UgyfelAdat1");
                }
            }
        }

        public string UgyfelAdat2
        {
            get { return _ugyfelAdat2; }
            set
            {
                if (_ugyfelAdat2 != value)
                {
                    _ugyfelAdat2 = value;
                    OnPropertyChanged("UgyfelAdat2");
                }
            }
        }

        public string Megjegyzes
        {
            get { return _megjegyzes; }
            set
            {
                if (_megjegyzes != value)
                {
                    _megjegyzes = value;
                    OnPropertyChanged("Megjegyzes");
                }
            }
        }

        public string Telefonszam
        {
            get { return _telefonszam; }
            set
            {
                String newValue = value;
                // Keeps only digits, so a search by "+36 (1) 234" becomes "361234"; a null value
                // clears the field.
                newValue = value == null ? null : new String(value.Where(x => Char.IsDigit(x)).ToArray());
                // The comparison uses the filtered digits, so going from "361" to "36-1" leaves
                // the stored value as "361" and raises no notification.
                if (_telefonszam != newValue)
                {
                    _telefonszam = newValue;
                    OnPropertyChanged("Telefonszam");
                }
            }
        }

        public string Email
        {
            get { return _email; }
            set
            {
                if (_email != value)
                {
                    _email = value;
                    OnPropertyChanged("Email");
                }
            }
        }

        public string JegyzekNev
        {
            get { return _jegyzekNev; }
            set
            {
                if (_jegyzekNev != value)
                {
                    _jegyzekNev = value;
                    OnPropertyChanged("JegyzekNev");
                }
            }
        }

        public string Ragszam
        {
            get { return _ragszam; }
            set
            {
                if (_ragszam != value)
                {
                    _ragszam = value;
                    OnPropertyChanged("Ragszam");
                }
            }
        }

        /// <summary>
        /// For example, Nev "kis" and Telepules "pécs" give true And name contains "KIS" And town
        /// contains "PÉCS". An item for Kiss Anna in Pécs matches, while one for Kiss Anna in Győr
        /// does not.
        /// </summary>
        public override Expression<Func<Kuldemeny, bool>> GetFeltetel()
        {
            // Starts from true so an empty form matches every item, and each filled field narrows
            // it with And.
            var expr = new ExpressionBuilder<Kuldemeny>(true);
            if (!String.IsNullOrEmpty(_partnerKod))
            {
                // Case-insensitive substring match; empty fields are skipped rather than matching
                // only empty values.
                expr.And(k => k.Partnerkod != null && k.Partnerkod.ToUpper().Contains(_partnerKod.ToUpper()));
            }
            if (!String.IsNullOrEmpty(_nev))
            {
                // The name field is matched against the recipient name only.
                expr.And(k => k.CimzettNev != null && k.CimzettNev.ToUpper().Contains(_nev.ToUpper()));
            }
            if (!String.IsNullOrEmpty(_telepules))
            {
                expr.And(k => k.CimzettTelepules != null && k.CimzettTelepules.ToUpper().Contains(_telepules.ToUpper()));
            }
            if (!String.IsNullOrEmpty(_kozteruletNev))
            {
                // The street name field is matched against CimzettKozteruletNev only, not against
                // the full CimzettCim address used by the simple search.
                expr.And(k => k.CimzettKozteruletNev != null && k.CimzettKozteruletNev.ToUpper().Contains(_kozteruletNev.ToUpper()));
            }
            if (!String.IsNullOrEmpty(_ugyfelAdat1))
            {
                expr.And(k => k.UgyfelAdat1 != null && k.UgyfelAdat1.ToUpper().Contains(_ugyfelAdat1.ToUpper()));
            }
            if (!String.IsNullOrEmpty(_ugyfelAdat2))
            {
                expr.And(k => k.UgyfelAdat2 != null && k.UgyfelAdat2.ToUpper().Contains(_ugyfelAdat2.ToUpper()));
            }
            if (!String.IsNullOrEmpty(_megjegyzes))
            {
                expr.And(k => k.Megjegyzes != null && k.Megjegyzes.ToUpper().Contains(_megjegyzes.ToUpper()));
            }
            if (!String.IsNullOrEmpty(_telefonszam))
            {
                // The stored number is not stripped of non-digits, so numbers saved with
                // separators may not match the digit-only search text.
                expr.And(k => k.Telefonszam != null && k.Telefonszam.ToUpper().Contains(_telefonszam.ToUpper()));
            }
            if (!String.IsNullOrEmpty(_email))
            {
                expr.And(k => k.CimzettEmail != null && k.CimzettEmail.ToUpper().Contains(_email.ToUpper()));
            }
            if (!String.IsNullOrEmpty(_jegyzekNev))
            {
                // An item with no Feladojegyzek fails this term, so filling in the list name
                // excludes every item that belongs to no list.
                expr.And(k => k.Feladojegyzek != null && k.Feladojegyzek.Nev != null && k.Feladojegyzek.Nev.ToUpper().Contains(_jegyzekNev.ToUpper()));
            }
            if (!String.IsNullOrEmpty(_ragszam))
            {
                // The Ragszam field is matched against the item's Azonosito.
                expr.And(k => k.Azonosito != null && k.Azonosito.ToUpper().Contains(_ragszam.ToUpper()));
            }
            // With no field filled, the expression is just the starting true, so every item
            // passes.
            return expr.GetExpression();
        }
    }
}
