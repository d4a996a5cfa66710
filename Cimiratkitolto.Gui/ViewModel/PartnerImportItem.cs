/*
 * Holds one row of partner and address data for an import, with every field stored as a WPF
 * dependency property so the UI can bind to it. Rows are converted to and from
 * PartnerImportItemPOCO. GetPOCO sends out the editable fields. FromPOCO builds a row from a POCO,
 * including its status and localized error texts, and CopyErrorsFromPoco later writes only the
 * status and errors back onto an existing row. GetCopy duplicates the editable fields, while
 * Partner and Cimadat split a row into a partner entity and an address entity.
 */
using System.Collections.Generic;
using System.Windows;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;


namespace Cimiratkitolto.Gui.ViewModel
{

    /// <summary>
    /// Új partnerek importálásánál a szükséges partner- és címadatok
    /// </summary>
    public class PartnerImportItem : DependencyObject
    {
        /// <summary>
        /// Az importálás státusza.
        /// </summary>
        public static readonly DependencyProperty ImportStatuszProperty =
            DependencyProperty.Register("ImportStatusz", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Az importálás státusza.
        /// </summary>
        public string ImportStatusz
        {
            // The wrapper only forwards to GetValue/SetValue, and the same pattern is used for
            // every property below; WPF bindings read and write the dependency property directly,
            // skipping this wrapper, so extra logic placed here would not run for bound edits.
            get => (string)GetValue(ImportStatuszProperty);
            set => SetValue(ImportStatuszProperty, value);
        }

        /// <summary>
        /// Igaz, ha az importálás státusza nem OK.
        /// </summary>
        public bool Hibas
        {
            get
            {
                // Computed on each read from ImportStatusz with an ordinal string comparison. The
                // status is registered without a default value, so it starts as null, and a null
                // status also counts as faulty; only the exact text "OK" gives false.
                return ImportStatusz != "OK";
            }
        }

        /// <summary>
        /// Like every registration here, this has no metadata, so the value starts at the type
        /// default (0 for this int). The registered name must stay equal to the property name,
        /// because bindings resolve the dependency property by that name.
        /// </summary>
        public static readonly DependencyProperty SorszamProperty =
            DependencyProperty.Register("Sorszam", typeof(int), typeof(PartnerImportItem));
        /// <summary>
        /// Sorszám az importálandó listán belül.
        /// </summary>
        public int Sorszam
        {
            get => (int)GetValue(SorszamProperty);
            set => SetValue(SorszamProperty, value);
        }

        public static readonly DependencyProperty PartnerkodProperty =
            DependencyProperty.Register("Partnerkod", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Partner kulcs. Kitöltése nem kötelező.
        /// </summary>
        public string Partnerkod
        {
            get => (string)GetValue(PartnerkodProperty);
            set => SetValue(PartnerkodProperty, value);
        }

        public static readonly DependencyProperty PartnerNevProperty = 
            DependencyProperty.Register("PartnerNev", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Partner neve. Kitöltése NEM kötelező.
        /// </summary>
        public string PartnerNev
        {
            get => (string)GetValue(PartnerNevProperty);
            set => SetValue(PartnerNevProperty, value);
        }

        public static readonly DependencyProperty TelefonszamProperty =
            DependencyProperty.Register("Telefonszam", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Partner ELSŐ (ügyfélfeladati) telefonszáma. Kitöltése nem kötelező.
        /// </summary>
        public string Telefonszam
        {
            get => (string)GetValue(TelefonszamProperty);
            set => SetValue(TelefonszamProperty, value);
        }

        public static readonly DependencyProperty EmailProperty = 
            DependencyProperty.Register("Email", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Partner ELSŐ (ügyfélfeladati) email címe. Kitöltése nem kötelező.
        /// </summary>
        public string Email
        {
            get => (string)GetValue(EmailProperty);
            set => SetValue(EmailProperty, value);
        }

        public static readonly DependencyProperty Ugyfeladat1Property = 
            DependencyProperty.Register("Ugyfeladat1", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Partner ELSŐ (ügyfélfeladati) kapcsolattartója. Kitöltése nem kötelező.
        /// </summary>
        public string Ugyfeladat1
        {
            get => (string)GetValue(Ugyfeladat1Property);
            set => SetValue(Ugyfeladat1Property, value);
        }

        public static readonly DependencyProperty Ugyfeladat2Property = 
            DependencyProperty.Register("Ugyfeladat2", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Partner MÁSODIK (ügyfélfeladati) kapcsolattartója. Kitöltése nem kötelező.
        /// </summary>
        public string Ugyfeladat2
        {
            get => (string)GetValue(Ugyfeladat2Property);
            set => SetValue(Ugyfeladat2Property, value);
        }

        public static readonly DependencyProperty KezbesitesiModProperty = 
            DependencyProperty.Register("KezbesitesiMod", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// A cím Kézbesítési módja. #IMPORT_KULCS #EXCEL_KULCS
        /// </summary>
        public string KezbesitesiMod
        {
            get => (string)GetValue(KezbesitesiModProperty);
            set => SetValue(KezbesitesiModProperty, value);
        }

        public static readonly DependencyProperty IranyitoszamProperty = 
            DependencyProperty.Register("Iranyitoszam", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Irányítószám
        /// </summary>
        public string Iranyitoszam
        {
            get => (string)GetValue(IranyitoszamProperty);
            set => SetValue(IranyitoszamProperty, value);
        }

        public static readonly DependencyProperty CimProperty = 
            DependencyProperty.Register("Cim", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Utca/házszám.
        /// </summary>
        public string Cim
        {
            get => (string)GetValue(CimProperty);
            set => SetValue(CimProperty, value);
        }

        public static readonly DependencyProperty TelepulesProperty = 
            DependencyProperty.Register("Telepules", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Település neve.  #IMPORT_KULCS #EXCEL_KULCS
        /// </summary>
        public string Telepules
        {
            get => (string)GetValue(TelepulesProperty);
            set => SetValue(TelepulesProperty, value);
        }

        public static readonly DependencyProperty KozteruletNevProperty = 
            DependencyProperty.Register("KozteruletNev", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// A címzett utca neve. #IMPORT_KULCS #EXCEL_KULCS
        /// </summary>
        public string KozteruletNev
        {
            get => (string)GetValue(KozteruletNevProperty);
            set => SetValue(KozteruletNevProperty, value);
        }

        public static readonly DependencyProperty KozteruletJellegProperty = 
            DependencyProperty.Register("KozteruletJelleg", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// A címzett utca jellege. #IMPORT_KULCS #EXCEL_KULCS
        /// </summary>
        public string KozteruletJelleg
        {
            get => (string)GetValue(KozteruletJellegProperty);
            set => SetValue(KozteruletJellegProperty, value);
        }

        public static readonly DependencyProperty HazszamProperty = 
            DependencyProperty.Register("Hazszam", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// A címzett házszáma. #IMPORT_KULCS #EXCEL_KULCS
        /// </summary>
        public string Hazszam
        {
            get => (string)GetValue(HazszamProperty);
            set => SetValue(HazszamProperty, value);
        }

        public static readonly DependencyProperty MegjegyzesProperty = 
            DependencyProperty.Register("Megjegyzes", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// Saját megjegyzés, nem partnerhez / címhez kapcsolódó
        /// </summary>
        public string Megjegyzes
        {
            get => (string)GetValue(MegjegyzesProperty);
            set => SetValue(MegjegyzesProperty, value);
        }

        public static readonly DependencyProperty TelvoTiaProperty = 
            DependencyProperty.Register("TelvoTia", typeof(string), typeof(PartnerImportItem));
        /// <summary>
        /// A címzett telvotiaja. #IMPORT_KULCS #EXCEL_KULCS
        /// </summary>
        public string TelvoTia
        {
            get => (string)GetValue(TelvoTiaProperty);
            set => SetValue(TelvoTiaProperty, value);
        }

        /// <summary>
        /// No default list is registered, so ImportErrors is null on a fresh object and on copies
        /// from GetCopy. Only FromPOCO and CopyErrorsFromPoco assign it.
        /// </summary>
        public static readonly DependencyProperty ImportErrorsProperty = 
            DependencyProperty.Register("ImportErrors", typeof(List<string>), typeof(PartnerImportItem));
        /// <summary>
        /// Importálási esetleges hibák szöveges kigyűjtése
        /// </summary>
        public List<string> ImportErrors
        {
            get => (List<string>)GetValue(ImportErrorsProperty);
            set => SetValue(ImportErrorsProperty, value);
        }

        /// <summary>
        /// Defaults to false. None of the conversion or copy methods in this class read or set it,
        /// so it does not travel through a POCO round trip or GetCopy.
        /// </summary>
        public static readonly DependencyProperty ModositottTetelProperty =
            DependencyProperty.Register("ModositottTetel", typeof(bool), typeof(PartnerImportItem));
        /// <summary>
        /// Igaz, ha a tétel módosított.
        /// </summary>
        public bool ModositottTetel
        {
            get => (bool)GetValue(ModositottTetelProperty);
            set => SetValue(ModositottTetelProperty, value);
        }
        /// <summary>
        /// Copies the sixteen editable fields into a new POCO. ImportStatusz, ImportErrors and
        /// ModositottTetel are not passed on, so the POCO keeps whatever its own type gives those
        /// members.
        /// </summary>
        public PartnerImportItemPOCO GetPOCO()
        {
            PartnerImportItemPOCO result = new PartnerImportItemPOCO()
            {
                Sorszam = this.Sorszam,
                PartnerNev = this.PartnerNev,
                Email = this.Email,
                Telefonszam = this.Telefonszam,
                Ugyfeladat1 = this.Ugyfeladat1,
                Ugyfeladat2 = this.Ugyfeladat2,
                Partnerkod = this.Partnerkod,
                Iranyitoszam = this.Iranyitoszam,
                Telepules = this.Telepules,
                Cim = this.Cim,
                KozteruletNev = this.KozteruletNev,
                KozteruletJelleg = this.KozteruletJelleg,
                Hazszam = this.Hazszam,
                KezbesitesiMod = this.KezbesitesiMod,
                TelvoTia = this.TelvoTia,
                Megjegyzes = this.Megjegyzes
            };
            return result;
        }
        /// <summary>
        /// Fills the same sixteen fields plus ImportStatusz. The error list is sized to the number
        /// of error keys, which means poco and poco.ImportErrorKeys must not be null: Count is read
        /// inside the initializer.
        /// </summary>
        public static PartnerImportItem FromPOCO(PartnerImportItemPOCO poco)
        {
            PartnerImportItem result = new PartnerImportItem()
            {
                Sorszam = poco.Sorszam,
                PartnerNev = poco.PartnerNev,
                Email = poco.Email,
                Telefonszam = poco.Telefonszam,
                Ugyfeladat1 = poco.Ugyfeladat1,
                Ugyfeladat2 = poco.Ugyfeladat2,
                Partnerkod = poco.Partnerkod,
                Iranyitoszam = poco.Iranyitoszam,
                Telepules = poco.Telepules,
                Cim = poco.Cim,
                KozteruletNev = poco.KozteruletNev,
                KozteruletJelleg = poco.KozteruletJelleg,
                Hazszam = poco.Hazszam,
                KezbesitesiMod = poco.KezbesitesiMod,
                TelvoTia = poco.TelvoTia,
                Megjegyzes = poco.Megjegyzes,
                ImportStatusz = poco.ImportStatusz,
                ImportErrors = new List<string>(poco.ImportErrorKeys.Count)
            };

            // This runs after the initializer because the list must already be assigned. Each key
            // is turned into a UI text in the original order, and duplicate keys give duplicate
            // messages; for example, the keys ["A","B"] produce a two-item list holding the
            // localized texts for A and then B.
            foreach (string key in poco.ImportErrorKeys)
            {
                result.ImportErrors.Add(Lokalizacio.Instance.GetUIString(key));
            }

            return result;
        }

        /// <summary>
        /// Már nem importálásra váró tételből csak az importálás eredményeinek visszatöltéséhez
        /// </summary>
        /// <param name="poco"></param>
        public void CopyErrorsFromPoco(PartnerImportItemPOCO poco)
        {
            // Only the status and errors are overwritten; the partner and address fields of this
            // row are left as they are.
            ImportStatusz = poco.ImportStatusz;
            // A new list is assigned instead of clearing the old one, so SetValue gets a different
            // reference and bindings on ImportErrors see the change. The list is filled after
            // assignment, and the same non-null requirement on ImportErrorKeys applies here.
            ImportErrors = new List<string>(poco.ImportErrorKeys.Count);

            foreach (string key in poco.ImportErrorKeys)
            {
                ImportErrors.Add(Lokalizacio.Instance.GetUIString(key));
            }

        }

        /// <summary>
        /// Copies the sixteen editable fields but not ImportStatusz, ImportErrors or
        /// ModositottTetel. The copy therefore starts with a null status (so Hibas is true), null
        /// errors and ModositottTetel false. The string values are shared by reference, which is
        /// harmless because strings are immutable.
        /// </summary>
        public PartnerImportItem GetCopy()
        {
            PartnerImportItem result = new PartnerImportItem()
            {
                PartnerNev = this.PartnerNev,
                Email = this.Email,
                Telefonszam = this.Telefonszam,
                Ugyfeladat1 = this.Ugyfeladat1,
                Ugyfeladat2 = this.Ugyfeladat2,
                Partnerkod = this.Partnerkod,
                Iranyitoszam = this.Iranyitoszam,
                Telepules = this.Telepules,
                Cim = this.Cim,
                KozteruletNev = this.KozteruletNev,
                KozteruletJelleg = this.KozteruletJelleg,
                Hazszam = this.Hazszam,
                KezbesitesiMod = this.KezbesitesiMod,
                TelvoTia = this.TelvoTia,
                Megjegyzes = this.Megjegyzes,
                Sorszam = this.Sorszam
            };

            return result;
        }


        /// <summary>
        /// Maps only the partner-side fields: PartnerNev becomes Nev and Partnerkod becomes
        /// PartnerKod, Sorszam is carried over, and Id is set explicitly to 0. The address fields,
        /// Megjegyzes and TelvoTia are not included.
        /// </summary>
        public PartnerEntity Partner()
        {
            PartnerEntity result = new PartnerEntity()
            {
                Id = 0,
                Nev = this.PartnerNev,
                Email = this.Email,
                Telefonszam = this.Telefonszam,
                Ugyfeladat1 = this.Ugyfeladat1,
                Ugyfeladat2 = this.Ugyfeladat2,
                PartnerKod = this.Partnerkod,
                Sorszam = this.Sorszam
            };

            return result;
        }

        /// <summary>
        /// Maps only the address-side fields: Iranyitoszam becomes Irsz, KozteruletJelleg becomes
        /// Jelleg, and TelvoTia becomes Megnevezes, with Id set to 0. The Cim field (street and
        /// house number as one value) is not copied, so only the separate KozteruletNev,
        /// KozteruletJelleg and Hazszam parts reach the entity.
        /// </summary>
        public CimekEntity Cimadat()
        {
            CimekEntity result = new CimekEntity()
            {
                Id = 0,
                Irsz = this.Iranyitoszam,
                Telepules = this.Telepules,
                KozteruletNev = this.KozteruletNev,
                Jelleg = this.KozteruletJelleg,
                Hazszam = this.Hazszam,
                KezbesitesiMod = this.KezbesitesiMod,
                Megnevezes = this.TelvoTia,
                Megjegyzes = this.Megjegyzes
            };
             return result;
        }
    }
}
