using Cimiratkitolto.Logic.PdfTools;

namespace Cimiratkitolto.Logic.Cimirat
{
    /// <summary>
    /// Field set shared by the business parcel labels. Each value is stored under its property name
    /// in the base item's property store, which the XML template refers to by name.
    /// </summary>
    internal class UzletiCsomagNormalCimiratItem : PdfItemBase
    {
        public UzletiCsomagNormalCimiratItem(string pConfigXml)
          : base(pConfigXml)
        {
        }

        public string FelvevoHely
        {
            get => GetProperty(nameof(FelvevoHely)) as string;
            set => SetProperty(nameof(FelvevoHely), (object)value);
        }

        public string Fixnap
        {
            get => GetProperty(nameof(Fixnap)) as string;
            set => SetProperty(nameof(Fixnap), (object)value);
        }

        public string IdoablakKezd
        {
            get => GetProperty(nameof(IdoablakKezd)) as string;
            set => SetProperty(nameof(IdoablakKezd), (object)value);
        }

        public string IdoablakVeg
        {
            get => GetProperty(nameof(IdoablakVeg)) as string;
            set => SetProperty(nameof(IdoablakVeg), (object)value);
        }

        public string FeladasDatuma
        {
            get => GetProperty(nameof(FeladasDatuma)) as string;
            set => SetProperty(nameof(FeladasDatuma), (object)value);
        }

        public string VevoKod
        {
            get => GetProperty(nameof(VevoKod)) as string;
            set => SetProperty(nameof(VevoKod), (object)value);
        }

        public string UvOsszeg
        {
            get => GetProperty(nameof(UvOsszeg)) as string;
            set => SetProperty(nameof(UvOsszeg), (object)value);
        }

        public string KezbHely
        {
            get => GetProperty(nameof(KezbHely)) as string;
            set => SetProperty(nameof(KezbHely), (object)value);
        }

        public string CimzettFizet
        {
            get => GetProperty(nameof(CimzettFizet)) as string;
            set => SetProperty(nameof(CimzettFizet), (object)value);
        }

        public string Tomeg
        {
            get => GetProperty(nameof(Tomeg)) as string;
            set => SetProperty(nameof(Tomeg), (object)value);
        }

        public string KfOsszeg
        {
            get => GetProperty(nameof(KfOsszeg)) as string;
            set => SetProperty(nameof(KfOsszeg), (object)value);
        }

        public string PartnerKod
        {
            get => GetProperty(nameof(PartnerKod)) as string;
            set => SetProperty(nameof(PartnerKod), (object)value);
        }

        public string DokAzon
        {
            get => GetProperty(nameof(DokAzon)) as string;
            set => SetProperty(nameof(DokAzon), (object)value);
        }

        public string DokAzonBontott
        {
            get => GetProperty(nameof(DokAzonBontott)) as string;
            set => SetProperty(nameof(DokAzonBontott), (object)value);
        }

        public string KuldAzon
        {
            get => GetProperty(nameof(KuldAzon)) as string;
            set => SetProperty(nameof(KuldAzon), (object)value);
        }

        public string KuldAzonBontott1
        {
            get => GetProperty(nameof(KuldAzonBontott1)) as string;
            set => SetProperty(nameof(KuldAzonBontott1), (object)value);
        }

        public string KuldAzonBontott2
        {
            get => GetProperty(nameof(KuldAzonBontott2)) as string;
            set => SetProperty(nameof(KuldAzonBontott2), (object)value);
        }

        public string CimzettNev
        {
            get => GetProperty(nameof(CimzettNev)) as string;
            set => SetProperty(nameof(CimzettNev), (object)value);
        }

        public string CimzettTelepulesNev
        {
            get => GetProperty(nameof(CimzettTelepulesNev)) as string;
            set => SetProperty(nameof(CimzettTelepulesNev), (object)value);
        }

        public string CimzettCim
        {
            get => GetProperty(nameof(CimzettCim)) as string;
            set => SetProperty(nameof(CimzettCim), (object)value);
        }

        public string CimzettIrsz
        {
            get => GetProperty(nameof(CimzettIrsz)) as string;
            set => SetProperty(nameof(CimzettIrsz), (object)value);
        }

        /// <summary>
        /// The setter stores the formatted number only when the number checks as valid. An invalid
        /// number is stored as an empty string, so nothing is printed rather than malformed digits.
        /// </summary>
        public string CimzettTelefon
        {
            get => GetProperty(nameof(CimzettTelefon)) as string;
            set => SetFormazottTelefonszam(nameof(CimzettTelefon), value);
        }

        public string CimzettEmail
        {
            get => GetProperty(nameof(CimzettEmail)) as string;
            set => SetProperty(nameof(CimzettEmail), (object)value);
        }

        public string Alapcsomag
        {
            get => GetProperty(nameof(Alapcsomag)) as string;
            set => SetProperty(nameof(Alapcsomag), (object)value);
        }

        public string UgyfelAdat1
        {
            get => GetProperty(nameof(UgyfelAdat1)) as string;
            set => SetProperty(nameof(UgyfelAdat1), (object)value);
        }

        public string UgyfelAdat2
        {
            get => GetProperty(nameof(UgyfelAdat2)) as string;
            set => SetProperty(nameof(UgyfelAdat2), (object)value);
        }

