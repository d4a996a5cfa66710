/*
 * Turns resource keys into one object of localized validation texts and keeps it in a static
 * field. GetErrorMessages compares the culture name stamped on the cached object with
 * LocalizeDictionary.Instance.Culture.Name. On the first call, or after that name changes, it
 * fetches every text through Lokalizacio.Instance.GetUIString and builds a fresh ErrorMessages;
 * otherwise it hands back the object it already has. The static field is the only state and is
 * shared by all callers. No setup call is needed before first use, because a null cache is treated
 * like a culture change.
 */
using WPFLocalizeExtension.Engine;

using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Logic
{
	/// <summary>
	/// Supplies the validation messages as one object, cached for the current UI culture.
	/// </summary>
	public static class ErrorMessageProvider
	{
		/// <summary>
		/// Each field holds the text for the resource key used in GetErrorMessages. Most keys match
		/// the field name, but several do not (for example HibasPartnerAdat is read from
		/// "HIBASPARTNERADAT").
		/// </summary>
		public class ErrorMessages
		{
			/// <summary>
			/// The culture name the texts were loaded for; it is compared on every call to decide
			/// whether to reload.
			/// </summary>
			public string culture;

			/// <summary>
			/// Every text is a public, writable field on one object that all callers share. A value
			/// one caller assigns is seen by every other caller until the next culture change
			/// replaces the whole object.
			/// </summary>
			public string PartnerKodNemEgyedi;

			public string PartnerKodMaximum64KarakterLehet;

			public string PartnerNevenekMegadasaKotelezo;

			public string PartnerNevMinimum3KarakterLehet;

			public string PartnerNevMaximum120KarakterLehet;

			public string PartnerSzervezetNevMaximum120KarakterLehet;

			/// <summary>
			/// The number in a name such as this one is only part of the identifier and of its key.
			/// This class checks no length; the field holds whatever text the key returns.
			/// </summary>
			public string AzEmailCimMaximum128Lehet;

			/// <summary>
			/// The order of declaration does not matter when loading, since GetErrorMessages sets
			/// each field by name in its own order. For example, HibasTelefonszam is declared
			/// before NemMegfeleloEmailCim but assigned after it.
			/// </summary>
			public string HibasTelefonszam;

			public string HibasFaxSzam;

			public string NemMegfeleloEmailCim;

			/// <summary>
			/// This field and the next are read from keys spelled exactly like their names,
			/// including the capital A in MAximum. The resource entries must use that same spelling
			/// for the lookup to match.
			/// </summary>
			public string AzUgyfeladat1MAximum40KaraketerLehet;

			public string AzUgyfeladat2MAximum40KaraketerLehet;

			public string AzUgyfeladatNemTartalmazhatSpecialisKaraktereket;

			public string AzOrszagMegadasaKotelezo;

			public string AzIranyitoszamNincsMegadva;

			public string AzIranyitoszamMaximum10KarakterLehet;

			public string BelfoldiIranyitoszamHossza4KaraketerLegyen;

			public string ATelepulesNincsMegadva;

			public string CimMegadasaKotelezo;

			public string CimMinimum2KarakterLegyen;

			public string CimMaximum64KarakterLehet;

			public string ATelepulesMinimum2KaraketerLegyen;

			public string ATelepulesMaximum64KarakterLehet;

			public string AKozteruletNevNincsMegadva;

			public string KozteruletNevMaximum80KarakterLehet;

			public string AKozteruletJellegMegadasaKotelezo;

			public string AKozteruletJellegMaximumHossza80KarakterLehet;

			public string HazszamMegadasaKotelezo;
			
			public string KuldemenyTipusNemMegfelelo;
			
			public string AValutanemMegadasaKotelezo;

			public string AVamertekMegadasaKotelezo;

			public string AVamertekNemMegfelelo;

			public string VamertekRogziteseNemEngedelyezett;

			public string VamadatokRogziteseNemEngedelyezett;

			public string DokumentumokRogziteseNemEngedelyezett;

			public string MinimumEgyVamadatRogziteseKotelezo;

			public string ARogzitettVamadatokErtekeNemEgyenloAMegadottVamertek;

			public string ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre;

			public string KuldemenyKategoriaMegadasaKotelezo;

			public string KuldemenyKategoriaMagyarazatMegadasaKotelezo;

			public string KuldemenyKategoriaMagyarazatMaximum45KarakterLehet;

			/// <summary>
			/// For these long names, the key literal in GetErrorMessages repeats the whole field
			/// name. Renaming the field leaves that string literal unchanged, so the lookup still
			/// finds the same entry. Changing the literal instead needs a resource entry under the
			/// new key.
			/// </summary>
			public string KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamanakMegadasaKotelezo;

			public string KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamaNemMegfelelo;

			public string KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzama1Es99KozeKellHogyEssen;

			public string KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimMegadasaKotelezo;

			public string KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimHosszaMaximum45KarekterLehet;

			public string KezbesithetetlensegRendelkezesMegadasaKotelezo;

			public string KezbesithetetlensegRendelkezesSzallitasiModNemMegfelelo;

			public string HazszamMaximum30KarakterLehet;

			public string CimadatMegjegyzesMaximum50KarakterLehet;

			/// <summary>
			/// This field and the two after it are declared late but assigned in GetErrorMessages
			/// just after AzOrszagMegadasaKotelezo. Only a matching assignment in that initializer,
			/// not a field's position here, decides whether it receives a text.
			/// </summary>
			public string AzOrszagKodNemMegfelelo;

			public string AFeladonakMagyarorszagiCimmelKellRendelkeznie;

			public string ACimzettnekNemMagyarorszagiCimmelKellRendelkeznie;
			/// <summary>
			/// Loaded from the resource key "HIBASPARTNERADAT".
			/// </summary>
			public string HibasPartnerAdat;

			/// <summary>
			/// These three follow the usual pattern: each key literal is the field name itself.
			/// </summary>
			public string ExportEngedelySzamaMaximum10KarakterLehet;

			public string AVamertekHosszaMaximum9KarakterLehet;

			public string ArufizetestARendszerNemKezeli;

			/// <summary>
			/// Unlike the names around it, this field is written in capitals with underscores.
			/// GetErrorMessages uses that same text unchanged as its key, so the resource entry
			/// must carry the underscores too.
			/// </summary>
			public string HIBAS_ORZESI_IDO_40000;

			/// <summary>
			/// Loaded from the resource key "IMPFELDHIBA".
			/// </summary>
			public string HibaTortentAzImportFeldolgozasaKozben;

			/// <summary>
			/// Loaded from the resource key "IMPSZERKHIANY".
			/// </summary>
			public string NemTalalhatoAzAllomanySzerkezetMentes;

			/// <summary>
			/// Loaded from the resource key "IMPCSAKEGESZLEHET".
			/// </summary>
			public string AzAdottMezokCsakEgeszSzamotTartalmazhatnak;

			/// <summary>
			/// Loaded from the resource key "IMPCSAKEGESZLEHETTOMEGUTVENY".
			/// </summary>
			public string AzAdottMezokCsakEgeszSzamotTartalmazhatnakTomegUtvEny;

			/// <summary>
			/// Loaded from the resource key "IMPCSAKHAROMTIZEDESLEHET".
			/// </summary>
			public string AMezoMaxHaromTizedesjegyetTartalmazhat;

			/// <summary>
			/// Sits among the import texts that are read from short uppercase keys, but is itself
			/// read with its field name as the key. Its resource entry therefore follows the
			/// long-name pattern.
			/// </summary>
			public string AzVamertekMezoCsakEgeszSzamotTartalmazhat;

			/// <summary>
			/// Loaded from the resource key "ERROR".
			/// </summary>
			public string Error;

			/// <summary>
			/// Loaded from the resource key "HIBASCIMADAT".
			/// </summary>
			public string HibasCimadat;

			/// <summary>
			/// Loaded from the resource key "HIBASDOKUMENTUMADAT".
			/// </summary>
			public string HibasDokumentumAdat;
		}

		/// <summary>
		/// Holds the only cached set; a change of culture replaces it as a whole.
		/// </summary>
		private static ErrorMessages _errorMessages;

		/// <summary>
		/// Callers should fetch messages through this method each time instead of keeping the
		/// returned object, because it is replaced whenever the culture changes.
		/// </summary>
		public static ErrorMessages GetErrorMessages()
		{
			 // All texts are reloaded when the culture changes, so a language switch at runtime
			 // takes effect on the next call. The check and the assignment are not locked.
			 if ((_errorMessages == null) || (_errorMessages.culture != LocalizeDictionary.Instance.Culture.Name))
			 {
				 // A field left out of this initializer stays null. If a field is added to
				 // ErrorMessages, it also has to be set here.
				 _errorMessages = new ErrorMessages
				 {
					 culture = LocalizeDictionary.Instance.Culture.Name,
					 PartnerKodNemEgyedi = Lokalizacio.Instance.GetUIString("PartnerKodNemEgyedi"),
					 PartnerKodMaximum64KarakterLehet = Lokalizacio.Instance.GetUIString("PartnerKodMaximum64KarakterLehet"),
					 PartnerNevenekMegadasaKotelezo = Lokalizacio.Instance.GetUIString("PartnerNevenekMegadasaKotelezo"),
					 PartnerNevMinimum3KarakterLehet = Lokalizacio.Instance.GetUIString("PartnerNevMinimum3KarakterLehet"),
					 PartnerNevMaximum120KarakterLehet = Lokalizacio.Instance.GetUIString("PartnerNevMaximum120KarakterLehet"),
					 PartnerSzervezetNevMaximum120KarakterLehet = Lokalizacio.Instance.GetUIString("PartnerSzervezetNevMaximum120KarakterLehet"),
					 AzEmailCimMaximum128Lehet = Lokalizacio.Instance.GetUIString("AzEmailCimMaximum128Lehet"),
					 NemMegfeleloEmailCim = Lokalizacio.Instance.GetUIString("NemMegfeleloEmailCim"),
					 HibasTelefonszam = Lokalizacio.Instance.GetUIString("HibasTelefonszam"),
					 HibasFaxSzam = Lokalizacio.Instance.GetUIString("HibasFaxSzam"),
					 AzUgyfeladat1MAximum40KaraketerLehet = Lokalizacio.Instance.GetUIString("AzUgyfeladat1MAximum40KaraketerLehet"),
					 AzUgyfeladat2MAximum40KaraketerLehet = Lokalizacio.Instance.GetUIString("AzUgyfeladat2MAximum40KaraketerLehet"),
					 AzUgyfeladatNemTartalmazhatSpecialisKaraktereket = Lokalizacio.Instance.GetUIString("AzUgyfeladatNemTartalmazhatSpecialisKaraktereket"),
					 AzOrszagMegadasaKotelezo = Lokalizacio.Instance.GetUIString("AzOrszagMegadasaKotelezo"),
					 AzOrszagKodNemMegfelelo = Lokalizacio.Instance.GetUIString("AzOrszagKodNemMegfelelo"),
					 AFeladonakMagyarorszagiCimmelKellRendelkeznie = Lokalizacio.Instance.GetUIString("AFeladonakMagyarorszagiCimmelKellRendelkeznie"),
					 ACimzettnekNemMagyarorszagiCimmelKellRendelkeznie = Lokalizacio.Instance.GetUIString("ACimzettnekNemMagyarorszagiCimmelKellRendelkeznie"),
					 AzIranyitoszamNincsMegadva = Lokalizacio.Instance.GetUIString("AzIranyitoszamNincsMegadva"),
					 AzIranyitoszamMaximum10KarakterLehet = Lokalizacio.Instance.GetUIString("AzIranyitoszamMaximum10KarakterLehet"),
					 BelfoldiIranyitoszamHossza4KaraketerLegyen = Lokalizacio.Instance.GetUIString("BelfoldiIranyitoszamHossza4KaraketerLegyen"),
					 ATelepulesNincsMegadva = Lokalizacio.Instance.GetUIString("ATelepulesNincsMegadva"),
					 ATelepulesMinimum2KaraketerLegyen = Lokalizacio.Instance.GetUIString("ATelepulesMinimum2KaraketerLegyen"),
					 ATelepulesMaximum64KarakterLehet = Lokalizacio.Instance.GetUIString("ATelepulesMaximum64KarakterLehet"),
					 CimMegadasaKotelezo = Lokalizacio.Instance.GetUIString("CimMegadasaKotelezo"),
					 CimMinimum2KarakterLegyen = Lokalizacio.Instance.GetUIString("CimMinimum2KarakterLegyen"),
					 CimMaximum64KarakterLehet = Lokalizacio.Instance.GetUIString("CimMaximum64KarakterLehet"),
					 AKozteruletNevNincsMegadva = Lokalizacio.Instance.GetUIString("AKozteruletNevNincsMegadva"),
					 KozteruletNevMaximum80KarakterLehet = Lokalizacio.Instance.GetUIString("KozteruletNevMaximum80KarakterLehet"),
					 AKozteruletJellegMegadasaKotelezo = Lokalizacio.Instance.GetUIString("AKozteruletJellegMegadasaKotelezo"),
					 AKozteruletJellegMaximumHossza80KarakterLehet = Lokalizacio.Instance.GetUIString("AKozteruletJellegMaximumHossza80KarakterLehet"),
					 HazszamMegadasaKotelezo = Lokalizacio.Instance.GetUIString("HazszamMegadasaKotelezo"),
					 HazszamMaximum30KarakterLehet = Lokalizacio.Instance.GetUIString("HazszamMaximum30KarakterLehet"),
					 CimadatMegjegyzesMaximum50KarakterLehet = Lokalizacio.Instance.GetUIString("CimadatMegjegyzesMaximum50KarakterLehet"),
					 KuldemenyTipusNemMegfelelo = Lokalizacio.Instance.GetUIString("KuldemenyTipusNemMegfelelo"),
					 AValutanemMegadasaKotelezo = Lokalizacio.Instance.GetUIString("AValutanemMegadasaKotelezo"),
					 AVamertekMegadasaKotelezo = Lokalizacio.Instance.GetUIString("AVamertekMegadasaKotelezo"),
					 AVamertekNemMegfelelo = Lokalizacio.Instance.GetUIString("AVamertekNemMegfelelo"),
					 VamertekRogziteseNemEngedelyezett = Lokalizacio.Instance.GetUIString("VamertekRogziteseNemEngedelyezett"),
					 MinimumEgyVamadatRogziteseKotelezo = Lokalizacio.Instance.GetUIString("MinimumEgyVamadatRogziteseKotelezo"),
					 ARogzitettVamadatokErtekeNemEgyenloAMegadottVamertek = Lokalizacio.Instance.GetUIString("ARogzitettVamadatokErtekeNemEgyenloAMegadottVamertek"),
					 ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre = Lokalizacio.Instance.GetUIString("ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre"),
					 VamadatokRogziteseNemEngedelyezett = Lokalizacio.Instance.GetUIString("VamadatokRogziteseNemEngedelyezett"),
					 DokumentumokRogziteseNemEngedelyezett = Lokalizacio.Instance.GetUIString("DokumentumokRogziteseNemEngedelyezett"),
					 KuldemenyKategoriaMegadasaKotelezo = Lokalizacio.Instance.GetUIString("KuldemenyKategoriaMegadasaKotelezo"),
					 KuldemenyKategoriaMagyarazatMegadasaKotelezo = Lokalizacio.Instance.GetUIString("KuldemenyKategoriaMagyarazatMegadasaKotelezo"),
					 KuldemenyKategoriaMagyarazatMaximum45KarakterLehet = Lokalizacio.Instance.GetUIString("KuldemenyKategoriaMagyarazatMaximum45KarakterLehet"),
					 KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamanakMegadasaKotelezo = Lokalizacio.Instance.GetUIString("KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamanakMegadasaKotelezo"),
					 KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamaNemMegfelelo = Lokalizacio.Instance.GetUIString("KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzamaNemMegfelelo"),
					 KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzama1Es99KozeKellHogyEssen = Lokalizacio.Instance.GetUIString("KezbesithetetlensegRendelkezesKuldjekVisszaAFeladonakXNapUtanAnapokSzama1Es99KozeKellHogyEssen"),
					 KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimMegadasaKotelezo = Lokalizacio.Instance.GetUIString("KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimMegadasaKotelezo"),
					 KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimHosszaMaximum45KarekterLehet = Lokalizacio.Instance.GetUIString("KezbesithetetlensegRendelkezesKuldjekACimzettnekAzAlabbiCimreACimHosszaMaximum45KarekterLehet"),
					 KezbesithetetlensegRendelkezesMegadasaKotelezo = Lokalizacio.Instance.GetUIString("KezbesithetetlensegRendelkezesMegadasaKotelezo"),
					 KezbesithetetlensegRendelkezesSzallitasiModNemMegfelelo = Lokalizacio.Instance.GetUIString("KezbesithetetlensegRendelkezesSzallitasiModNemMegfelelo"),
					 ExportEngedelySzamaMaximum10KarakterLehet = Lokalizacio.Instance.GetUIString("ExportEngedelySzamaMaximum10KarakterLehet"),
					 AVamertekHosszaMaximum9KarakterLehet = Lokalizacio.Instance.GetUIString("AVamertekHosszaMaximum9KarakterLehet"),
					 ArufizetestARendszerNemKezeli = Lokalizacio.Instance.GetUIString("ArufizetestARendszerNemKezeli"),
					 HIBAS_ORZESI_IDO_40000 = Lokalizacio.Instance.GetUIString("HIBAS_ORZESI_IDO_40000"),
					 HibasPartnerAdat = Lokalizacio.Instance.GetUIString("HIBASPARTNERADAT"),
					 HibaTortentAzImportFeldolgozasaKozben = Lokalizacio.Instance.GetUIString("IMPFELDHIBA"),
					 NemTalalhatoAzAllomanySzerkezetMentes = Lokalizacio.Instance.GetUIString("IMPSZERKHIANY"),
					 AzAdottMezokCsakEgeszSzamotTartalmazhatnak = Lokalizacio.Instance.GetUIString("IMPCSAKEGESZLEHET"),
					 AzAdottMezokCsakEgeszSzamotTartalmazhatnakTomegUtvEny = Lokalizacio.Instance.GetUIString("IMPCSAKEGESZLEHETTOMEGUTVENY"),
					 AMezoMaxHaromTizedesjegyetTartalmazhat = Lokalizacio.Instance.GetUIString("IMPCSAKHAROMTIZEDESLEHET"),
					 AzVamertekMezoCsakEgeszSzamotTartalmazhat = Lokalizacio.Instance.GetUIString("AzVamertekMezoCsakEgeszSzamotTartalmazhat"),
					 Error = Lokalizacio.Instance.GetUIString("ERROR"),
					 HibasCimadat = Lokalizacio.Instance.GetUIString("HIBASCIMADAT"),
					 HibasDokumentumAdat = Lokalizacio.Instance.GetUIString("HIBASDOKUMENTUMADAT")
				 };
			 }

			 // While the culture name stays the same, this is the object an earlier call built, so
			 // every caller gets the same instance. A reference kept across a culture change keeps
			 // its old-language texts, because the rebuild assigns a new object and leaves the old
			 // one as it was. The field is read again here rather than taken from a local
			 // variable. With two threads calling right after a culture change, each may build an
			 // object, and each returns whichever one the field holds when it reaches this line.
			 return _errorMessages;
		}
	}
}
