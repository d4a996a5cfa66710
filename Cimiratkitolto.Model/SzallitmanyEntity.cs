/*
 * Entity linked to one FeladojegyzekEntity through FeladojegyzekId, holding address parts, a name
 * and a collection of KuldemenyEntity items. The collection is created on first read and cannot be
 * set to null. fillKuldemenyek can rebuild it from the parent's items whose SzallitmanyId equals
 * this Id and points each of them back here.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.Entity.Core.Objects.DataClasses;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Cimiratkitolto.Model
{
    public class SzallitmanyEntity : INotifyPropertyChanged
    {
        private FeladojegyzekEntity _Feladojegyzek;
        private ICollection<KuldemenyEntity> _Kuldemenyek;
        private long _id;

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// A local copy of the delegate stops a concurrent unsubscribe from turning the
        /// check-then-call into a call on null.
        /// </summary>
        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        public SzallitmanyEntity()
        {
        }
        
        [Key]
        public long Id
        {
            get
            {
                return _id;
            }
            set
            {
                _id = value;
            }
        }

        public long FeladojegyzekId { get; set; }

        public int SzallitmanySorszam { get; set; }
        public string KozteruletNev
        {
            get;
            set;
        }
        public string Jelleg
        {
            get;
            set;
        }
        public string Hazszam
        {
            get;
            set;
        }
        public string Telepules
        {
            get;
            set;
        }
        public string Iranyitoszam
        {
            get;
            set;
        }
        public string KezbHely
        {
            get;
            set;
        }
        public string CimadatMegnevezes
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
        /// The getter creates an empty List on first access, so reading never yields null; the
        /// setter throws on null to keep that rule.
        /// </summary>
        public ICollection<KuldemenyEntity> Kuldemenyek
        {
            get
            {
                return _Kuldemenyek ?? (_Kuldemenyek = new List<KuldemenyEntity>());
            }
            set
            {
                if (value == null)
                {
                    throw new Exception("FeladoJegyzekEntity Kuldemeny attr null-ra nem állítható!");
                }
                _Kuldemenyek = value;
            }
        }

        public virtual FeladojegyzekEntity Feladojegyzek
        {
            get
            {
                return _Feladojegyzek;
            }
            set
            {
                _Feladojegyzek = value;
            }
        }

        

        /// <summary>
        /// Replaces any existing collection with a new EntityCollection and fills it from
        /// Feladojegyzek.Kuldemenyek. With no parent, or a parent with no items, the result is
        /// empty. Each matched item also gets Szallitmany set to this instance, so both sides of
        /// the link agree in memory.
        /// </summary>
        private void fillKuldemenyek()
        {
            _Kuldemenyek = new EntityCollection<KuldemenyEntity>();
            if (_Feladojegyzek != null && _Feladojegyzek.Kuldemenyek != null)
            {
                foreach (KuldemenyEntity k in _Feladojegyzek.Kuldemenyek)
                {
                    if (k.SzallitmanyId == Id)
                    {
                        _Kuldemenyek.Add(k);
                        k.Szallitmany = this;
                    }
                }
            }
        }
        
    }
}
