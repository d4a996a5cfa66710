/*
 * Holds the text and flag values for one business parcel label, each kept in the base item's
 * property store under its own property name. Only the two phone fields are changed on the way in,
 * where they are formatted. The manager in this document fills these fields from a shipment
 * record, swaps the sender and recipient groups for inverse parcels, and then puts the item on a
 * page. Most string getters use as, so they read null where no string is stored, while the bool
 * and int getters need a value set first.
 */
using Cimiratkitolto.Logic.PdfTools;

namespace Cimiratkitolto.Logic.Cimirat
{
    /// <summary>
    /// Field set shared by the business parcel labels. Each value is stored under its property name
    /// in the base item's property store, which the XML template refers to by name.
    /// </summary>
    internal class UzletiCsomagNormalCimiratItem : PdfItemBase
    {
        /// <summary>
        /// The XML template goes to the base item unchanged. The manager picks it by service type
        /// and inverse flag before it builds the item.
        /// </summary>
        public UzletiCsomagNormalCimiratItem(string pConfigXml)
          : base(pConfigXml)
        {
        }

        /// <summary>
        /// The manager stores either the pickup place name or, for pickup postcode 0000, the fixed
        /// anywhere-collectable text, so this already holds the printed text.
        /// </summary>
        public string FelvevoHely
        {
            get => GetProperty(nameof(FelvevoHely)) as string;
            set => SetProperty(nameof(FelvevoHely), value);
        }

        /// <summary>
        /// Holds the finished delivery-date line, not the raw yyyyMMdd value. The manager builds
        /// it, and an empty string means no fixed delivery day.
        /// </summary>
        public string Fixnap
        {
            get => GetProperty(nameof(Fixnap)) as string;
            set => SetProperty(nameof(Fixnap), value);
        }

        public string IdoablakKezd
        {
            get => GetProperty(nameof(IdoablakKezd)) as string;
            set => SetProperty(nameof(IdoablakKezd), value);
        }

        public string IdoablakVeg
        {
            get => GetProperty(nameof(IdoablakVeg)) as string;
            set => SetProperty(nameof(IdoablakVeg), value);
        }

        /// <summary>
        /// For inverse parcels the manager stores a range from the posting date to 90 days later
        /// instead of a single short date.
        /// </summary>
        public string FeladasDatuma
        {
            get => GetProperty(nameof(FeladasDatuma)) as string;
            set => SetProperty(nameof(FeladasDatuma), value);
        }

        public string VevoKod
        {
            get => GetProperty(nameof(VevoKod)) as string;
            set => SetProperty(nameof(VevoKod), value);
        }

        /// <summary>
        /// Holds the cash-on-delivery amount as text. It is taken from the fee-increased amount
        /// when the parcel has that option.
        /// </summary>
        public string UvOsszeg
        {
            get => GetProperty(nameof(UvOsszeg)) as string;
            set => SetProperty(nameof(UvOsszeg), value);
        }

        public string KezbHely
        {
            get => GetProperty(nameof(KezbHely)) as string;
            set => SetProperty(nameof(KezbHely), value);
        }

        public string CimzettFizet
        {
            get => GetProperty(nameof(CimzettFizet)) as string;
            set => SetProperty(nameof(CimzettFizet), value);
        }

        /// <summary>
        /// The manager leaves this empty for inverse parcels, so no weight is printed on return
        /// labels.
        /// </summary>
        public string Tomeg
        {
            get => GetProperty(nameof(Tomeg)) as string;
            set => SetProperty(nameof(Tomeg), value);
        }

        /// <summary>
        /// Holds the total to collect as text: the recipient-pays fee plus the cash-on-delivery
        /// amount, both decimals, summed before formatting.
        /// </summary>
        public string KfOsszeg
        {
            get => GetProperty(nameof(KfOsszeg)) as string;
            set => SetProperty(nameof(KfOsszeg), value);
        }

        /// <summary>
        /// The manager leaves this empty for inverse parcels.
        /// </summary>
        public string PartnerKod
        {
            get => GetProperty(nameof(PartnerKod)) as string;
            set => SetProperty(nameof(PartnerKod), value);
        }

        public string DokAzon
        {
            get => GetProperty(nameof(DokAzon)) as string;
            set => SetProperty(nameof(DokAzon), value);
        }

        public string DokAzonBontott
        {
            get => GetProperty(nameof(DokAzonBontott)) as string;
            set => SetProperty(nameof(DokAzonBontott), value);
        }

        public string KuldAzon
        {
            get => GetProperty(nameof(KuldAzon)) as string;
            set => SetProperty(nameof(KuldAzon), value);
        }

