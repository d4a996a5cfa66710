/*
 * Defines the parcel variant of the international form item. It adds a formatting rule for the
 * identifier and a set of string fields. Each field reads and writes the base item's property
 * store under a key equal to its own name.
 */
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic.Cimirat
{
    /// <summary>
    /// Every property below is a thin wrapper: the getter uses as string, so a missing key, or a
    /// stored value of another type, reads as null.
    /// </summary>
    class NemzetkoziPostacsomagItem : NemzetkoziItemBase
    {

        /// <summary>
        /// The configuration XML is passed unchanged to NemzetkoziItemBase.
        /// </summary>
        public NemzetkoziPostacsomagItem(string pConfigXml) : base(pConfigXml)
        {
        }


        /// <summary>
        /// Splits the identifier into groups of 2, 4, 4, 1 and 2 characters separated by spaces.
        /// For example, "ABCDEFGHIJKLM" becomes "AB CDEF GHIJ K LM". The identifier must have at
        /// least 13 characters, or Substring throws ArgumentOutOfRangeException; any characters
        /// after the 13th are dropped. A null identifier throws NullReferenceException.
        /// </summary>
        public override void SetFormazottAzonosito(string Azonosito)
        {
            SetProperty("FormazottAzonosito", Azonosito.Substring(0, 2) + " " + Azonosito.Substring(2, 4) + " " + Azonosito.Substring(6, 4) + " " + Azonosito.Substring(10, 1) + " " + Azonosito.Substring(11, 2));
        }


        public string FeladoMegnevezes
        {
            get
            {
                return GetProperty("FeladoMegnevezes") as string;
            }
            set
            {
                SetProperty("FeladoMegnevezes", value);
            }
        }

        public string ImportorHivSzam
        {
            get
            {
                return GetProperty("ImportorHivSzam") as string;
            }
            set
            {
                SetProperty("ImportorHivSzam", value);
            }
        }

        public string ImportorElerhetoseg
        {
            get
            {
                return GetProperty("ImportorElerhetoseg") as string;
            }
            set
            {
                SetProperty("ImportorElerhetoseg", value);
            }
        }

        public string FeladoTelFax
        {
            get
            {
                return GetProperty("FeladoTelFax") as string;
            }
            set
            {
                SetProperty("FeladoTelFax", value);
            }
        }

        public string FeladoEmail
        {
            get
            {
                return GetProperty("FeladoEmail") as string;
            }
            set
            {
                SetProperty("FeladoEmail", value);
            }
        }

        public string CimzettMegnevezes
        {
            get
            {
                return GetProperty("CimzettMegnevezes") as string;
            }
            set
            {
                SetProperty("CimzettMegnevezes", value);
            }
        }

        /// <summary>
        /// Both amount-in-words fields are stored exactly as given; nothing here converts or
        /// formats them.
        /// </summary>
        public string ENYOsszegHUFBetuvel
        {
            get
            {
                return GetProperty("ENYOsszegHUFBetuvel") as string;
            }
            set
            {
                SetProperty("ENYOsszegHUFBetuvel", value);
            }
        }

        public string UVOsszegEURBetuvel
        {
            get
            {
                return GetProperty("UVOsszegEURBetuvel") as string;
            }
            set
            {
                SetProperty("UVOsszegEURBetuvel", value);
            }
        }

        public string GiroAccount
        {
            get
            {
                return GetProperty("GiroAccount") as string;
            }
            set
            {
                SetProperty("GiroAccount", value);
            }
        }

        public string ImportorTelFaxEmail
        {
            get
            {
                return GetProperty("ImportorTelFaxEmail") as string;
            }
            set
            {
                SetProperty("ImportorTelFaxEmail", value);
            }
        }

        /// <summary>
        /// The two transport-mode fields are independent strings, so nothing here stops both or
        /// neither from being set.
        /// </summary>
        public string SzallitasLegi
        {
            get
            {
                return GetProperty("SzallitasLegi") as string;
            }
            set
            {
                SetProperty("SzallitasLegi", value);
            }
        }

        public string SzallitasFeluleti
        {
            get
            {
                return GetProperty("SzallitasFeluleti") as string;
            }
            set
            {
                SetProperty("SzallitasFeluleti", value);
            }
        }

        /// <summary>
        /// Like the other fields, this value is held as a string rather than as a number or date.
        /// </summary>
        public string ErteknyilvantartasDTS
        {
            get
            {
                return GetProperty("ErteknyilvantartasDTS") as string;
            }
            set
            {
                SetProperty("ErteknyilvantartasDTS", value);
            }
        }

        /// <summary>
        /// The total is not worked out from the customs rows; whatever string is assigned is
        /// stored.
        /// </summary>
        public string BruttoTomegOssz
        {
            get
            {
                return GetProperty("BruttoTomegOssz") as string;
            }
            set
            {
                SetProperty("BruttoTomegOssz", value);
            }
        }

        public string VamaruTetelekTomegOsszesen
        {
            get
            {
                return GetProperty("VamaruTetelekTomegOsszesen") as string;
            }
            set
            {
                SetProperty("VamaruTetelekTomegOsszesen", value);
            }
        }

        /// <summary>
        /// The sender-instruction fields are separate keys, so setting one does not clear or change
        /// the others.
        /// </summary>
        public string SenderInstructionReturn
        {
            get
            {
                return GetProperty("SenderInstructionReturn") as string;
            }
            set
            {
                SetProperty("SenderInstructionReturn", value);
            }
        }

        public string SenderInstructionReturnDay
        {
            get
            {
                return GetProperty("SenderInstructionReturnDay") as string;
            }
            set
            {
                SetProperty("SenderInstructionReturnDay", value);
            }
        }

        public string SenderInstructionRedirect
        {
            get
            {
                return GetProperty("SenderInstructionRedirect") as string;
            }
            set
            {
                SetProperty("SenderInstructionRedirect", value);
            }
        }

        /// <summary>
        /// Stored as one string, so a multi-line address has to be built by the caller.
        /// </summary>
        public string SenderInstructionRedirectAddress
        {
            get
            {
                return GetProperty("SenderInstructionRedirectAddress") as string;
            }
            set
            {
                SetProperty("SenderInstructionRedirectAddress", value);
            }
        }

        public string SenderInstructionReturnImmediately
        {
            get
            {
                return GetProperty("SenderInstructionReturnImmediately") as string;
            }
            set
            {
                SetProperty("SenderInstructionReturnImmediately", value);
            }
        }

        public string SenderInstructionTreatAsAbandoned
        {
            get
            {
                return GetProperty("SenderInstructionTreatAsAbandoned") as string;
            }
            set
            {
                SetProperty("SenderInstructionTreatAsAbandoned", value);
            }
        }

        public string SenderInstructionReBySurface
        {
            get
            {
                return GetProperty("SenderInstructionReBySurface") as string;
            }
            set
            {
                SetProperty("SenderInstructionReBySurface", value);
            }
        }

        public string SenderInstructionReByAir
        {
            get
            {
                return GetProperty("SenderInstructionReByAir") as string;
            }
            set
            {
                SetProperty("SenderInstructionReByAir", value);
            }
        }


    }
}
