/*
 * Holds the values for one business-parcel address slip on top of the normal slip item. Each
 * property reads and writes a value in the base class's store, keyed by the property's own name,
 * so these properties have no fields of their own.
 */
using Cimiratkitolto.Logic.PdfTools;

namespace Cimiratkitolto.Logic.Cimirat
{
    internal class UzletiCsomagInverzCimiratItem : UzletiCsomagNormalCimiratItem
    {
        public UzletiCsomagInverzCimiratItem(string pConfigXml)
          : base(pConfigXml)
        {
        }

        /// <summary>
        /// The string getters use an `as` cast, so a missing or non-string stored value reads as
        /// null instead of throwing.
        /// </summary>
        public string Ertek
        {
            get => GetProperty(nameof(Ertek)) as string;
            set => SetProperty(nameof(Ertek), value);
        }

        public string FeOsszeg
        {
            get => GetProperty(nameof(FeOsszeg)) as string;
            set => SetProperty(nameof(FeOsszeg), value);
        }

        public string FeladoSzamlaszam
        {
            get => GetProperty(nameof(FeladoSzamlaszam)) as string;
            set => SetProperty(nameof(FeladoSzamlaszam), value);
        }

        /// <summary>
        /// This getter unboxes with a direct cast, so the stored value must be a bool before it is
        /// read; null or another type throws.
        /// </summary>
        public bool IsInverz
        {
            get => (bool)GetProperty(nameof(IsInverz));
            set => SetProperty(nameof(IsInverz), value);
        }

        public bool IsNetCsomag
        {
            get => (bool)GetProperty(nameof(IsNetCsomag));
            set => SetProperty(nameof(IsNetCsomag), value);
        }

        public string MeretX
        {
            get => GetProperty(nameof(MeretX)) as string;
            set => SetProperty(nameof(MeretX), value);
        }

        public string MeretY
        {
            get => GetProperty(nameof(MeretY)) as string;
            set => SetProperty(nameof(MeretY), value);
        }

        public string MeretZ
        {
            get => GetProperty(nameof(MeretZ)) as string;
            set => SetProperty(nameof(MeretZ), value);
        }

        public string MeretStr
        {
            get => GetProperty(nameof(MeretStr)) as string;
            set => SetProperty(nameof(MeretStr), value);
        }

        public string HtmlTajekoztato
        {
            get => GetProperty(nameof(HtmlTajekoztato)) as string;
            set => SetProperty(nameof(HtmlTajekoztato), value);
        }

        public string Hulladek
        {
            get => GetProperty(nameof(Hulladek)) as string;
            set => SetProperty(nameof(Hulladek), value);
        }
    }
}