        /// <summary>
        /// This and KuldAzonBontott2 stay empty unless the parcel ID is longer than 13 characters.
        /// In that case the manager fills both halves with spaces inserted.
        /// </summary>
        public string KuldAzonBontott1
        {
            get => GetProperty(nameof(KuldAzonBontott1)) as string;
            set => SetProperty(nameof(KuldAzonBontott1), value);
        }

        public string KuldAzonBontott2
        {
            get => GetProperty(nameof(KuldAzonBontott2)) as string;
            set => SetProperty(nameof(KuldAzonBontott2), value);
        }

        /// <summary>
        /// For inverse parcels the manager fills the Cimzett group with the list's sender data and
        /// the Felado group with the parcel's recipient data. Any change to one group should be
        /// mirrored in the swap.
        /// </summary>
        public string CimzettNev
        {
            get => GetProperty(nameof(CimzettNev)) as string;
            set => SetProperty(nameof(CimzettNev), value);
        }

        public string CimzettTelepulesNev
        {
            get => GetProperty(nameof(CimzettTelepulesNev)) as string;
            set => SetProperty(nameof(CimzettTelepulesNev), value);
        }

        public string CimzettCim
        {
            get => GetProperty(nameof(CimzettCim)) as string;
            set => SetProperty(nameof(CimzettCim), value);
        }

        public string CimzettIrsz
        {
            get => GetProperty(nameof(CimzettIrsz)) as string;
            set => SetProperty(nameof(CimzettIrsz), value);
        }

        /// <summary>
        /// The setter stores the formatted number only when the number checks as valid. An invalid
        /// number is stored as an empty string, so nothing is printed rather than malformed digits.
        /// </summary>
        public string CimzettTelefon
        {
            // Reading back returns the formatted or emptied value, so what is read here need not
            // equal what was assigned.
            get => GetProperty(nameof(CimzettTelefon)) as string;
            set => SetFormazottTelefonszam(nameof(CimzettTelefon), value);
        }

        public string CimzettEmail
        {
            get => GetProperty(nameof(CimzettEmail)) as string;
            set => SetProperty(nameof(CimzettEmail), value);
        }

        /// <summary>
        /// The manager fills this only for exchange-inverse parcels, with the ALAPCSOMAG prefix and
        /// the related parcel's short tracking number. The number is empty when there is no related
        /// parcel.
        /// </summary>
        public string Alapcsomag
        {
            get => GetProperty(nameof(Alapcsomag)) as string;
            set => SetProperty(nameof(Alapcsomag), value);
        }

        /// <summary>
        /// This and UgyfelAdat2 stay empty unless their print settings are switched on.
        /// </summary>
        public string UgyfelAdat1
        {
            get => GetProperty(nameof(UgyfelAdat1)) as string;
            set => SetProperty(nameof(UgyfelAdat1), value);
        }

        public string UgyfelAdat2
        {
            get => GetProperty(nameof(UgyfelAdat2)) as string;
            set => SetProperty(nameof(UgyfelAdat2), value);
        }

        /// <summary>
        /// Like the other bool and int getters, this unboxes directly and throws if read before
        /// being set.
        /// </summary>
        public bool IsPostaSzolgalati
        {
            get => (bool)GetProperty(nameof(IsPostaSzolgalati));
            set => SetProperty(nameof(IsPostaSzolgalati), value);
        }

        public bool IsSzallitmany
        {
            get => (bool)GetProperty(nameof(IsSzallitmany));
            set => SetProperty(nameof(IsSzallitmany), value);
        }

        /// <summary>
        /// Holds the consignment ID, then the counter over the total. It is empty when the parcel
        /// has no positive VezerId.
        /// </summary>
        public string SzallitmanyText
        {
            get => GetProperty(nameof(SzallitmanyText)) as string;
            set => SetProperty(nameof(SzallitmanyText), value);
        }

        public bool IsExtra
        {
            get => (bool)GetProperty(nameof(IsExtra));
            set => SetProperty(nameof(IsExtra), value);
        }

        public string FeladoNev
        {
            get => GetProperty(nameof(FeladoNev)) as string;
            set => SetProperty(nameof(FeladoNev), value);
        }

        public string FeladoTelepules
        {
            get => GetProperty(nameof(FeladoTelepules)) as string;
            set => SetProperty(nameof(FeladoTelepules), value);
        }

        /// <summary>
        /// The label fields are stored as boxed values. BalEtikett and JobbEtikett must be set
        /// before they are read, or the cast fails.
        /// </summary>
        public int BalEtikett
        {
            get => (int)GetProperty(nameof(BalEtikett));
            set => SetProperty(nameof(BalEtikett), value);
        }

        /// <summary>
        /// Unlike the int getters, a null from the store reads as null here. A stored value that is
        /// not a string throws instead.
        /// </summary>
        public string BalEtikettText
        {
            get => (string)GetProperty(nameof(BalEtikettText));
            set => SetProperty(nameof(BalEtikettText), value);
        }

