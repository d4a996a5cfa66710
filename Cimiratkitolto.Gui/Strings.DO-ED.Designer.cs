namespace Cimiratkitolto.Gui {
    internal partial class Strings {

        internal static string DOKUMENTUMTIPUS_PROFORMASZAMLA {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_PROFORMASZAMLA", resourceCulture);
            }
        }

        internal static string DOKUMENTUMTIPUS_SZAMLA {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_SZAMLA", resourceCulture);
            }
        }

        internal static string DOKUMENTUMTIPUS_SZARMAZASITANUSITVANY {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_SZARMAZASITANUSITVANY", resourceCulture);
            }
        }

        internal static string DOKUMENTUMTIPUS_SZEMELYIIGAZOLVANY {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_SZEMELYIIGAZOLVANY", resourceCulture);
            }
        }

        internal static string DOKUMENTUMTIPUS_TANUSITVANY {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_TANUSITVANY", resourceCulture);
            }
        }

        internal static string DOKUMENTUMTIPUS_UPUCP {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_UPUCP", resourceCulture);
            }
        }

        internal static string DOKUMENTUMTIPUS_UPUNC {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_UPUNC", resourceCulture);
            }
        }

        internal static string DOKUMENTUMTIPUS_UTLEVEL {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_UTLEVEL", resourceCulture);
            }
        }

        internal static string DOKUMENTUMTIPUS_VEZETOIENGEDELY {
            get {
                return ResourceManager.GetString("DOKUMENTUMTIPUS_VEZETOIENGEDELY", resourceCulture);
            }
        }

        internal static string DTPDATE {
            get {
                return ResourceManager.GetString("DTPDATE", resourceCulture);
            }
        }

        internal static string DTPTIME {
            get {
                return ResourceManager.GetString("DTPTIME", resourceCulture);
            }
        }

        internal static string E_ELOREJELZES {
            get {
                return ResourceManager.GetString("E_ELOREJELZES", resourceCulture);
            }
        }

        internal static string E_ERTESITES {
            get {
                return ResourceManager.GetString("E_ERTESITES", resourceCulture);
            }
        }

        internal static string E_UTDIJ {
            get {
                return ResourceManager.GetString("E_UTDIJ", resourceCulture);
            }
        }

        internal static string E_UTDIJ_BEALLITAS {
            get {
                return ResourceManager.GetString("E_UTDIJ_BEALLITAS", resourceCulture);
            }
        }

        internal static string E_UTDIJ_MAXIMUM_KARAKTER {
            get {
                return ResourceManager.GetString("E_UTDIJ_MAXIMUM_KARAKTER", resourceCulture);
            }
        }

        internal static string EDITOR_ALIGNMENT_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_ALIGNMENT_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_AUTOFIT_FIX_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_AUTOFIT_FIX_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_AUTOFIT_WIN_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_AUTOFIT_WIN_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_BOLD_DESC {
            get {
                return ResourceManager.GetString("EDITOR_BOLD_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_BOLD_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_BOLD_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_BOTTOMCENTER_DESC {
            get {
                return ResourceManager.GetString("EDITOR_BOTTOMCENTER_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_BOTTOMCENTER_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_BOTTOMCENTER_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_BOTTOMLEFT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_BOTTOMLEFT_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_BOTTOMLEFT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_BOTTOMLEFT_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_BOTTOMRIGHT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_BOTTOMRIGHT_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_BOTTOMRIGHT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_BOTTOMRIGHT_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_CELL_SIZE_DESC {
            get {
                return ResourceManager.GetString("EDITOR_CELL_SIZE_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_CELL_SIZE_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_CELL_SIZE_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_CELL_SIZE_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_CELL_SIZE_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_CELL_SIZE_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_CELL_SIZE_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_CENTER_DESC {
            get {
                return ResourceManager.GetString("EDITOR_CENTER_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_CENTER_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_CENTER_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_CENTERLEFT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_CENTERLEFT_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_CENTERLEFT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_CENTERLEFT_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_CENTERRIGHT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_CENTERRIGHT_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_CENTERRIGHT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_CENTERRIGHT_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_CH_COLOR_DESC {
            get {
                return ResourceManager.GetString("EDITOR_CH_COLOR_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_CH_COLOR_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_CH_COLOR_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_CLEARFORMATTING_DESC {
            get {
                return ResourceManager.GetString("EDITOR_CLEARFORMATTING_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_CLEARFORMATTING_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_CLEARFORMATTING_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_CLIPBOARD {
            get {
                return ResourceManager.GetString("EDITOR_CLIPBOARD", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_DEL_DESC {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_DEL_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_DEL_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_DEL_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_DEL_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_DEL_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_INS_DESC {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_INS_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_INS_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_INS_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_INS_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_INS_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_INSL_DESC {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_INSL_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_INSL_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_INSL_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_INSL_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_INSL_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_INSR_DESC {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_INSR_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_INSR_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_INSR_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_COLUMNS_INSR_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_COLUMNS_INSR_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_COPY {
            get {
                return ResourceManager.GetString("EDITOR_COPY", resourceCulture);
            }
        }

        internal static string EDITOR_COPYTEXT {
            get {
                return ResourceManager.GetString("EDITOR_COPYTEXT", resourceCulture);
            }
        }

        internal static string EDITOR_CUT {
            get {
                return ResourceManager.GetString("EDITOR_CUT", resourceCulture);
            }
        }

        internal static string EDITOR_CUTTEXT {
            get {
                return ResourceManager.GetString("EDITOR_CUTTEXT", resourceCulture);
            }
        }

        internal static string EDITOR_DATETIME_DESC {
            get {
                return ResourceManager.GetString("EDITOR_DATETIME_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_DATETIME_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_DATETIME_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_DATETIME_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_DATETIME_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_DEC_INDENT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_DEC_INDENT_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_DEC_INDENT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_DEC_INDENT_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_BC {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_BC", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_BC_DESC {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_BC_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_BC_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_BC_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_BR {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_BR", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_BR_DESC {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_BR_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_BR_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_BR_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_FC {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_FC", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_FC_DESC {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_FC_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_FC_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_FC_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_HR {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_HR", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_HR_DESC {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_HR_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_HR_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_HR_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_LC {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_LC", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_LC_DESC {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_LC_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_LC_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_LC_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_OPTIONS_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_OPTIONS_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_TR {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_TR", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_TR_DESC {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_TR_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_DESIGN_TR_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_DESIGN_TR_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_EDIT_PROOF_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_EDIT_PROOF_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_FIND_DESC {
            get {
                return ResourceManager.GetString("EDITOR_FIND_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_FIND_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_FIND_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_FIND_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_FIND_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_FONT {
            get {
                return ResourceManager.GetString("EDITOR_FONT", resourceCulture);
            }
        }

        internal static string EDITOR_FONTDIALOG {
            get {
                return ResourceManager.GetString("EDITOR_FONTDIALOG", resourceCulture);
            }
        }

        internal static string EDITOR_FONTSIZE {
            get {
                return ResourceManager.GetString("EDITOR_FONTSIZE", resourceCulture);
            }
        }

        internal static string EDITOR_FONTSIZEDECREASE {
            get {
                return ResourceManager.GetString("EDITOR_FONTSIZEDECREASE", resourceCulture);
            }
        }

        internal static string EDITOR_FONTSIZEDECREASETEXT {
            get {
                return ResourceManager.GetString("EDITOR_FONTSIZEDECREASETEXT", resourceCulture);
            }
        }

        internal static string EDITOR_FONTSIZEINCREASE {
            get {
                return ResourceManager.GetString("EDITOR_FONTSIZEINCREASE", resourceCulture);
            }
        }

        internal static string EDITOR_FONTSIZEINCREASETEXT {
            get {
                return ResourceManager.GetString("EDITOR_FONTSIZEINCREASETEXT", resourceCulture);
            }
        }

        internal static string EDITOR_FONTSIZETEXT {
            get {
                return ResourceManager.GetString("EDITOR_FONTSIZETEXT", resourceCulture);
            }
        }

        internal static string EDITOR_FONTTEXT {
            get {
                return ResourceManager.GetString("EDITOR_FONTTEXT", resourceCulture);
            }
        }

        internal static string EDITOR_HIDDEN_DESC {
            get {
                return ResourceManager.GetString("EDITOR_HIDDEN_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_HIDDEN_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_HIDDEN_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_HOME {
            get {
                return ResourceManager.GetString("EDITOR_HOME", resourceCulture);
            }
        }

        internal static string EDITOR_HTML {
            get {
                return ResourceManager.GetString("EDITOR_HTML", resourceCulture);
            }
        }

        internal static string EDITOR_HTMLTXT {
            get {
                return ResourceManager.GetString("EDITOR_HTMLTXT", resourceCulture);
            }
        }

        internal static string EDITOR_ILLUSTRATIONS_DESC {
            get {
                return ResourceManager.GetString("EDITOR_ILLUSTRATIONS_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_ILLUSTRATIONS_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_ILLUSTRATIONS_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_ILLUSTRATIONS_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_ILLUSTRATIONS_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_ILLUSTRATIONS_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_ILLUSTRATIONS_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_INC_INDENT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_INC_INDENT_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_INC_INDENT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_INC_INDENT_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_INS_TABLE_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_INS_TABLE_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_INSERT_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_INSERT_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_INSTABLE_DESC {
            get {
                return ResourceManager.GetString("EDITOR_INSTABLE_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_INSTABLE_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_INSTABLE_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_INSTABLE_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_INSTABLE_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_ITALIC_DESC {
            get {
                return ResourceManager.GetString("EDITOR_ITALIC_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_ITALIC_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_ITALIC_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_JCENTER_DESC {
            get {
                return ResourceManager.GetString("EDITOR_JCENTER_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_JCENTER_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_JCENTER_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_JCENTER_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_JCENTER_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_JJUST_DESC {
            get {
                return ResourceManager.GetString("EDITOR_JJUST_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_JJUST_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_JJUST_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_JJUST_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_JJUST_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_JLEFT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_JLEFT_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_JLEFT_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_JLEFT_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_JLEFT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_JLEFT_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_JRIGHT_DESC {
            get {
                return ResourceManager.GetString("EDITOR_JRIGHT_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_JRIGHT_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_JRIGHT_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_JRIGHT_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_JRIGHT_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_L2R_DESC {
            get {
                return ResourceManager.GetString("EDITOR_L2R_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_L2R_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_L2R_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_L2R_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_L2R_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_LBM_DESC {
            get {
                return ResourceManager.GetString("EDITOR_LBM_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_LBM_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_LBM_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_LBM_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_LBM_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_LINKS_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_LINKS_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_LIST_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_LIST_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_LWEB_DESC {
            get {
                return ResourceManager.GetString("EDITOR_LWEB_DESC", resourceCulture);
			}
		}

        internal static string EDITOR_LWEB_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_LWEB_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_LWEB_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_LWEB_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_MERGE_DESC {
            get {
                return ResourceManager.GetString("EDITOR_MERGE_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_MERGE_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_MERGE_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_MERGE_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_MERGE_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_MERGE_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_MERGE_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_NEW_LIST {
            get {
                return ResourceManager.GetString("EDITOR_NEW_LIST", resourceCulture);
            }
        }

        internal static string EDITOR_NO_COLOR {
            get {
                return ResourceManager.GetString("EDITOR_NO_COLOR", resourceCulture);
            }
        }

        internal static string EDITOR_NO_COLOR_BG_DESC {
            get {
                return ResourceManager.GetString("EDITOR_NO_COLOR_BG_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_NO_COLOR_BG_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_NO_COLOR_BG_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_NO_COLOR_DESC {
            get {
                return ResourceManager.GetString("EDITOR_NO_COLOR_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_NO_COLOR_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_NO_COLOR_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_OPEN {
            get {
                return ResourceManager.GetString("EDITOR_OPEN", resourceCulture);
            }
        }

        internal static string EDITOR_PARAGRAPH_BL_DESC {
            get {
                return ResourceManager.GetString("EDITOR_PARAGRAPH_BL_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_PARAGRAPH_BL_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_PARAGRAPH_BL_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_PARAGRAPH_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_PARAGRAPH_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_PARAGRAPH_GROUP_DESC {
            get {
                return ResourceManager.GetString("EDITOR_PARAGRAPH_GROUP_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_PARAGRAPH_GROUP_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_PARAGRAPH_GROUP_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_PARAGRAPH_ML_DESC {
            get {
                return ResourceManager.GetString("EDITOR_PARAGRAPH_ML_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_PARAGRAPH_ML_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_PARAGRAPH_ML_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_PARAGRAPH_NL_DESC {
            get {
                return ResourceManager.GetString("EDITOR_PARAGRAPH_NL_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_PARAGRAPH_NL_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_PARAGRAPH_NL_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_PASTE {
            get {
                return ResourceManager.GetString("EDITOR_PASTE", resourceCulture);
            }
        }

        internal static string EDITOR_PASTETEXT {
            get {
                return ResourceManager.GetString("EDITOR_PASTETEXT", resourceCulture);
            }
        }

        internal static string EDITOR_PDF {
            get {
                return ResourceManager.GetString("EDITOR_PDF", resourceCulture);
            }
        }

        internal static string EDITOR_PDFTXT {
            get {
                return ResourceManager.GetString("EDITOR_PDFTXT", resourceCulture);
            }
        }

        internal static string EDITOR_PLAIN {
            get {
                return ResourceManager.GetString("EDITOR_PLAIN", resourceCulture);
            }
        }

        internal static string EDITOR_PLAINTXT {
            get {
                return ResourceManager.GetString("EDITOR_PLAINTXT", resourceCulture);
            }
        }

        internal static string EDITOR_PNUM_DESC {
            get {
                return ResourceManager.GetString("EDITOR_PNUM_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_PNUM_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_PNUM_TEXT", resourceCulture);
			}
		}

        internal static string EDITOR_PNUM_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_PNUM_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_PRINT {
            get {
                return ResourceManager.GetString("EDITOR_PRINT", resourceCulture);
            }
        }

        internal static string EDITOR_PRINTNATIVE {
            get {
                return ResourceManager.GetString("EDITOR_PRINTNATIVE", resourceCulture);
            }
        }

        internal static string EDITOR_PRINTTXT {
            get {
                return ResourceManager.GetString("EDITOR_PRINTTXT", resourceCulture);
			}
		}

        internal static string EDITOR_R2L_DESC {
            get {
                return ResourceManager.GetString("EDITOR_R2L_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_R2L_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_R2L_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_R2L_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_R2L_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_REDO {
            get {
                return ResourceManager.GetString("EDITOR_REDO", resourceCulture);
            }
        }

        internal static string EDITOR_ROWS_DEL_DESC {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_DEL_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_ROWS_DEL_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_DEL_TEXT", resourceCulture);
            }
        }

        internal static string EDITOR_ROWS_DEL_TITLE {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_DEL_TITLE", resourceCulture);
            }
        }

        internal static string EDITOR_ROWS_GROUP {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_GROUP", resourceCulture);
            }
        }

        internal static string EDITOR_ROWS_INS_DESC {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_INS_DESC", resourceCulture);
            }
        }

        internal static string EDITOR_ROWS_INS_TEXT {
            get {
                return ResourceManager.GetString("EDITOR_ROWS_INS_TEXT", resourceCulture);
            }
        }
    }
}
