/*
 * Builds the combo-box entries for choosing a Megallapodas on a Feladojegyzek, and writes the
 * chosen entry back into that list object. ValaszthatoMegallapodasok asks the list for the
 * agreements active now and stamps each with the current user's KulfoldiAdoAlany flag. It keeps
 * those that fit the list's IsLehivasos mode and expands each into one entry per Felvevohely, or a
 * single entry without a place. Setting KivalasztottMegallapodas copies the entry's postcode,
 * place name and agreement onto the list, so the selector and the list share state through that
 * one object.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;

namespace Cimiratkitolto.Gui.ViewModel.JegyzekNyitas
{
    public class MegallapodasComboItem
    {
        /// <summary>
        /// Shows the pickup place name, or the localized BARHOL_FELVEHETO text when the entry has
        /// no Felvevohely, followed by the agreement's Azonosito in brackets.
        /// </summary>
        public string Text { get { return string.Format("{0} ({1})", this.Felvevohely != null ? this.Felvevohely.Nev : Lokalizacio.Instance.GetUIString("BARHOL_FELVEHETO"), this.Megallapodas.Azonosito); } }

        public Megallapodas Megallapodas { get; set; }

        public FelvevohelyEntity Felvevohely { get; set; }
    }

    public class MegallapodasSelector
    {
        private MegallapodasComboItem _kivalasztottMegallapodas;

        private readonly Feladojegyzek _feladojegyzek;

        /// <summary>
        /// The selector is bound to one list for its whole life; a null list is rejected at once.
        /// </summary>
        public MegallapodasSelector(Feladojegyzek feladojegyzek)
        {
            if (feladojegyzek == null)
            {
                throw new ArgumentNullException("feladojegyzek");
            }

            this._feladojegyzek = feladojegyzek;
        }

        public MegallapodasComboItem KivalasztottMegallapodas
        {
            get
            { return _kivalasztottMegallapodas; }
            // Setting null leaves the list's pickup fields and agreement as they were. A non-null
            // entry without a Felvevohely writes postcode "0000" and the BARHOL_FELVEHETO text.
            set
            {
                _kivalasztottMegallapodas = value;
                if (value != null)
                {
                    _feladojegyzek.FelvevoHelyIrsz = this.KivalasztottMegallapodas.Felvevohely != null ? this.KivalasztottMegallapodas.Felvevohely.Irsz : "0000";
                    _feladojegyzek.FelvevoHelyMegnevezes = this.KivalasztottMegallapodas.Felvevohely != null ? this.KivalasztottMegallapodas.Felvevohely.Nev : Lokalizacio.Instance.GetUIString("BARHOL_FELVEHETO");
                    _feladojegyzek.Megallapodas = this.KivalasztottMegallapodas.Megallapodas;
                }
            }
        }

        public List<MegallapodasComboItem> ValaszthatoMegallapodasok
        {
            get
            {
                List<MegallapodasComboItem> result = null;
                // Recomputed on every read against the current clock, so two reads can differ and
                // each read returns new entry objects.
                IList<Megallapodas> megallapodasok = _feladojegyzek.ListAktivMegallapodasok(DateTime.Now);

                if (megallapodasok != null && megallapodasok.Count > 0)
                {
                    bool kulfoldiAdoAlany = App.Current.AktualisFelhasznalo.KulfoldiAdoAlany;

                    foreach (var megallapodas in megallapodasok)
                    {
                        megallapodas.IsKulfoldiAdoalany = kulfoldiAdoAlany;
                    }
                }

                // A null answer from ListAktivMegallapodasok gives an empty list here, never null.
                result = new List<MegallapodasComboItem>();

                if (megallapodasok != null)
                {
                    foreach (Megallapodas megallapodas in megallapodasok)
                    {
                        // In IsLehivasos mode an agreement passes only if IsLehivasIgenybeveheto
                        // is set and IsPostaszolgalati is clear; otherwise every active agreement
                        // passes.
                        if (!_feladojegyzek.IsLehivasos || (_feladojegyzek.IsLehivasos && megallapodas.IsLehivasIgenybeveheto && !megallapodas.IsPostaszolgalati))
                        {
                            if (megallapodas.IsBarholFelveheto)
                            {
                                result.Add(new MegallapodasComboItem { Megallapodas = megallapodas });
                            }
                            else
                            {
                                // An agreement that is not IsBarholFelveheto and has an empty
                                // Felvevohelyek yields no entry at all.
                                foreach (FelvevohelyEntity felvevoHely in megallapodas.Felvevohelyek)
                                {
                                    result.Add(new MegallapodasComboItem { Felvevohely = felvevoHely, Megallapodas = megallapodas });
                                }
                            }
                        }
                    }
                }

                return result;
            }
        }
    }
}
