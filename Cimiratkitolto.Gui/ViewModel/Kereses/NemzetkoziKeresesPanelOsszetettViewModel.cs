/*
 * Holds the text typed into the compound search panel for international shipments and turns it
 * into a filter expression over NemzetkoziKuldemeny. Each property setter stores its value in a
 * backing field and raises OnPropertyChanged only when the value really changes. GetFeltetel reads
 * the same backing fields and adds one case-insensitive substring condition for each non-empty
 * field. The lambdas reach those fields through the view model instance, so the values used are
 * the ones present when the returned expression is evaluated.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using System;
using System.Linq;
using System.Linq.Expressions;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    /// <summary>
    /// Search panel whose fields are all optional text filters; the base class is the type that
    /// callers use to ask for the condition.
    /// </summary>
    public class NemzetkoziKeresesPanelOsszetettViewModel : NemzetkoziKeresesPanelViewModelBase
    {
        /// <summary>
        /// The setter is empty so that TwoWay bindings do not fail. The text is localized each time
        /// it is read.
        /// </summary>
        public string KeresesiModNev { get { return Lokalizacio.Instance.GetUIString("KERESES_OSSZETETT"); } set { } }
        private string _partnerKod;
        public string PartnerKod
        {
            get
            {
                return _partnerKod;
            }
            set
            {
                // Comparing before assigning means setting the same text again raises no
                // PropertyChanged, so bound views are refreshed only on a real change.
                if (_partnerKod != value)
                {
                    _partnerKod = value;
                    OnPropertyChanged("PartnerKod");
                }
            }
        }
        private string _nev;
        public string Nev
        {
            get
            {
                return _nev;
            }
            set
            {
                if (_nev != value)
                {
                    _nev = value;
                    OnPropertyChanged("Nev");
                }
            }
        }
        private string _telepules;
        public string Telepules
        {
            get
            {
                return _telepules;
            }
            set
            {
                if (_telepules != value)
                {
                    _telepules = value;
                    OnPropertyChanged("Telepules");
                }
            }
        }
        private string _ugyfelAdat1;
        public string UgyfelAdat1
        {
            get
            {
                return _ugyfelAdat1;
            }
            set
            {
                if (_ugyfelAdat1 != value)
                {
                    _ugyfelAdat1 = value;
                    OnPropertyChanged("UgyfelAdat1");
                }
            }
        }
        private string _ugyfelAdat2;
        public string UgyfelAdat2
        {
            get
            {
                return _ugyfelAdat2;
            }
            set
            {
                if (_ugyfelAdat2 != value)
                {
                    _ugyfelAdat2 = value;
                    OnPropertyChanged("UgyfelAdat2");
                }
            }
        }
        private string _megjegyzes;
        public string Megjegyzes
        {
            get
            {
                return _megjegyzes;
            }
            set
            {
                if (_megjegyzes != value)
                {
                    _megjegyzes = value;
                    OnPropertyChanged("Megjegyzes");
                }
            }
        }


        private string _telefonszam;
        public string Telefonszam
        {
            get
            {
                return _telefonszam;
            }
            set
            {
                // Every character that is not a digit is removed, so "+36 (1) 234-567" is stored
                // as "361234567". A null value clears the field. The
                // search then looks for this digit string inside the stored numbers, so a number
                // stored with separators may not match.
                var temp = value;
                temp = temp == null ? null : new string(temp.Where(char.IsDigit).ToArray());
                // The comparison uses the digits-only value. If the field holds "361" and "+36-1"
                // is set, the stored value stays the same and no notification is raised.
                if (_telefonszam != temp)
                {
                    _telefonszam = temp;
                    OnPropertyChanged("Telefonszam");
                }
            }
        }

        private string _email;
        public string Email
        {
            get
            {
                return _email;
            }
            set
            {
                if (_email != value)
                {
                    _email = value;
                    OnPropertyChanged("Email");
                }
            }
        }

        private string _jegyzekNev;
        public string JegyzekNev
        {
            get
            {
                return _jegyzekNev;
            }
            set
            {
                if (_jegyzekNev != value)
                {
                    _jegyzekNev = value;
                    OnPropertyChanged("JegyzekNev");
                }
            }
        }

        private string _ragszam;
        public string Ragszam
        {
            get
            {
                return _ragszam;
            }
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
        /// Starts from true and ANDs one condition for each field that is filled in. Empty fields
        /// add no restriction, so a panel with nothing filled in matches every item.
        /// </summary>
        public override Expression<Func<NemzetkoziKuldemeny, bool>> GetFeltetel()
        {
            var feltetel = new ExpressionBuilder<NemzetkoziKuldemeny>(true);
            // IsNullOrEmpty skips both null and "", but a field holding only spaces is not skipped
            // and adds a condition that looks for spaces.
            if (!string.IsNullOrEmpty(_partnerKod))
            {
                // The null check comes before ToUpper so that items with no partner code are
                // excluded instead of throwing. Upper-casing both sides makes the match
                // case-insensitive: "ab" matches "XAB1".
                feltetel.And(k => k.Partnerkod != null && k.Partnerkod.ToUpper().Contains(_partnerKod.ToUpper()));
            }
            if (!string.IsNullOrEmpty(_nev))
            {
                feltetel.And(k => k.CimzettNev != null && k.CimzettNev.ToUpper().Contains(_nev.ToUpper()));
            }
            if (!string.IsNullOrEmpty(_telepules))
            {
                // The panel's Telepules field is compared with the recipient's settlement, and Nev
                // above with the recipient's name.
                feltetel.And(k => k.CimzettTelepules != null && k.CimzettTelepules.ToUpper().Contains(_telepules.ToUpper()));
            }
            if (!string.IsNullOrEmpty(_ugyfelAdat1))
            {
                feltetel.And(k => k.UgyfelAdat1 != null && k.UgyfelAdat1.ToUpper().Contains(_ugyfelAdat1.ToUpper()));
            }
            if (!string.IsNullOrEmpty(_ugyfelAdat2))
            {
                feltetel.And(k => k.UgyfelAdat2 != null && k.UgyfelAdat2.ToUpper().Contains(_ugyfelAdat2.ToUpper()));
            }
            if (!string.IsNullOrEmpty(_megjegyzes))
            {
                feltetel.And(k => k.Megjegyzes != null && k.Megjegyzes.ToUpper().Contains(_megjegyzes.ToUpper()));
            }
            if (!string.IsNullOrEmpty(_telefonszam))
            {
                // The stored value contains only digits, so ToUpper does not change the search
                // text. Only the shipment's number is upper-cased, which does not remove its
                // separators.
                feltetel.And(k => k.Telefonszam != null && k.Telefonszam.ToUpper().Contains(_telefonszam.ToUpper()));
            }
            if (!string.IsNullOrEmpty(_email))
            {
                // The panel's Email field is matched against the recipient's e-mail address.
                feltetel.And(k => k.CimzettEmail != null && k.CimzettEmail.ToUpper().Contains(_email.ToUpper()));
            }
            if (!string.IsNullOrEmpty(_jegyzekNev))
            {
                // The navigation Feladojegyzek is null-checked before its Nev, so shipments
                // without a dispatch list are excluded when a list name is given.
                feltetel.And(k => k.Feladojegyzek != null && k.Feladojegyzek.Nev != null && k.Feladojegyzek.Nev.ToUpper().Contains(_jegyzekNev.ToUpper()));
            }
            if (!string.IsNullOrEmpty(_ragszam))
            {
                // The panel's Ragszam field is matched against the shipment's Azonosito property.
                feltetel.And(k => k.Azonosito != null && k.Azonosito.ToUpper().Contains(_ragszam.ToUpper()));
            }
            // The conditions are joined with AND only, so every filled field must match. Filling
            // Nev with "kis" and Telepules with "pest" keeps only shipments whose name and
            // settlement both contain these texts.
            return feltetel.GetExpression();
        }
    }
}
