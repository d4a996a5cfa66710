/*
 * Holds one dispatch list's header (sender address, pickup place, account number, status numbers
 * and dates) together with links to its agreement, parcels and shipments. The two collections live
 * in private backing fields. Their getters create an empty list on first read, and their setters
 * reject null, so code that walks the parcels or shipments never has to check for null. Clone
 * builds a new instance from the header values and reuses the source's parcel collection and
 * agreement object.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// Domestic dispatch list (feladojegyzekek table) with its parcels and shipments. Clone is
    /// shallow: the parcel collection and the Megallapodas object are shared with the source; the
    /// shipments, Id, KuldemenyekSzama and InverzKuldemenyekSzama are not copied.
    /// </summary>
    public class FeladojegyzekEntity : ICloneable
    {
        /// <summary>
        /// Backing field for Kuldemenyek. It stays null until the property is first read or
        /// assigned, so read it only through the property.
        /// </summary>
        private ICollection<KuldemenyEntity> _kuldemenyek;
        /// <summary>
        /// Backing field for Szallitmanyok, with the same lazy creation as the parcel field above.
        /// </summary>
        private ICollection<SzallitmanyEntity> _szallitmanyok;

        /// <summary>
        /// The primary key. Clone does not set it, so a copy holds the default 0 rather than the
        /// source's key.
        /// </summary>
        [Key]
        public long Id
        {
            get;
            set;
        }
        /// <summary>
        /// Foreign key to the agreement, which Entity Framework matches to the Megallapodas
        /// navigation by naming convention. Clone copies both the id and the object, so the two
        /// stay consistent in the copy.
        /// </summary>
        public long MegallapodasId
        {
            get;
            set;
        }
        /// <summary>
        /// A non-nullable DateTime, so an instance that was never given a value holds
        /// DateTime.MinValue.
        /// </summary>
        public DateTime Nyitas
        {
            get;
            set;
        }
        public int Allapot
        {
            get;
            set;
        }
        /// <summary>
        /// Null while the list is still open; Nyitas, by contrast, is never null.
        /// </summary>
        public DateTime? Zaras
        {
            get;
            set;
        }
        public int EfjStatus
        {
            get;
            set;
        }
        public string Nev
        {
            get;
            set;
        }
        /// <summary>
        /// Also non-nullable. Unlike Zaras, it cannot mark a missing value with null.
        /// </summary>
        public DateTime Feladas
        {
            get;
            set;
        }
        public string UvKezMod
        {
            get;
            set;
        }
        public string FelvevoHelyMegnevezes
        {
            get;
            set;
        }
        public string FelvevoHelyIrsz
        {
            get;
            set;
        }
        public string FeladoNev
        {
            get;
            set;
        }
        public string FeladoTelepules
        {
            get;
            set;
        }
        public string FeladoIranyitoszam
        {
            get;
            set;
        }
        public string FeladoKozteruletNev
        {
            get;
            set;
        }
        public string FeladoJelleg
        {
            get;
            set;
        }
        public string FeladoHazszam
        {
            get;
            set;
        }
        public string FeladoTelefonszam
        {
            get;
            set;
        }
        public string FeladoEmail
        {
            get;
            set;
        }
        public string Szamlaszam
        {
            get;
            set;
        }
        public bool IsLehivasos
        {
            get;
            set;
        }

        /// <summary>
        /// Nullable, unlike Nyitas and Feladas. Clone carries it over, so a copy keeps the source's
        /// value, including null.
        /// </summary>
        public Nullable<DateTime> UtolsoEfjGeneralas
        {
            get;
            set;
        }

        /// Ahány ténylegesen berögzített küldemény kapcsolódik a jegyzékhez.
        public int KuldemenyekSzama
        {
            get;
            set;
        }

        /// <summary>
        /// A stored counter, kept separately from the number of items in Kuldemenyek.
        /// </summary>
        public int InverzKuldemenyekSzama
        {
            get;
            set;
        }

        /// <summary>
        /// Kept as text and copied by Clone along with the other header fields.
        /// </summary>
        public string Dijszamitas
        {
            get;
            set;
        }

        /// <summary>
        /// Declared virtual so Entity Framework can load it lazily through a proxy. Clone copies
        /// the reference, so the source and the copy point to the same agreement object.
        /// </summary>
        public virtual MegallapodasEntity Megallapodas
        {
            get;
            set;
        }

        /// <summary>
        /// Created on first read, so it never returns null; assigning null throws instead of
        /// silently clearing the list.
        /// </summary>
        public ICollection<KuldemenyEntity> Kuldemenyek
        {
            get
            {
                // A new List is built only the first time; later reads return the same instance,
                // so items added through the getter stay in the list.
                if (_kuldemenyek == null)
                {
                    _kuldemenyek = new List<KuldemenyEntity>();
                }
                return _kuldemenyek;
            }
            set
            {
                // To empty the list, call Clear on it or assign a new empty collection; assigning
                // null is refused.
                if (value == null)
                {
                    throw new Exception("FeladoJegyzekEntity Kuldemeny attr null-ra nem állítható!");
                }
                else
                    _kuldemenyek = value;
            }
        }

        /// <summary>
        /// Created on first read, so it never returns null; assigning null throws.
        /// </summary>
        public ICollection<SzallitmanyEntity> Szallitmanyok
        {
            get
            {
                // Same lazy creation as Kuldemenyek. This is the path a cloned list takes, because
                // Clone never assigns shipments.
                if (_szallitmanyok == null)
                {
                    _szallitmanyok = new List<SzallitmanyEntity>();
                }
                return _szallitmanyok;
            }
            set
            {
                if (value == null)
                {
                    throw new Exception("FeladoJegyzekEntity Szallitmanyok attr null-ra nem állítható!");
                }
                else
                    _szallitmanyok = value;
            }
        }

        /// <summary>
        /// Returns object, as ICloneable requires, so callers must cast it to FeladojegyzekEntity.
        /// The parcels are shared, so their own Szallitmany links still point to the source's
        /// shipments, while the copy's Szallitmanyok starts empty.
        /// </summary>
        public object Clone()
        {
            // Kuldemenyek is assigned by reference, so adding or removing parcels on either copy
            // changes both.
            var feladoJegyzek = new FeladojegyzekEntity
                                    {
                                        Allapot = Allapot,
                                        EfjStatus = EfjStatus,
                                        Feladas = Feladas,
                                        FeladoEmail = FeladoEmail,
                                        FeladoHazszam = FeladoHazszam,
                                        FeladoIranyitoszam = FeladoIranyitoszam,
                                        FeladoJelleg = FeladoJelleg,
                                        FeladoKozteruletNev = FeladoKozteruletNev,
                                        FeladoNev = FeladoNev,
                                        FeladoTelefonszam = FeladoTelefonszam,
                                        FeladoTelepules = FeladoTelepules,
                                        FelvevoHelyIrsz = FelvevoHelyIrsz,
                                        FelvevoHelyMegnevezes = FelvevoHelyMegnevezes,
                                        IsLehivasos = IsLehivasos,
                                        Kuldemenyek = Kuldemenyek,
                                        Megallapodas = Megallapodas,
                                        MegallapodasId = MegallapodasId,
                                        Nev = Nev,
                                        Nyitas = Nyitas,
                                        Szamlaszam = Szamlaszam,
                                        UtolsoEfjGeneralas = UtolsoEfjGeneralas,
                                        UvKezMod = UvKezMod,
                                        Zaras = Zaras,
                                        Dijszamitas = Dijszamitas
                                    };

            // KuldemenyekSzama and InverzKuldemenyekSzama are left at 0 here even though the
            // parcel collection is shared. The copy's counters therefore do not match its parcel
            // count until something recomputes them.
            return feladoJegyzek;
        }
    }
}
