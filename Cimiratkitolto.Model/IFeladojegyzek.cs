/*
 * Contract for a record with read-only Id, settable Nyitas and Feladas, nullable Zaras, FeladoNev,
 * two counts, an EfjAllapot status and Save.
 */
using System;

namespace Cimiratkitolto.Model {
    public interface IFeladojegyzek {
        Int64 Id { get; }
        DateTime Nyitas { get; set; }
        DateTime? Zaras { get; set; }
        DateTime Feladas { get; set; }
        string FeladoNev { get; set; }
        Int32 KuldemenyekSzama { get; set; }
        Int32 InverzKuldemenyekSzama { get; set; }
        EfjAllapot EfjStatus { get; set; }

        void Save();
    }
}
