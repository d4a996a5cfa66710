/*
 * Builds the combo-box entries for choosing a NemzetkoziMegallapodas on a NemzetkoziFeladojegyzek,
 * and writes the choice back into that list object. ValaszthatoMegallapodasok reads the agreements
 * active now, stamps them with the current user's KulfoldiAdoAlany flag and keeps those that fit
 * the list's IsLehivasos mode. Each kept agreement becomes one entry per Felvevohely, or one entry
 * without a place. Unlike the domestic selector, every read also selects the first entry, which
 * overwrites the list's pickup fields and agreement.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;

namespace Cimiratkitolto.Gui.ViewModel.JegyzekNyitas
{
    public class NemzetkoziMegallapodasSelector
    {
        private NemzetkoziMegallapodasComboItem _kivalasztottMegallapodas;

        private readonly NemzetkoziFeladojegyzek _feladojegyzek;

        /// <summary>
        /// The list is held for the selector's whole life; a null list is rejected immediately.
        /// </summary>
        public NemzetkoziMegallapodasSelector(NemzetkoziFeladojegyzek feladojegyzek)
        {
            if (feladojegyzek == null)
            {
                throw new ArgumentNullException("feladojegyzek");
            }
            this._feladojegyzek = feladojegyzek;
        }

        public NemzetkoziMegallapodasComboItem KivalasztottMegallapodas
        {
            get
            { return _kivalasztottMegallapodas; }
            set
            {
                _kivalasztottMegallapodas = value;
                if (value != null)
                {
                    // "0000" and the BARHOL_FELVEHETO text mark an agreement that can be picked up
                    // anywhere. A null value leaves the list unchanged.
                    _feladojegyzek.FelvevoHelyIrsz = this.KivalasztottMegallapodas.Felvevohely != null ? this.KivalasztottMegallapodas.Felvevohely.Irsz : "0000";
                    _feladojegyzek.FelvevoHelyMegnevezes = this.KivalasztottMegallapodas.Felvevohely != null ? this.KivalasztottMegallapodas.Felvevohely.Nev : Lokalizacio.Instance.GetUIString("BARHOL_FELVEHETO");
                    _feladojegyzek.Megallapodas = this.KivalasztottMegallapodas.Megallapodas;
                }
            }
        }

        public List<NemzetkoziMegallapodasComboItem> ValaszthatoMegallapodasok
        {
            get
            {
                List<NemzetkoziMegallapodasComboItem> result = null;
                // Evaluated on every read with DateTime.Now, so an agreement that expires between
                // reads drops out.
                IList<NemzetkoziMegallapodas> megallapodasok = _feladojegyzek.ListAktivMegallapodasok(DateTime.Now);

                if (megallapodasok != null && megallapodasok.Count > 0)
                {
                    bool kulfoldiAdoAlany = App.Current.AktualisFelhasznalo.KulfoldiAdoAlany;

                    foreach (var megallapodas in megallapodasok)
                    {
                        megallapodas.IsKulfoldiAdoalany = kulfoldiAdoAlany;
                    }
                }

                result = new List<NemzetkoziMegallapodasComboItem>();

                if (megallapodasok != null)
                {
                    foreach (NemzetkoziMegallapodas megallapodas in megallapodasok)
                    {
                        // A Lehivasos list accepts only agreements with IsLehivasIgenybeveheto set
                        // and IsPostaszolgalati clear.
                        if (!_feladojegyzek.IsLehivasos || (_feladojegyzek.IsLehivasos && megallapodas.IsLehivasIgenybeveheto && !megallapodas.IsPostaszolgalati))
                        {
                            if (megallapodas.IsBarholFelveheto)
                            {
                                result.Add(new NemzetkoziMegallapodasComboItem { Megallapodas = megallapodas });
                            }
                            else
                            {
                                // An agreement with an empty Felvevohelyek adds no entry.
                                foreach (NemzetkoziFelvevohelyEntity felvevoHely in megallapodas.Felvevohelyek)
                                {
                                    result.Add(new NemzetkoziMegallapodasComboItem { Felvevohely = felvevoHely, Megallapodas = megallapodas });
                                }
                            }
                        }
                    }
                }
                // Every read therefore moves the selection back to entry 0. For example, after
                // entry 2 is picked, a second read selects entry 0 again and rewrites the list's
                // pickup fields and agreement.
                if (result.Count > 0)
                {
                    this.KivalasztottMegallapodas = result[0];
                }
                return result;
            }
        }
    }
}
