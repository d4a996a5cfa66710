/*
 * Fills the parcel-specific fields of the international form.
 * NemzetkoziManagerBase.KuldemenyHozzadasa creates the item through NemzetkoziItemLertehozas, sets
 * IsCimirat, fills the shared sender, recipient, category, document and content fields, and then
 * calls EgyediAdatokHozzadasa here. This step adds the organisation names, contact text, amounts,
 * transport mode, weights and undeliverable-parcel instruction. Its last step shifts the layout.
 * IsCimirat, set by the base before this step runs, picks between the address label and the
 * customs declaration. It decides whether the customs weight total is written and whether the page
 * offset is applied.
 */
using ceTe.BelleTor;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;
using System;


namespace Cimiratkitolto.Logic.Cimirat
{
    /// <summary>
    /// Builds international parcel forms, the address label or the customs declaration chosen by
    /// IsCimirat.
    /// </summary>
    class NemzetkoziPostacsomagManager : NemzetkoziManagerBase
    {
        #region Overrides

        /// <summary>
        /// Each call builds a new item from the parcel template, so every shipment added gets its
        /// own set of template fields. The base sets IsCimirat on it only after this returns.
        /// </summary>
        protected override NemzetkoziItemBase NemzetkoziItemLertehozas()
        {
            return new NemzetkoziPostacsomagItem(XmlTemplates.CimiratNemzetkoziPostacsomag);
        }

