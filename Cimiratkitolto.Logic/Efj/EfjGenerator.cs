using System;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic.Efj
{
    /// <summary>
    /// An e-FJ generator with its completion events, as the list views drive it: Generator for the
    /// domestic lists, NemzetkoziGenerator for the international ones.
    /// </summary>
    public interface EfjGenerator : IGenerator
    {
        event EventHandler Completed;
        event EventHandler Canceled;

        /// <summary>
        /// Without a channel the stored one is used.
        /// </summary>
        new void Start(EfjCsatorna? efjCsatorna = null);

        void Continue(EfjKuldesBeallitas efjKuldesBeallitasok = null);

        void Cancel();
    }
}
