/*
 * Builds the filter for the single-text search: GetFeltetel turns the text in KeresendoSzoveg into
 * an expression over Kuldemeny. With no text, the ExpressionBuilder is created with true and
 * nothing is added to it. Otherwise it is created with false and eleven field tests are OR-ed onto
 * it.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using System;
using System.Linq;
using System.Linq.Expressions;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    public class KeresesPanelEgyszeruViewModel : KeresesPanelViewModelBase
    {
        private string _keresendoSzoveg;

        public string KeresesiModNev
        {
            get { return Lokalizacio.Instance.GetUIString("KERESES_EGYSZERU"); }
            // Writes are discarded, so a two-way binding cannot replace the localized label.
            set { }
        }

        public string KeresendoSzoveg
        {
            get { return _keresendoSzoveg; }
            set
            {
                // PropertyChanged fires only on a real change, so setting the same text twice
                // notifies once.
                if (_keresendoSzoveg != value)
                {
                    _keresendoSzoveg = value;
                    OnPropertyChanged("KeresendoSzoveg");
                }
            }
        }

        public override Expression<Func<Kuldemeny, bool>> GetFeltetel()
        {
            ExpressionBuilder<Kuldemeny> expr;
            if (String.IsNullOrEmpty(_keresendoSzoveg))
            {
                expr = new ExpressionBuilder<Kuldemeny>(true);
            }
            else
            {
                expr = new ExpressionBuilder<Kuldemeny>(false);
            }

            // Each lambda reads the field _keresendoSzoveg through this rather than a copy, so the
            // returned expression uses whatever text is current when it is evaluated.
            if (!String.IsNullOrEmpty(_keresendoSzoveg))
            {
                // Upper-casing both sides makes the match case-insensitive, and the null test
                // keeps a missing field from throwing; for example, the text "bud" matches a
                // CimzettTelepules of "Budapest".
                expr.Or(k => k.Partnerkod != null && k.Partnerkod.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                expr.Or(k => k.CimzettNev != null && k.CimzettNev.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                expr.Or(k => k.CimzettTelepules != null && k.CimzettTelepules.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                expr.Or(k => k.CimzettCim != null && k.CimzettCim.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                expr.Or(k => k.UgyfelAdat1 != null && k.UgyfelAdat1.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                expr.Or(k => k.UgyfelAdat2 != null && k.UgyfelAdat2.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                expr.Or(k => k.Megjegyzes != null && k.Megjegyzes.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                expr.Or(k => k.Telefonszam != null && k.Telefonszam.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                expr.Or(k => k.CimzettEmail != null && k.CimzettEmail.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                expr.Or(k => k.Feladojegyzek != null && k.Feladojegyzek.Nev != null && k.Feladojegyzek.Nev.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
                expr.Or(k => k.Azonosito != null && k.Azonosito.ToUpper().Contains(_keresendoSzoveg.ToUpper()));
            }

            return expr.GetExpression();
        }
    }
}
