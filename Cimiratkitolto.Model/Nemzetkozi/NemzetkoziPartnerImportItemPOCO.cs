/*
 * Carries one imported row: fourteen text values, a Sorszam and two import status fields. Setters
 * store values as given, except that Partnerkod is upper-cased, while getters turn null or empty
 * into the empty string, so reads never yield null. AdjustPartner and AdjustCimadat then split the
 * row into two existing objects: the eight partner values go into a NemzetkoziPartnerEntity and
 * the six address values into a NemzetkoziCimekEntity, each with its Id reset to 0.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Cimiratkitolto.Model.Nemzetkozi
{
    public class NemzetkoziPartnerImportItemPOCO
    {
        /// <summary>
        /// Every item starts with status "OK" and no error list; nothing in this class changes
        /// either afterwards.
        /// </summary>
        public NemzetkoziPartnerImportItemPOCO()
        {
            this.ImportErrorKeys = null;
            this.ImportStatusz = "OK";
        }

        /// <summary>
        /// Null until a caller assigns a list, so code adding keys must create the list first.
        /// </summary>
        public List<string> ImportErrorKeys;
        public string ImportStatusz;

        /// <summary>
        /// Plain auto-property defaulting to 0; AdjustPartner copies it to the entity's unmapped
        /// Sorszam.
        /// </summary>
        public int Sorszam { get; set; }



        /// <summary>
        /// Stores whatever is assigned, null included; normalization happens only in the getter,
        /// unlike the entity, which normalizes on write.
        /// </summary>
        private string _PartnerNev;
        public string PartnerNev
        {
            set
            {
                _PartnerNev = value;
            }
            get
            {
                // Null and empty both read back as the empty string, even before any assignment;
                // the other text getters here follow the same rule.
                if (!String.IsNullOrEmpty(_PartnerNev))
                {
                    return _PartnerNev;
                }
                else
                {
                    return "";
                }
            }
        }

        private string _SzervezetNev;
        public string SzervezetNev
        {
            set
            {
                _SzervezetNev = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_SzervezetNev))
                {
                    return _SzervezetNev;
                }
                else
                {
                    return "";
                }
            }
        }

        /// <summary>
        /// OrszagKod, KezbesitesiMod, Telepules, Cim, Iranyitoszam and Megjegyzes feed
        /// AdjustCimadat; every other text value feeds AdjustPartner.
        /// </summary>
        private string _OrszagKod;
        public string OrszagKod
        {
            set
            {
                _OrszagKod = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_OrszagKod))
                {
                    return _OrszagKod;
                }
                else
                {
                    return "";
                }
            }
        }

        private string _KezbesitesiMod;
        public string KezbesitesiMod
        {
            set
            {
                _KezbesitesiMod = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_KezbesitesiMod))
                {
                    return _KezbesitesiMod;
                }
                else
                {
                    return "";
                }
            }
        }

        private string _Telepules;
        public string Telepules
        {
            set
            {
                _Telepules = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_Telepules))
                {
                    return _Telepules;
                }
                else
                {
                    return "";
                }
            }
        }

        private string _Cim;
        public string Cim
        {
            set
            {
                _Cim = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_Cim))
                {
                    return _Cim;
                }
                else
                {
                    return "";
                }
            }
        }



        /// <summary>
        /// Copied to the address entity under the name Irsz.
        /// </summary>
        private string _Iranyitoszam;
        public string Iranyitoszam
        {
            set
            {
                _Iranyitoszam = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_Iranyitoszam))
                {
                    return _Iranyitoszam;
                }
                else
                {
                    return "";
                }
            }
        }

        private string _Telefonszam;
        public string Telefonszam
        {
            set
            {
                _Telefonszam = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_Telefonszam))
                {
                    return _Telefonszam;
                }
                else
                {
                    return "";
                }
            }
        }

        private string _Fax;
        public string Fax
        {
            set
            {
                _Fax = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_Fax))
                {
                    return _Fax;
                }
                else
                {
                    return "";
                }
            }
        }

        private string _Email;
        public string Email
        {
            set
            {
                _Email = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_Email))
                {
                    return _Email;
                }
                else
                {
                    return "";
                }
            }
        }

        private string _Ugyfeladat1;
        public string Ugyfeladat1
        {
            set
            {
                _Ugyfeladat1 = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_Ugyfeladat1))
                {
                    return _Ugyfeladat1;
                }
                else
                {
                    return "";
                }
            }
        }

        private string _Ugyfeladat2;
        public string Ugyfeladat2
        {
            set
            {
                _Ugyfeladat2 = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_Ugyfeladat2))
                {
                    return _Ugyfeladat2;
                }
                else
                {
                    return "";
                }
            }
        }

        private string _Partnerkod;
        public string Partnerkod
        {
            set
            {
                // Upper-cases with the current culture on the way in, so "hu-ab" reads back as
                // "HU-AB"; null stays null and reads back as the empty string.
                _Partnerkod = value != null ? value.ToUpper() : value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_Partnerkod))
                {
                    return _Partnerkod;
                }
                else
                {
                    return "";
                }
            }
        }



        private string _Megjegyzes;
        public string Megjegyzes
        {
            set
            {
                _Megjegyzes = value;
            }
            get
            {
                if (!String.IsNullOrEmpty(_Megjegyzes))
                {
                    return _Megjegyzes;
                }
                else
                {
                    return "";
                }
            }
        }




        /// <summary>
        /// Overwrites the given entity's scalar fields instead of building a new one, forcing Id to
        /// 0 and leaving Cimek untouched; a null argument throws NullReferenceException at the
        /// first assignment. Because getters never return null, every copied text field ends up
        /// non-null, and the entity's second upper-casing of PartnerKod changes nothing.
        /// </summary>
        public void AdjustPartner(NemzetkoziPartnerEntity ReturnPartnerPartnerEntity)
        {
            ReturnPartnerPartnerEntity.Id = 0;
            ReturnPartnerPartnerEntity.Nev = this.PartnerNev;
            ReturnPartnerPartnerEntity.SzervezetNev = this.SzervezetNev;
            ReturnPartnerPartnerEntity.Email = this.Email;
            ReturnPartnerPartnerEntity.Telefonszam = this.Telefonszam;
            ReturnPartnerPartnerEntity.Fax = this.Fax;
            ReturnPartnerPartnerEntity.Ugyfeladat1 = this.Ugyfeladat1;
            ReturnPartnerPartnerEntity.Ugyfeladat2 = this.Ugyfeladat2;
            ReturnPartnerPartnerEntity.PartnerKod = this.Partnerkod;
            // The entity does not map Sorszam, so this copy keeps the import item's number only on
            // the in-memory object.
            ReturnPartnerPartnerEntity.Sorszam = this.Sorszam;
        }

        /// <summary>
        /// Same pattern for the address side: resets Id to 0 and copies the six address values,
        /// setting no link to any partner entity.
        /// </summary>
        public void AdjustCimadat(NemzetkoziCimekEntity returnNemzetkoziCimekEntity)
        {
            returnNemzetkoziCimekEntity.Id = 0;
            returnNemzetkoziCimekEntity.OrszagKod = this.OrszagKod;
            returnNemzetkoziCimekEntity.KezbesitesiMod = this.KezbesitesiMod;
            returnNemzetkoziCimekEntity.Irsz = this.Iranyitoszam;
            returnNemzetkoziCimekEntity.Telepules = this.Telepules;
            returnNemzetkoziCimekEntity.Cim = this.Cim;
            returnNemzetkoziCimekEntity.Megjegyzes = this.Megjegyzes;
        }
    }
}
