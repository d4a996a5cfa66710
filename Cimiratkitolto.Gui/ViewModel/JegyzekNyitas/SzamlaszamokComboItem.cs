/*
 * Combo-box entry for a payment account; an entry without a SzamlaszamEntity stands for cash
 * payment.
 */
using Cimiratkitolto.Model;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Gui.ViewModel.JegyzekNyitas
{
    public class SzamlaszamokComboItem
    {
        public string Text
        {
            get
            {
                if (Szamlaszam == null)
                {
                    return Lokalizacio.Instance.GetUIString("UV_FIZ_MOD_KESZPENZ");
                }

                // An entity with a blank account number shows as empty text rather than the bank
                // label with empty brackets.
                if (string.IsNullOrWhiteSpace(Szamlaszam.Szamlaszam))
                {
                    return string.Empty;
                }

                return string.Format("{0} ({1})", Lokalizacio.Instance.GetUIString("UV_FIZ_MOD_BANKI"), Szamlaszam.Szamlaszam);
            }
        }

        public SzamlaszamEntity Szamlaszam { get; set; }
    }
}
