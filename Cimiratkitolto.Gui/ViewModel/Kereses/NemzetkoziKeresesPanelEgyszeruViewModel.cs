/*
 * Builds the filter for the simple international-shipment search, where one text typed by the user
 * is matched against several shipment fields and a match in any one of them is enough. The text is
 * held in a bindable property, and GetFeltetel turns its current value into an expression that can
 * be applied to NemzetkoziKuldemeny rows.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using System;
using System.Linq;
using System.Linq.Expressions;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    public class NemzetkoziKeresesPanelEgyszeruViewModel : NemzetkoziKeresesPanelViewModelBase
    {
        public string KeresesiModNev { get { return Lokalizacio.Instance.GetUIString("KERESES_EGYSZERU"); } set { } }
        private string _keresendoSzoveg;
        public string KeresendoSzoveg
        {
            get
            {
                return _keresendoSzoveg;
            }
            set
            {
                // Setting the same text again is skipped, so PropertyChanged is raised only on a
                // real change and bound views are not refreshed for nothing.
                if (_keresendoSzoveg != value)
                {
                    _keresendoSzoveg = value;
                    OnPropertyChanged("KeresendoSzoveg");
                }
            }
        }

        public override Expression<Func<NemzetkoziKuldemeny, bool>> GetFeltetel()
        {
            ExpressionBuilder<NemzetkoziKuldemeny> feltetel;

            // The builder starts from true when the search text is null or empty, and no clauses
            // are added in that case. Otherwise it starts from false, so the OR chain below can
            // only let a row through where at least one clause holds.
            if (string.IsNullOrEmpty(_keresendoSzoveg))
            {
                feltetel = new ExpressionBuilder<NemzetkoziKuldemeny>(true);
            }
            else
            {
                feltetel = new ExpressionBuilder<NemzetkoziKuldemeny>(false);
            }
            if (!string.IsNullOrEmpty(_keresendoSzoveg))
            {
                // Each clause checks its field for null before calling ToUpper, and both sides are
                // upper-cased, so the text "kft" matches a CimzettNev of "Alfa Kft.". The lambdas
                // read the field _keresendoSzoveg, not a local copy, so the expression sees the
                // field's value at the time it is evaluated rather than when it was built.
                feltetel.Or(k => k.Partnerkod != null && k.Partnerkod.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                feltetel.Or(k => k.CimzettNev != null && k.CimzettNev.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                feltetel.Or(k => k.CimzettTelepules != null && k.CimzettTelepules.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                feltetel.Or(k => k.CimzettCim != null && k.CimzettCim.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                feltetel.Or(k => k.UgyfelAdat1 != null && k.UgyfelAdat1.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                feltetel.Or(k => k.UgyfelAdat2 != null && k.UgyfelAdat2.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                feltetel.Or(k => k.Megjegyzes != null && k.Megjegyzes.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                feltetel.Or(k => k.Telefonszam != null && k.Telefonszam.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                feltetel.Or(k => k.CimzettEmail != null && k.CimzettEmail.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                feltetel.Or(k => k.Feladojegyzek != null && k.Feladojegyzek.Nev != null && k.Feladojegyzek.Nev.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                feltetel.Or(k => k.Azonosito != null && k.Azonosito.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
            }
            return feltetel.GetExpression();
        }
    }
}
