/*
 * Wraps a SzallitmanyEntity and exposes its fields as properties that read and write straight
 * through to that entity. The wrapper keeps no copy of its own, so every change made here lands on
 * the entity.
 */
namespace Cimiratkitolto.Model
{
    public class Szallitmany
    {
        /// <summary>
        /// The entity parameter defaults to null. An instance built without one throws
        /// NullReferenceException on the first get or set, because every accessor dereferences it.
        /// </summary>
        public Szallitmany(SzallitmanyEntity szallitmanySzallitmanyEntity = null)
        {
            _szallitmanyEntity = szallitmanySzallitmanyEntity;
        }

        /// <summary>
        /// Readonly, so the wrapped entity cannot be replaced after construction; only its fields
        /// change.
        /// </summary>
        private readonly SzallitmanyEntity _szallitmanyEntity;
        
        /// <summary>
        /// Setters write through in place; for example, setting Id to 5 here makes the entity's Id
        /// 5 as well.
        /// </summary>
        public long Id {
            get
            {
                return _szallitmanyEntity.Id;
            }
            set
            {
                _szallitmanyEntity.Id = value;
            }
        }

        public int SzallitmanySorszam {
            get
            {
                return _szallitmanyEntity.SzallitmanySorszam;
            }
            set
            {
                _szallitmanyEntity.SzallitmanySorszam = value;
            }
        }

        public string KozteruletNev {
            get
            {
                return _szallitmanyEntity.KozteruletNev;
            }
            set
            {
                _szallitmanyEntity.KozteruletNev = value;
            }
        }

        public string Jelleg {
            get
            {
                return _szallitmanyEntity.Jelleg;
            }
            set
            {
                _szallitmanyEntity.Jelleg = value;
            }
        }

        public string Hazszam {
            get
            {
                return _szallitmanyEntity.Hazszam;
            }
            set
            {
                _szallitmanyEntity.Hazszam = value;
            }
        }

        public string Telepules
        {
            get
            {
                return _szallitmanyEntity.Telepules;
            }
            set
            {
                _szallitmanyEntity.Telepules = value;
            }
        }

        public string Iranyitoszam {
            get
            {
                return _szallitmanyEntity.Iranyitoszam;
            }
            set
            {
                _szallitmanyEntity.Iranyitoszam = value;
            }
        }
    }
}
