using Cimiratkitolto.CimiratKitoltoDataset2;
using Cimiratkitolto.CimiratKitoltoDataset2TableAdapters;
using Cimiratkitolto.CommonDesktop.Exceptions;
using Cimiratkitolto.DataRepository.Settings;
using Cimiratkitolto.Logic.Services.PrintManager;
using Cimiratkitolto.Model;
using Cimiratkitolto.Resources.Languages;
using Dap = Cimiratkitolto.DataRepository.PartnerDataAdapter;
using log4net;
using System;
using System.Windows;
using DownloaderService = Cimiratkitolto.Logic.Services.Downloader;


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
