/*
 * Builds a combo box label from the Felvevohely name, or the localized BARHOL_FELVEHETO text when
 * it is null, followed by the agreement Azonosito in parentheses.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui.ViewModel.JegyzekNyitas
{
    public class NemzetkoziMegallapodasComboItem
    {
        public string Text => $"{(Felvevohely != null ? Felvevohely.Nev : Lokalizacio.Instance.GetUIString("BARHOL_FELVEHETO"))} ({Megallapodas.Azonosito})";
        public NemzetkoziMegallapodas Megallapodas { get; set; }
        public NemzetkoziFelvevohelyEntity Felvevohely { get; set; }
    }
}
