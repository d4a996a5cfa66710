/*
 * Holds one row of an international-partner import as a WPF DependencyObject, so each column can
 * be bound and edited in the UI. FromPOCO builds a row from the import POCO and turns the POCO's
 * error keys into localized messages. After a recheck, CopyErrorsFromPoco refreshes only the
 * status and those messages. GetPOCO sends the edited data back as a POCO and GetCopy clones the
 * data fields. Partner and Cimadat split a row into a new partner entity and a new address entity.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model.Nemzetkozi;
using System.Collections.Generic;
using System.Windows;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
    public class NemzetkoziPartnerImportItem : DependencyObject
    {
        /// <summary>
        /// The status string drives Hibas, and only the exact value "OK" counts as error-free.
        /// </summary>
        public static readonly DependencyProperty ImportStatuszProperty = DependencyProperty.Register("ImportStatusz", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string ImportStatusz
        {
            get { return (string)GetValue(ImportStatuszProperty); }
            set { SetValue(ImportStatuszProperty, value); }
        }

        /// <summary>
        /// True for any status other than "OK", including null before any status is set. It is a
        /// plain property computed from ImportStatusz rather than a registered dependency property,
        /// so it raises no change notification of its own.
        /// </summary>
        public bool Hibas
        {
            get { return ImportStatusz != "OK"; }
        }

        /// <summary>
        /// The row number within the import. It is registered without metadata, so an unset value
        /// reads as the int default, 0.
        /// </summary>
        public static readonly DependencyProperty SorszamProperty = DependencyProperty.Register("Sorszam", typeof(int), typeof(NemzetkoziPartnerImportItem));

        public int Sorszam
        {
            get { return (int)GetValue(SorszamProperty); }
            set { SetValue(SorszamProperty, value); }
        }

        public static readonly DependencyProperty PartnerNevProperty = DependencyProperty.Register("PartnerNev", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string PartnerNev
        {
            get { return (string)GetValue(PartnerNevProperty); }
            set { SetValue(PartnerNevProperty, value); }
        }

        public static readonly DependencyProperty SzervezetNevProperty = DependencyProperty.Register("SzervezetNev", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string SzervezetNev
        {
            get { return (string)GetValue(SzervezetNevProperty); }
            set { SetValue(SzervezetNevProperty, value); }
        }

        public static readonly DependencyProperty KezbesitesiModProperty = DependencyProperty.Register("KezbesitesiMod", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string KezbesitesiMod
        {
            get { return (string)GetValue(KezbesitesiModProperty); }
            set { SetValue(KezbesitesiModProperty, value); }
        }

        public static readonly DependencyProperty OrszagKodProperty = DependencyProperty.Register("OrszagKod", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string OrszagKod
        {
            get { return (string)GetValue(OrszagKodProperty); }
            set { SetValue(OrszagKodProperty, value); }
        }

        public static readonly DependencyProperty TelepulesProperty = DependencyProperty.Register("Telepules", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string Telepules
        {
            get { return (string)GetValue(TelepulesProperty); }
            set { SetValue(TelepulesProperty, value); }
        }

        public static readonly DependencyProperty CimProperty = DependencyProperty.Register("Cim", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string Cim
        {
            get { return (string)GetValue(CimProperty); }
            set { SetValue(CimProperty, value); }
        }

        public static readonly DependencyProperty IranyitoszamProperty = DependencyProperty.Register("Iranyitoszam", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string Iranyitoszam
        {
            get { return (string)GetValue(IranyitoszamProperty); }
            set { SetValue(IranyitoszamProperty, value); }
        }

        public static readonly DependencyProperty TelefonszamProperty = DependencyProperty.Register("Telefonszam", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string Telefonszam
        {
            get { return (string)GetValue(TelefonszamProperty); }
            set { SetValue(TelefonszamProperty, value); }
        }

        public static readonly DependencyProperty FaxProperty = DependencyProperty.Register("Fax", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string Fax
        {
            get { return (string)GetValue(FaxProperty); }
            set { SetValue(FaxProperty, value); }
        }

        public static readonly DependencyProperty EmailProperty = DependencyProperty.Register("Email", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string Email
        {
            get { return (string)GetValue(EmailProperty); }
            set { SetValue(EmailProperty, value); }
        }

        public static readonly DependencyProperty Ugyfeladat1Property = DependencyProperty.Register("Ugyfeladat1", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string Ugyfeladat1
        {
            get { return (string)GetValue(Ugyfeladat1Property); }
            set { SetValue(Ugyfeladat1Property, value); }
        }

        public static readonly DependencyProperty Ugyfeladat2Property = DependencyProperty.Register("Ugyfeladat2", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string Ugyfeladat2
        {
            get { return (string)GetValue(Ugyfeladat2Property); }
            set { SetValue(Ugyfeladat2Property, value); }
        }
        public static readonly DependencyProperty PartnerkodProperty = DependencyProperty.Register("Partnerkod", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string Partnerkod
        {
            get { return (string)GetValue(PartnerkodProperty); }
            set { SetValue(PartnerkodProperty, value); }
        }

        public static readonly DependencyProperty MegjegyzesProperty = DependencyProperty.Register("Megjegyzes", typeof(string), typeof(NemzetkoziPartnerImportItem));

        public string Megjegyzes
        {
            get { return (string)GetValue(MegjegyzesProperty); }
            set { SetValue(MegjegyzesProperty, value); }
        }

        /// <summary>
        /// Holds localized messages, not the error keys that the POCO carries. FromPOCO and
        /// CopyErrorsFromPoco each assign a new list instead of clearing the old one.
        /// </summary>
        public static readonly DependencyProperty ImportErrorsProperty = DependencyProperty.Register("ImportErrors", typeof(List<string>), typeof(NemzetkoziPartnerImportItem));

        public List<string> ImportErrors
        {
            get { return (List<string>)GetValue(ImportErrorsProperty); }
            set { SetValue(ImportErrorsProperty, value); }
        }

        /// <summary>
        /// Kept only on the UI row. GetPOCO, FromPOCO and GetCopy do not carry it, so a copy or a
        /// round trip through a POCO leaves it false.
        /// </summary>
        public static readonly DependencyProperty ModositottTetelProperty = DependencyProperty.Register("ModositottTetel", typeof(bool), typeof(NemzetkoziPartnerImportItem));

        public bool ModositottTetel
        {
            get { return (bool)GetValue(ModositottTetelProperty); }
            set { SetValue(ModositottTetelProperty, value); }
        }

        /// <summary>
        /// Copies the fifteen data fields into a new POCO. ImportStatusz, ImportErrors and
        /// ModositottTetel are not copied, so the POCO carries the edited data only.
        /// </summary>
        public NemzetkoziPartnerImportItemPOCO GetPOCO()
        {
            return new NemzetkoziPartnerImportItemPOCO()
            {
                Sorszam = Sorszam,
                PartnerNev = PartnerNev,
                SzervezetNev = SzervezetNev,
                OrszagKod = OrszagKod,
                Iranyitoszam = Iranyitoszam,
                Telepules = Telepules,
                Cim = Cim,
                KezbesitesiMod = KezbesitesiMod,
                Telefonszam = Telefonszam,
                Email = Email,
                Fax = Fax,
                Ugyfeladat1 = Ugyfeladat1,
                Ugyfeladat2 = Ugyfeladat2,
                Partnerkod = Partnerkod,
                Megjegyzes = Megjegyzes
            };
        }

        /// <summary>
        /// Builds a row from a POCO, copying the data fields and the status. Every error key is
        /// translated through Lokalizacio.Instance.GetUIString in the POCO's order, so two keys
        /// give two messages in that same order. Neither poco nor its ImportErrorKeys may be null,
        /// because both are dereferenced here.
        /// </summary>
        public static NemzetkoziPartnerImportItem FromPOCO(NemzetkoziPartnerImportItemPOCO poco)
        {
            var pii = new NemzetkoziPartnerImportItem()
            {
                Sorszam = poco.Sorszam,
                PartnerNev = poco.PartnerNev,
                SzervezetNev = poco.SzervezetNev,
                OrszagKod = poco.OrszagKod,
                Iranyitoszam = poco.Iranyitoszam,
                Telepules = poco.Telepules,
                Cim = poco.Cim,
                KezbesitesiMod = poco.KezbesitesiMod,
                Telefonszam = poco.Telefonszam,
                Fax = poco.Fax,
                Email = poco.Email,
                Ugyfeladat1 = poco.Ugyfeladat1,
                Ugyfeladat2 = poco.Ugyfeladat2,
                Partnerkod = poco.Partnerkod,
                Megjegyzes = poco.Megjegyzes,
                ImportStatusz = poco.ImportStatusz,
                ImportErrors = new List<string>(poco.ImportErrorKeys.Count)
            };
            // The list is pre-sized to the key count in the initializer and filled here, because
            // an object initializer cannot loop.
            foreach (var key in poco.ImportErrorKeys)
            {
                pii.ImportErrors.Add(Lokalizacio.Instance.GetUIString(key));
            }
            return pii;
        }

        /// <summary>
        /// Refreshes only the status and the messages from a POCO, and leaves the data fields on
        /// this row as they are. A new list is assigned, so any code still holding the old list
        /// keeps the old messages, while a binding on ImportErrors receives the new list through
        /// SetValue.
        /// </summary>
        public void CopyErrorsFromPoco(NemzetkoziPartnerImportItemPOCO poco)
        {
            ImportStatusz = poco.ImportStatusz;
            ImportErrors = new List<string>(poco.ImportErrorKeys.Count);
            foreach (var key in poco.ImportErrorKeys)
            {
                ImportErrors.Add(Lokalizacio.Instance.GetUIString(key));
            }
        }

        /// <summary>
        /// Clones the data fields into a new row. Status, errors and ModositottTetel start unset,
        /// so Hibas is true on the copy until a status is assigned.
        /// </summary>
        public NemzetkoziPartnerImportItem GetCopy()
        {
            return new NemzetkoziPartnerImportItem()
            {
                Sorszam = Sorszam,
                PartnerNev = PartnerNev,
                SzervezetNev = SzervezetNev,
                OrszagKod = OrszagKod,
                Iranyitoszam = Iranyitoszam,
                Telepules = Telepules,
                Cim = Cim,
                KezbesitesiMod = KezbesitesiMod,
                Telefonszam = Telefonszam,
                Fax = Fax,
                Email = Email,
                Ugyfeladat1 = Ugyfeladat1,
                Ugyfeladat2 = Ugyfeladat2,
                Partnerkod = Partnerkod,
                Megjegyzes = Megjegyzes
            };
        }

        /// <summary>
        /// Maps the row to a new partner entity with Id 0, turning PartnerNev into Nev. The address
        /// fields and Megjegyzes are left out here and go to Cimadat instead.
        /// </summary>
        public NemzetkoziPartnerEntity Partner()
        {
            return new NemzetkoziPartnerEntity()
            {
                Id = 0,
                Sorszam = this.Sorszam,
                Nev = this.PartnerNev,
                SzervezetNev = this.SzervezetNev,
                Telefonszam = this.Telefonszam,
                Fax = this.Fax,
                Email = this.Email,
                Ugyfeladat1 = this.Ugyfeladat1,
                Ugyfeladat2 = this.Ugyfeladat2,
                PartnerKod = this.Partnerkod
            };
        }

        /// <summary>
        /// Maps the address part of the row, including Megjegyzes and KezbesitesiMod, to a new
        /// address entity with Id 0; Iranyitoszam becomes Irsz.
        /// </summary>
        public NemzetkoziCimekEntity Cimadat()
        {
            return new NemzetkoziCimekEntity() { Id = 0, OrszagKod = this.OrszagKod, Irsz = this.Iranyitoszam, Telepules = this.Telepules, Cim = this.Cim, Megjegyzes = this.Megjegyzes, KezbesitesiMod = this.KezbesitesiMod };
        }
    }
}