        /// <summary>
        /// Like the other bool and int getters, this unboxes directly and throws if read before
        /// being set.
        /// </summary>
        public bool IsPostaSzolgalati
        {
            get => (bool)GetProperty(nameof(IsPostaSzolgalati));
            set => SetProperty(nameof(IsPostaSzolgalati), (object)value);
        }

        public bool IsSzallitmany
        {
            get => (bool)GetProperty(nameof(IsSzallitmany));
            set => SetProperty(nameof(IsSzallitmany), (object)value);
        }

        public string SzallitmanyText
        {
            get => GetProperty(nameof(SzallitmanyText)) as string;
            set => SetProperty(nameof(SzallitmanyText), (object)value);
        }

        public bool IsExtra
        {
            get => (bool)GetProperty(nameof(IsExtra));
            set => SetProperty(nameof(IsExtra), (object)value);
        }

        public string FeladoNev
        {
            get => GetProperty(nameof(FeladoNev)) as string;
            set => SetProperty(nameof(FeladoNev), (object)value);
        }

        public string FeladoTelepules
        {
            get => GetProperty(nameof(FeladoTelepules)) as string;
            set => SetProperty(nameof(FeladoTelepules), (object)value);
        }

        /// <summary>
        /// The label fields are stored as boxed values. BalEtikett and JobbEtikett must be set
        /// before they are read, or the cast fails.
        /// </summary>
        public int BalEtikett
        {
            get => (int)GetProperty(nameof(BalEtikett));
            set => SetProperty(nameof(BalEtikett), (object)value);
        }

        public string BalEtikettText
        {
            get => (string)GetProperty(nameof(BalEtikettText));
            set => SetProperty(nameof(BalEtikettText), (object)value);
        }

        public int JobbEtikett
        {
            get => (int)GetProperty(nameof(JobbEtikett));
            set => SetProperty(nameof(JobbEtikett), (object)value);
        }

        public string JobbEtikettText
        {
            get => (string)GetProperty(nameof(JobbEtikettText));
            set => SetProperty(nameof(JobbEtikettText), (object)value);
        }

        public string FeladoCimhely
        {
            get => GetProperty(nameof(FeladoCimhely)) as string;
            set => SetProperty(nameof(FeladoCimhely), (object)value);
        }

        public string FeladoIrsz
        {
            get => GetProperty(nameof(FeladoIrsz)) as string;
            set => SetProperty(nameof(FeladoIrsz), (object)value);
        }

        public string FeladoTelefon
        {
            get => GetProperty(nameof(FeladoTelefon)) as string;
            set => SetFormazottTelefonszam(nameof(FeladoTelefon), value);
        }

        public string FeladoEmail
        {
            get => GetProperty(nameof(FeladoEmail)) as string;
            set => SetProperty(nameof(FeladoEmail), (object)value);
        }

        public string EnyText
        {
            get => GetProperty(nameof(EnyText)) as string;
            set => SetProperty(nameof(EnyText), (object)value);
        }

        public string EnyTextOsszeg
        {
            get => GetProperty(nameof(EnyTextOsszeg)) as string;
            set => SetProperty(nameof(EnyTextOsszeg), (object)value);
        }

        public string Kulonszolgaltatasok
        {
            get => GetProperty(nameof(Kulonszolgaltatasok)) as string;
            set => SetProperty(nameof(Kulonszolgaltatasok), (object)value);
        }

        public string ImagesPath
        {
            get => GetProperty(nameof(ImagesPath)) as string;
            set => SetProperty(nameof(ImagesPath), (object)value);
        }

        public bool IsV
        {
            get => (bool)GetProperty(nameof(IsV));
            set => SetProperty(nameof(IsV), (object)value);
        }

        public string OrzIdo
        {
            get => GetProperty(nameof(OrzIdo)) as string;
            set => SetProperty(nameof(OrzIdo), (object)value);
        }

        public string IdoAblak
        {
            get => GetProperty(nameof(IdoAblak)) as string;
            set => SetProperty(nameof(IdoAblak), (object)value);
        }

        public string Cserecsomag
        {
            get => GetProperty(nameof(Cserecsomag)) as string;
            set => SetProperty(nameof(Cserecsomag), (object)value);
        }

        public string QrKod
        {
            get => GetProperty(nameof(QrKod)) as string;
            set => SetProperty(nameof(QrKod), (object)value);
        }

        public bool IsQrKodAktiv
        {
            get => (bool)GetProperty(nameof(IsQrKodAktiv));
            set => SetProperty(nameof(IsQrKodAktiv), (object)value);
        }

        /// <summary>
        /// This uses a hard cast rather than "as". A non-string value stored under this name would
        /// throw instead of reading as null.
        /// </summary>
        public string Megjegyzes
        {
            get => (string)GetProperty(nameof(Megjegyzes));
            set => SetProperty(nameof(Megjegyzes), (object)value);
        }

        /// <summary>
        /// Formats the phone number through the partner check. Its printed form is used only if the
        /// check passes, and otherwise an empty string is stored. A null or empty input depends on
        /// that check's handling.
        /// </summary>
        private void SetFormazottTelefonszam(string prop, string val)
        {
            string pValue = val;
            PartnerEllenorzes.FormazottTelefonszam telefonszamFormazas = PartnerEllenorzes.TelefonszamFormazas(pValue);
            pValue = telefonszamFormazas.isValid ? telefonszamFormazas.CimiratFormatumErtek : string.Empty;
            this.SetProperty(prop, (object)pValue);
        }
    }
}