        public int JobbEtikett
        {
            get => (int)GetProperty(nameof(JobbEtikett));
            set => SetProperty(nameof(JobbEtikett), value);
        }

        public string JobbEtikettText
        {
            get => (string)GetProperty(nameof(JobbEtikettText));
            set => SetProperty(nameof(JobbEtikettText), value);
        }

        public string FeladoCimhely
        {
            get => GetProperty(nameof(FeladoCimhely)) as string;
            set => SetProperty(nameof(FeladoCimhely), value);
        }

        public string FeladoIrsz
        {
            get => GetProperty(nameof(FeladoIrsz)) as string;
            set => SetProperty(nameof(FeladoIrsz), value);
        }

        /// <summary>
        /// Formatted the same way as CimzettTelefon. For inverse parcels it receives the parcel's
        /// recipient phone, and it is empty when the phone print setting is off.
        /// </summary>
        public string FeladoTelefon
        {
            get => GetProperty(nameof(FeladoTelefon)) as string;
            set => SetFormazottTelefonszam(nameof(FeladoTelefon), value);
        }

        public string FeladoEmail
        {
            get => GetProperty(nameof(FeladoEmail)) as string;
            set => SetProperty(nameof(FeladoEmail), value);
        }

        public string EnyText
        {
            get => GetProperty(nameof(EnyText)) as string;
            set => SetProperty(nameof(EnyText), value);
        }

        public string EnyTextOsszeg
        {
            get => GetProperty(nameof(EnyTextOsszeg)) as string;
            set => SetProperty(nameof(EnyTextOsszeg), value);
        }

        public string Kulonszolgaltatasok
        {
            get => GetProperty(nameof(Kulonszolgaltatasok)) as string;
            set => SetProperty(nameof(Kulonszolgaltatasok), value);
        }

        public string ImagesPath
        {
            get => GetProperty(nameof(ImagesPath)) as string;
            set => SetProperty(nameof(ImagesPath), value);
        }

        /// <summary>
        /// Set when the cash-on-delivery amount or the declared value is strictly above its limit
        /// for the service type. A value equal to the limit leaves it false.
        /// </summary>
        public bool IsV
        {
            get => (bool)GetProperty(nameof(IsV));
            set => SetProperty(nameof(IsV), value);
        }

        public string OrzIdo
        {
            get => GetProperty(nameof(OrzIdo)) as string;
            set => SetProperty(nameof(OrzIdo), value);
        }

        /// <summary>
        /// The manager puts in an empty string when the parcel's window is null, so this is not
        /// null after filling.
        /// </summary>
        public string IdoAblak
        {
            get => GetProperty(nameof(IdoAblak)) as string;
            set => SetProperty(nameof(IdoAblak), value);
        }

        public string Cserecsomag
        {
            get => GetProperty(nameof(Cserecsomag)) as string;
            set => SetProperty(nameof(Cserecsomag), value);
        }

        /// <summary>
        /// Filled from the QR generator for every parcel. IsQrKodAktiv is stored separately from
        /// the QR settings.
        /// </summary>
        public string QrKod
        {
            get => GetProperty(nameof(QrKod)) as string;
            set => SetProperty(nameof(QrKod), value);
        }

        public bool IsQrKodAktiv
        {
            get => (bool)GetProperty(nameof(IsQrKodAktiv));
            set => SetProperty(nameof(IsQrKodAktiv), value);
        }

        /// <summary>
        /// This uses a hard cast rather than "as". A non-string value stored under this name would
        /// throw instead of reading as null.
        /// </summary>
        public string Megjegyzes
        {
            // The manager leaves this empty for inverse parcels and copies the parcel's note
            // otherwise.
            get => (string)GetProperty(nameof(Megjegyzes));
            set => SetProperty(nameof(Megjegyzes), value);
        }

        /// <summary>
        /// Formats the phone number through the partner check. Its printed form is used only if the
        /// check passes, and otherwise an empty string is stored. A null or empty input depends on
        /// that check's handling.
        /// </summary>
        private void SetFormazottTelefonszam(string prop, string val)
        {
            string pValue = val;
            // The formatting result carries both a validity flag and a print-ready form. Only the
            // flag decides which of the two is stored.
            PartnerEllenorzes.FormazottTelefonszam telefonszamFormazas = PartnerEllenorzes.TelefonszamFormazas(pValue);
            pValue = telefonszamFormazas.isValid ? telefonszamFormazas.CimiratFormatumErtek : string.Empty;
            // Stored under the property's own name, the same as the plain setters, so the template
            // finds the formatted value by that name.
            this.SetProperty(prop, pValue);
        }
    }
}
