/*
 * Captures a consignment's recipient data as a partner record plus an address record and gives the
 * pair value equality. Equals and GetHashCode both rely on ToString, which joins twelve fields
 * with semicolons and upper-cases the result. Comparison therefore ignores letter case, and
 * KezbesitesiMod plays no part in it.
 */
using System;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
    public class PartnerEsCimadat
    {
        public CimekEntity cim = null;
        public PartnerEntity partner = null;
        /// <summary>
        /// Values are copied at construction, so later changes to the consignment are not reflected
        /// here.
        /// </summary>
        public PartnerEsCimadat(Kuldemeny kuldemeny)
        {
            partner = new PartnerEntity()
            {
                PartnerKod = kuldemeny.Partnerkod,
                Nev = kuldemeny.CimzettNev,
                Email = kuldemeny.CimzettEmail,
                Telefonszam = kuldemeny.CimzettTelefon,
                Ugyfeladat1 = kuldemeny.UgyfelAdat1,
                Ugyfeladat2 = kuldemeny.UgyfelAdat2
            };
            cim = new CimekEntity()
            {
                KezbesitesiMod = kuldemeny.KezbHely,
                Megnevezes = kuldemeny.CimadatMegnevezes,
                Irsz = kuldemeny.CimzettIranyitoszam,
                Telepules = kuldemeny.CimzettTelepules,
                KozteruletNev = kuldemeny.CimzettKozteruletNev,
                Jelleg = kuldemeny.CimzettKozteruletJelleg,
                Hazszam = kuldemeny.CimzettKozteruletHazszam
            };


        }

        /// <summary>
        /// Only another PartnerEsCimadat can be equal; null or any other type gives false.
        /// </summary>
        public override bool Equals(object obj)
        {
            bool result = false;
            if (obj is PartnerEsCimadat)
            {
                PartnerEsCimadat target = (PartnerEsCimadat)obj;
                if (this.ToString() == target.ToString())
                {
                    result = true;
                }

            }

            return result;
        }

        public override int GetHashCode()
        {
            return ToString().GetHashCode();
        }

        public override string ToString()
        {
            // String.Format writes a null argument as an empty string, so a null field compares
            // equal to an empty one.
            return string.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10};{11}", partner.PartnerKod, partner.Nev, partner.Email, partner.Telefonszam, partner.Ugyfeladat1, partner.Ugyfeladat2, cim.Megnevezes, cim.Irsz, cim.Telepules, cim.KozteruletNev, cim.Jelleg, cim.Hazszam).ToUpper();
        }
    }
}
