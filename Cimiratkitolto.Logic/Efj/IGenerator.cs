using Cimiratkitolto.Model;
using log4net;
using System;
using System.Windows;


namespace Cimiratkitolto.Logic.Efj
{
    /// <summary>
    /// Starts generation and can ask the caller to run a wizard through WizardRequested.
    /// </summary>
    public interface IGenerator
    {
        /// <summary>
        /// Egy küldemény Csomag-Egyenúlegének befejezését segítő varázsló futtatásának kérése.
        /// </summary>
        event EventHandler<WizardRequestedEventArgs> WizardRequested;

        /// <summary>
        /// The channel may be null.
        /// </summary>
        void Start(EfjCsatorna? efjCsatorna);
    }
}
