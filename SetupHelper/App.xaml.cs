/*
 * Reads the run mode, the input, output and temp folders and a language code from the command line
 * at startup, or uses fixed defaults when no arguments are given, and exposes them through
 * read-only properties. Non-empty paths are made absolute and the thread culture is set before WPF
 * startup continues, so later code can read settled values through App.Application.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows;

namespace SetupHelper
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        public enum ApplicationMode
        {
            Telepites = 0,
            BiztonsagiMentes = 1,
            Visszaallitas = 2,
            SzoftverFrissites = 3,
            AdatbazisTorles = 4,
            NyitottJegyzekEllenorzes = 5,
            // The install-time backup and migration (MainWindow) run in the mode set for installing.
            Biztositas = Telepites
        }

        private ApplicationMode _ApplicationMode;
        private string _inputPath;
        private string _outputPath;
        private string _tempPath;
        private string _selctedLanguage;

        public ApplicationMode Mode
        {
            get { return this._ApplicationMode; }
        }

        public string OutputPath
        {
            get { return this._outputPath; }
        }

        public string InputPath
        {
            get { return this._inputPath; }
        }

        public string TempPath
        {
            get { return this._tempPath; }
        }

        public string SelectedLanguage
        {
            get { return this._selctedLanguage; }
        }

        /// <summary>
        /// Returns null when the running Application is not an App.
        /// </summary>
        public static new App Application
        {
            get { return System.Windows.Application.Current as App; }
        }

        protected override void OnStartup(StartupEventArgs e)
        {
            // With any argument present, the first five are read by position: mode number, input
            // path, output path, temp path, language code. int.Parse throws on a non-numeric mode.
            if (e.Args != null && e.Args.Count() > 0)
            {

                this._ApplicationMode = (ApplicationMode)int.Parse(e.Args[0]);
                this._inputPath = e.Args[1].Trim();
                this._outputPath = e.Args[2].Trim();
                this._tempPath = e.Args[3].Trim();
                this._selctedLanguage = e.Args[4];
                File.AppendAllText("ShLog.txt", string.Format("'{0}' '{1}' '{2}' '{3}' '{4}'", this._ApplicationMode, this._inputPath, this._outputPath, this._tempPath, this._selctedLanguage));

            }
            else
            {
                this._ApplicationMode = ApplicationMode.Telepites;
                this._inputPath = @"C:\Program Files (x86)\DALVORIX Program\Cimiratkitolto";
                this._outputPath = @"C:\Program Files (x86)\DALVORIX Program\Cimiratkitolto";
                this._tempPath = @"C:\TFS\EUV\Main\Cimiratkitolto_uj\Cimiratkitolto\SetupHelper\bin\Debug"; ;
                this._selctedLanguage = "hu";
            
            }



            // Empty paths are skipped because Path.GetFullPath throws on an empty string; relative
            // paths resolve against the current working directory.
            if (!string.IsNullOrEmpty(this._inputPath))
            {
                _inputPath = Path.GetFullPath(this._inputPath);
            }
            if (!string.IsNullOrEmpty(this._outputPath))
            {
                _outputPath = Path.GetFullPath(this._outputPath);
            }
            if (!string.IsNullOrEmpty(this._tempPath))
            {
                _tempPath = Path.GetFullPath(this._tempPath);
            }
            // Only "en" and "en-US" select en-US; every other code, and null, select hu-HU. Only
            // CurrentCulture is set, and that is the value ResxManager.GetString tests.
            if (_selctedLanguage != null)
            {
                //Language beallitasa
                switch (_selctedLanguage)
                {
                    case "en":
                    case "en-US":
                        Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");


                        break;
                    default:
                        Thread.CurrentThread.CurrentCulture = new CultureInfo("hu-HU");


                        break;
                }
            }
            else
            {
                Thread.CurrentThread.CurrentCulture = new CultureInfo("hu-HU");
            }


            // The base call raises the Startup event only after the fields and the culture are
            // set.
            base.OnStartup(e);

        }
    }
}
