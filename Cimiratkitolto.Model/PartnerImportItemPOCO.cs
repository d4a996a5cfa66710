/*
 * Holds one parsed import row and copies it into a PartnerEntity and a CimekEntity. Setters store
 * input as given, while every string getter returns an empty string for a null or empty backing
 * value, so callers never read null. AdjustPartner and AdjustCimadat write into entities the
 * caller supplies and reset their Id to 0, so the caller owns those objects and decides how to
 * store them. ImportErrorKeys and ImportStatusz are public fields for recording the row's outcome.
 */
using System;
using System.Collections.Generic;

namespace Cimiratkitolto.Model
{
    public class PartnerImportItemPOCO
    {
        /// <summary>
        /// Starts as null rather than as an empty list, so code that adds error keys must create
        /// the list first.
        /// </summary>
        public List<string> ImportErrorKeys;

        public string ImportStatusz;

        /// <summary>
        /// A new row starts with no error list and the status "OK".
        /// </summary>
        public PartnerImportItemPOCO()
        {
            ImportErrorKeys = null;
            ImportStatusz = "OK";
        }

        public int Sorszam { get; set; }

        private string _PartnerNev;
        public string PartnerNev
        {
            get
            {
                // The getter maps null and empty to "", while the setter keeps null, so the
                // backing field may hold null even though the property never returns it. The other
                // string properties follow the same pattern.
                return !string.IsNullOrEmpty(_PartnerNev) ? _PartnerNev : "";
            }
            set
            {
                _PartnerNev = value;
            }
        }
        private string _Email;
        public string Email
        {
            get
            {
                return !string.IsNullOrEmpty(_Email) ? _Email : "";
            }
            set
            {
                _Email = value;
            }
        }
        private string _Telefonszam;
        public string Telefonszam
        {
            get
            {
                return !string.IsNullOrEmpty(_Telefonszam) ? _Telefonszam : "";
            }
            set
            {
                _Telefonszam = value;
            }
        }
        private string _Fax;
        public string Fax
        {
            get
            {
                return !string.IsNullOrEmpty(_Fax) ? _Fax : "";
            }
            set
            {
                _Fax = value;
            }
        }
        private string _SzervezetNev;
        public string SzervezetNev
        {
            get
            {
                return !string.IsNullOrEmpty(_SzervezetNev) ? _SzervezetNev : "";
            }
            set
            {
                _SzervezetNev = value;
            }
        }
        private string _Ugyfeladat1;
        public string Ugyfeladat1
        {
            get
            {
                return !string.IsNullOrEmpty(_Ugyfeladat1) ? _Ugyfeladat1 : "";
            }
            set
            {
                _Ugyfeladat1 = value;
            }
        }
        private string _Ugyfeladat2;
        public string Ugyfeladat2
        {
            get
            {
                return !string.IsNullOrEmpty(_Ugyfeladat2) ? _Ugyfeladat2 : "";
            }
            set
            {
                _Ugyfeladat2 = value;
            }
        }
        private string _Partnerkod;
        public string Partnerkod
        {
            get
            {
                return !string.IsNullOrEmpty(_Partnerkod) ? _Partnerkod : "";
            }
            set
            {
                // Upper-cases with the current culture on assignment and keeps null as null, which
                // the getter then turns into "".
                _Partnerkod = value != null ? value.ToUpper() : null;
            }
        }
        private string _Iranyitoszam;
        public string Iranyitoszam
        {
            get
            {
                return !string.IsNullOrEmpty(_Iranyitoszam) ? _Iranyitoszam : "";
            }
            set
            {
                _Iranyitoszam = value;
            }
        }
        private string _Telepules;
        public string Telepules
        {
            get
            {
                return !string.IsNullOrEmpty(_Telepules) ? _Telepules : "";
            }
            set
            {
                _Telepules = value;
            }
        }