        /// <summary>
        /// Throws when the item is null. An item that is not a parcel item is skipped with no
        /// error.
        /// </summary>
        protected override void EgyediAdatokHozzadasa(NemzetkoziItemBase nemzetkoziItem, NemzetkoziKuldemeny nemzetkoziKuldemeny)
        {
            if (nemzetkoziItem == null)
                throw new ArgumentNullException("nemzetkoziItem");

            NemzetkoziPostacsomagItem nemzetkoziPostacsomagItem = nemzetkoziItem as NemzetkoziPostacsomagItem;

            if(nemzetkoziPostacsomagItem!=null)
            {
                // The three importer fields are written as empty strings, so the form never shows
                // importer data from the shipment.
                nemzetkoziPostacsomagItem.ImportorHivSzam= string.Empty;
                nemzetkoziPostacsomagItem.ImportorElerhetoseg = string.Empty;
                nemzetkoziPostacsomagItem.ImportorTelFaxEmail = string.Empty;
                // Feladojegyzek is not null at this point, because the base's shared step has
                // already read it for the sender fields before this method is called.
                nemzetkoziPostacsomagItem.FeladoMegnevezes = nemzetkoziKuldemeny.Feladojegyzek.FeladoCegMegnevezes;

                // Whitespace-only phone or fax text counts as absent. A telephone "T" and a fax
                // "F" give "T / F". A fax alone gives "F" with no leading separator, because the
                // separator is added only when text is already present.
                string feladoTelFax = "";
                // Phone and fax are joined with " / " when both are present. When one is present
                // it appears alone, and when neither is present the field is empty.
                if (!String.IsNullOrWhiteSpace(nemzetkoziKuldemeny.FeladoTelefonDisplayText))
                {
                    feladoTelFax = nemzetkoziKuldemeny.FeladoTelefonDisplayText;
                }

                if (!String.IsNullOrWhiteSpace(nemzetkoziKuldemeny.FeladoFaxDisplayText))
                {
                    if (feladoTelFax != "")
                        feladoTelFax += " / ";

                    feladoTelFax += nemzetkoziKuldemeny.FeladoFaxDisplayText;
                }


                nemzetkoziPostacsomagItem.FeladoTelFax = feladoTelFax;
                nemzetkoziPostacsomagItem.FeladoEmail = nemzetkoziKuldemeny.FeladoEmailDisplayText;
                nemzetkoziPostacsomagItem.CimzettMegnevezes = nemzetkoziKuldemeny.CimzettSzervezet;
                // Ertek goes in with its default string form, and the whole text is upper-cased,
                // unit included. An Ertek whose text is 12500 therefore prints as "12500 FT".
                nemzetkoziPostacsomagItem.ENYOsszegHUFBetuvel = $"{nemzetkoziKuldemeny.Ertek} Ft".ToUpper();
                // A TotalUv of 30 with currency "eur" prints as "30,00 EUR". The currency is
                // upper-cased along with the rest of the text.
                nemzetkoziPostacsomagItem.UVOsszegEURBetuvel = $"{nemzetkoziKuldemeny.TotalUv},00 {nemzetkoziKuldemeny.UtanvetelValutanem}".ToUpper();
                nemzetkoziPostacsomagItem.GiroAccount = string.Empty;
                // N2 follows the current culture, so under an English culture a value of 1234.5
                // prints as "1,234.50".
                nemzetkoziPostacsomagItem.ErteknyilvantartasDTS = nemzetkoziKuldemeny.ErtekNyilvanitasDTS().ToString("N2");

                // Only these two base services tick a transport box. With any other service both
                // boxes are left unset.
                if (nemzetkoziKuldemeny.Alapszolgaltatas== "A_122_ECS")
                {
                    // Each branch writes both boxes, so the box that is not chosen is cleared
                    // explicitly rather than left as it was.
                    nemzetkoziPostacsomagItem.SzallitasFeluleti = "";
                    nemzetkoziPostacsomagItem.SzallitasLegi = "X";
                }
                else if(nemzetkoziKuldemeny.Alapszolgaltatas== "A_121_CSG")
                {
                    nemzetkoziPostacsomagItem.SzallitasFeluleti = "X";
                    nemzetkoziPostacsomagItem.SzallitasLegi = "";
                }

                // Weight is stored in grams: 2350 becomes "2.35 kg".
                nemzetkoziPostacsomagItem.BruttoTomegOssz = (nemzetkoziKuldemeny.Tomeg / 1000).ToString("N2") + " kg";

                // Only the customs declaration gets the total item weight. It is the same kilogram
                // figure as the gross weight, but without the " kg" suffix.
                if(!nemzetkoziPostacsomagItem.IsCimirat)
                    nemzetkoziPostacsomagItem.VamaruTetelekTomegOsszesen = (nemzetkoziKuldemeny.Tomeg / 1000).ToString("N2");
                // Codes outside 0 to 4 leave every instruction box unset. Codes 1 to 3 tick a
                // transport-mode box only for mode 0 or 1.
                switch (nemzetkoziKuldemeny.KezbesithetetlensegRendelkezes)
                {
                    // Code 0 clears all seven instruction boxes, the two transport-mode boxes
                    // included. The redirect address is not touched.
                    case 0://CANCEL;
                        nemzetkoziPostacsomagItem.SenderInstructionReturn = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReturnDay = "";
                        nemzetkoziPostacsomagItem.SenderInstructionRedirect = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReturnImmediately = "";
                        nemzetkoziPostacsomagItem.SenderInstructionTreatAsAbandoned = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReBySurface = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReByAir = "";
                        break;
                    case 1://ReturnAfterDays;
                        nemzetkoziPostacsomagItem.SenderInstructionReturn = "X";
                        // The same parameter holds the day count here and the redirect address for
                        // code 2.
                        nemzetkoziPostacsomagItem.SenderInstructionReturnDay = nemzetkoziKuldemeny.KezbesithetetlensegRendelkezesParameter;
                        nemzetkoziPostacsomagItem.SenderInstructionRedirect = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReturnImmediately = "";
                        nemzetkoziPostacsomagItem.SenderInstructionTreatAsAbandoned = "";
                        // A transport mode other than 0 or 1 leaves both transport-mode boxes
                        // holding whatever they held before.
                        switch (nemzetkoziKuldemeny.KezbesithetetlensegRendelkezesSzallitasiMod)
                        {

                            case 0://BySurface;
                                nemzetkoziPostacsomagItem.SenderInstructionReBySurface = "X";
                                nemzetkoziPostacsomagItem.SenderInstructionReByAir = "";
                                break;
                            case 1://ByAir;
                                nemzetkoziPostacsomagItem.SenderInstructionReBySurface = "";
                                nemzetkoziPostacsomagItem.SenderInstructionReByAir = "X";
                                break;

                        }
                        break;
                    // With redirect, the parameter becomes the redirect address and the return-day
                    // field is cleared, so a day count from the same parameter never shows here.
                    case 2://Redirect;
                        nemzetkoziPostacsomagItem.SenderInstructionReturn = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReturnDay = "";
                        nemzetkoziPostacsomagItem.SenderInstructionRedirect = "X";
                        nemzetkoziPostacsomagItem.SenderInstructionRedirectAddress = nemzetkoziKuldemeny.KezbesithetetlensegRendelkezesParameter;
                        nemzetkoziPostacsomagItem.SenderInstructionReturnImmediately = "";
                        nemzetkoziPostacsomagItem.SenderInstructionTreatAsAbandoned = "";
                        switch (nemzetkoziKuldemeny.KezbesithetetlensegRendelkezesSzallitasiMod)
                        {
                            case 0://BySurface;
                                nemzetkoziPostacsomagItem.SenderInstructionReBySurface = "X";
                                nemzetkoziPostacsomagItem.SenderInstructionReByAir = "";
                                break;
                            case 1://ByAir;
                                nemzetkoziPostacsomagItem.SenderInstructionReBySurface = "";
                                nemzetkoziPostacsomagItem.SenderInstructionReByAir = "X";
                                break;
                        }
                        break;
                    // With immediate return, the parameter is not used. The day field is cleared,
                    // even though the same transport-mode choice as in codes 1 and 2 still
                    // applies.
                    case 3://ReturnImmediately;
                        nemzetkoziPostacsomagItem.SenderInstructionReturn = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReturnDay = "";
                        nemzetkoziPostacsomagItem.SenderInstructionRedirect = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReturnImmediately = "X";
                        nemzetkoziPostacsomagItem.SenderInstructionTreatAsAbandoned = "";
                        switch (nemzetkoziKuldemeny.KezbesithetetlensegRendelkezesSzallitasiMod)
                        {

                            case 0://BySurface;
                                nemzetkoziPostacsomagItem.SenderInstructionReBySurface = "X";
                                nemzetkoziPostacsomagItem.SenderInstructionReByAir = "";
                                break;
                            case 1://ByAir;
                                nemzetkoziPostacsomagItem.SenderInstructionReBySurface = "";
                                nemzetkoziPostacsomagItem.SenderInstructionReByAir = "X";
                                break;
                        }
                        break;
                    // With code 4, only the abandoned box is ticked and both transport-mode boxes
                    // are cleared, whatever mode the shipment carries.
                    case 4://RefuseAtCustoms;
                        nemzetkoziPostacsomagItem.SenderInstructionReturn = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReturnDay = "";
                        nemzetkoziPostacsomagItem.SenderInstructionRedirect = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReturnImmediately = "";
                        nemzetkoziPostacsomagItem.SenderInstructionTreatAsAbandoned = "X";
                        nemzetkoziPostacsomagItem.SenderInstructionReBySurface = "";
                        nemzetkoziPostacsomagItem.SenderInstructionReByAir ="";
                    break;
                    default:
                        break;
                }

                // Address labels are shifted down by 40 units on the page.
                if(nemzetkoziPostacsomagItem.IsCimirat)
                {
                    // The offset is applied only to address labels. A customs declaration leaves
                    // NeedEltolas and Y unchanged.
                    nemzetkoziPostacsomagItem.NeedEltolas = true;
                    nemzetkoziPostacsomagItem.Y = 40;
                }

            }
        }

        #endregion
    }


}