        private string _Cim;
        public string Cim
        {
            get
            {
                return !string.IsNullOrEmpty(_Cim) ? _Cim : "";
            }
            set
            {
                _Cim = value;
            }
        }

        private string _KozteruletNev;
        public string KozteruletNev
        {
            get
            {
                return !string.IsNullOrEmpty(_KozteruletNev) ? _KozteruletNev : "";
            }
            set
            {
                _KozteruletNev = value;
            }
        }

        private string _KozteruletJelleg;
        public string KozteruletJelleg
        {
            get
            {
                return !string.IsNullOrEmpty(_KozteruletJelleg) ? _KozteruletJelleg : "";
            }
            set
            {
                _KozteruletJelleg = value;
            }
        }

        private string _Hazszam;
        public string Hazszam
        {
            get
            {
                return !string.IsNullOrEmpty(_Hazszam) ? _Hazszam : "";
            }
            set
            {
                _Hazszam = value;
            }
        }

        private string _KezbesitesiMod;
        public string KezbesitesiMod
        {
            get
            {
                return !string.IsNullOrEmpty(_KezbesitesiMod) ? _KezbesitesiMod : "";
            }
            set
            {
                _KezbesitesiMod = value;
            }
        }

        private string _TelvoTia;
        public string TelvoTia
        {
            get
            {
                return !string.IsNullOrEmpty(_TelvoTia) ? _TelvoTia : "";
            }
            set
            {
                _TelvoTia = value;
            }
        }

        private string _Megjegyzes;
        public string Megjegyzes
        {
            get
            {
                return !string.IsNullOrEmpty(_Megjegyzes) ? _Megjegyzes : "";
            }
            set
            {
                _Megjegyzes = value;
            }
        }

        /// <summary>
        /// Overwrites the contact fields of the given entity from this row and sets its Id to 0.
        /// The source getters never return null and the PartnerEntity setters map empty to "", so
        /// every copied string ends up non-null. PartnerKod passes through its setter's
        /// upper-casing again. A null argument throws NullReferenceException at the first
        /// assignment. Cimek and all address data are left untouched.
        /// </summary>
        public void AdjustPartner(PartnerEntity ReturnPartnerPartnerEntity)
        {
            ReturnPartnerPartnerEntity.Id = 0;
            ReturnPartnerPartnerEntity.Nev = PartnerNev;
            ReturnPartnerPartnerEntity.Email = Email;
            ReturnPartnerPartnerEntity.Telefonszam = Telefonszam;
            ReturnPartnerPartnerEntity.Fax = Fax;
            ReturnPartnerPartnerEntity.SzervezetNev = SzervezetNev;
            ReturnPartnerPartnerEntity.Ugyfeladat1 = Ugyfeladat1;
            ReturnPartnerPartnerEntity.Ugyfeladat2 = Ugyfeladat2;
            ReturnPartnerPartnerEntity.PartnerKod = Partnerkod;
            ReturnPartnerPartnerEntity.Sorszam = Sorszam;
        }

        /// <summary>
        /// Copies the address fields onto the given entity and resets its Id to 0. TelvoTia goes
        /// into Megnevezes and KozteruletJelleg into Jelleg. Cim is not copied.
        /// </summary>
        public void AdjustCimadat(CimekEntity ReturnCimekEntity)
        {
            ReturnCimekEntity.Id = 0;
            // Each value is read through a getter that turns null into "", so this copy never
            // writes null into the target.
            ReturnCimekEntity.Irsz = Iranyitoszam;
            ReturnCimekEntity.Telepules = Telepules;
            ReturnCimekEntity.KozteruletNev = KozteruletNev;
            ReturnCimekEntity.Jelleg = KozteruletJelleg;
            ReturnCimekEntity.Hazszam = Hazszam;
            ReturnCimekEntity.KezbesitesiMod = KezbesitesiMod;
            ReturnCimekEntity.Megnevezes = TelvoTia;
            ReturnCimekEntity.Megjegyzes = Megjegyzes;
        }
    }
}
