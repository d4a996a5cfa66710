/*
 * Edits the NemzetkoziKuldemenyVamadat lines of a NemzetkoziKuldemeny as an editable list, and
 * keeps the shipment and, when present, its data step view model in step. On construction it loads
 * the selectable country codes, sorted by name. It shows the edit panel while a line is being
 * added or edited. On accept or delete it sums the lines' AruErtek into Vamertek; accept also sums
 * net weight, but raises Tomeg only when that sum exceeds it. After new, reject, accept and delete
 * it recomputes the K_POT code and Potlapszam and runs the shipment's fee calculation.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Windows;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard.Model
{
    internal class VamadatokViewModel : EditableEntityListViewModelBase<NemzetkoziKuldemenyVamadat>
    {
        /// <summary>
        /// The shipment whose NemzetkoziKuldemenyVamadatok list is edited. It is null only when the
        /// parameterless constructor is used.
        /// </summary>
        private readonly NemzetkoziKuldemeny _nemzetkoziKuldemeny;
        public ObservableCollection<OrszagKod> ValaszthatoOrszagkodok { get; set; }
        /// <summary>
        /// Optional step view model that is told about Vamertek, Tomeg and info-message changes.
        /// Only the constructor that takes it sets it, so every use is null-checked.
        /// </summary>
        public NemzetkoziKuldemenyAdatStepViewModel _nemzetkoziKuldemenyAdatStepViewModel;

        private Visibility mVamadatSzerkesztesPanelVisibility;

        /// <summary>
        /// Visible while a line is being added or edited, and hidden after accept or reject and by
        /// both shipment constructors. The parameterless constructor leaves it at the enum default,
        /// Visible. PropertyChanged is raised only on an actual change.
        /// </summary>
        public Visibility VamadatSzerkesztesPanelVisibility
        {
            get { return mVamadatSzerkesztesPanelVisibility; }
            set
            {
                if (mVamadatSzerkesztesPanelVisibility != value)
                {
                    mVamadatSzerkesztesPanelVisibility = value;
                    OnPropertyChanged("VamadatSzerkesztesPanelVisibility");
                }
            }
        }
        /// <summary>
        /// Parameterless constructor: starts with an empty list and loads the country codes. Only
        /// in the designer does it add two sample lines and select the second, so the view has data
        /// to show.
        /// </summary>
        public VamadatokViewModel()
            : base(true)
        {
            EntityList = new ObservableCollection<NemzetkoziKuldemenyVamadat>();
            using (var unitOfWork = new UnitOfWorkGlobalDb())
            {
                // Each country is projected to an OrszagKod, with sOrszId as Kod and sNev as
                // Megnevezes, then ordered by Megnevezes. The query is enumerated into the
                // collection before the unit of work is disposed.
                ValaszthatoOrszagkodok = new ObservableCollection<OrszagKod>(unitOfWork.Alapadatok.ListsclsOrszagok().Select(o => new OrszagKod { Kod = o.sOrszId, Megnevezes = o.sNev }).OrderBy(o => o.Megnevezes));
            }
            if (IsInDesignTime)
            {
                var v1 = new NemzetkoziKuldemenyVamadat(new Cimiratkitolto.Model.NemzetkoziKuldemenyVamadatEntity()
                {
                    VamTarifakod = "VámTarifako1",
                    AruErtek = 100,
                    AruMegnevezes = "Hifi",
                    AruMennyiseg = 2,
                    AruMennyisegEgysege = "db",
                    Id = 0,
                    NettoTomegMennyisegiEgyseg = 200,
                    SzarmazasiOrszag = "Üzbegisztán"
                });
                EntityList.Add(v1);
                var v2 = new NemzetkoziKuldemenyVamadat(new Cimiratkitolto.Model.NemzetkoziKuldemenyVamadatEntity()
                {
                    VamTarifakod = "VámTarifako1",
                    AruErtek = 100,
                    AruMegnevezes = "Hifi",
                    AruMennyiseg = 2,
                    AruMennyisegEgysege = "db",
                    Id = 0,
                    NettoTomegMennyisegiEgyseg = 200,
                    SzarmazasiOrszag = "Kína"
                });
                EntityList.Add(v2);
                SelectedEntity = v2;
            }
        }
        /// <summary>
        /// Sets EntityList to the given shipment's NemzetkoziKuldemenyVamadatok and hides the edit
        /// panel. A null shipment throws ArgumentNullException.
        /// </summary>
        public VamadatokViewModel(NemzetkoziKuldemeny nemzetkoziKuldemeny, bool visibleEditorDetails = true)
            : base(visibleEditorDetails)
        {
            if (nemzetkoziKuldemeny == null)
            {
                throw new ArgumentNullException("nemzetkoziKuldemeny");
            }
            _nemzetkoziKuldemeny = nemzetkoziKuldemeny;
            EntityList = nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok;
            using (var unitOfWork = new UnitOfWorkGlobalDb())
            {
                ValaszthatoOrszagkodok = new ObservableCollection<OrszagKod>(unitOfWork.Alapadatok.ListsclsOrszagok().Select(o => new OrszagKod { Kod = o.sOrszId, Megnevezes = o.sNev }).OrderBy(o => o.Megnevezes));
            }
            VamadatSzerkesztesPanelVisibility = Visibility.Hidden;
        }

        /// <summary>
        /// Works like the shipment constructor, but takes the shipment from the step's
        /// BusinessObject.Kuldemeny and keeps the step for notifications. A null step, business
        /// object or shipment each throws ArgumentNullException naming nemzetkoziKuldemeny.
        /// </summary>
        public VamadatokViewModel(NemzetkoziKuldemenyAdatStepViewModel nemzetkoziKuldemenyAdatStepViewModel, bool visibleEditorDetails = true)
            : base(visibleEditorDetails)
        {
            if (nemzetkoziKuldemenyAdatStepViewModel == null || nemzetkoziKuldemenyAdatStepViewModel.BusinessObject == null || nemzetkoziKuldemenyAdatStepViewModel.BusinessObject.Kuldemeny == null)
            {
                throw new ArgumentNullException("nemzetkoziKuldemeny");
            }
            _nemzetkoziKuldemenyAdatStepViewModel = nemzetkoziKuldemenyAdatStepViewModel;
            _nemzetkoziKuldemeny = nemzetkoziKuldemenyAdatStepViewModel.BusinessObject.Kuldemeny;
            EntityList = nemzetkoziKuldemenyAdatStepViewModel.BusinessObject.Kuldemeny.NemzetkoziKuldemenyVamadatok;
            using (var unitOfWork = new UnitOfWorkGlobalDb())
            {
                ValaszthatoOrszagkodok = new ObservableCollection<OrszagKod>(unitOfWork.Alapadatok.ListsclsOrszagok().Select(o => new OrszagKod { Kod = o.sOrszId, Megnevezes = o.sNev }).OrderBy(o => o.Megnevezes));
            }
            VamadatSzerkesztesPanelVisibility = Visibility.Hidden;
        }


        /// <summary>
        /// A new line points at the current shipment by both Id and entity, and its origin country
        /// defaults to HU.
        /// </summary>
        protected override NemzetkoziKuldemenyVamadat CreateEntity()
        {
            return new NemzetkoziKuldemenyVamadat(new Cimiratkitolto.Model.NemzetkoziKuldemenyVamadatEntity()
            {
                KuldemenyId = _nemzetkoziKuldemeny.Id,
                Kuldemeny = _nemzetkoziKuldemeny.GetEntity(),
                SzarmazasiOrszag = "HU"
            });
        }

        /// <summary>
        /// After the base handler runs, the step re-reads Vamertek and Tomeg, the edit panel opens,
        /// and the K_POT code and the fee are recomputed.
        /// </summary>
        protected override void NewCommandHandler()
        {
            base.NewCommandHandler();
            if (_nemzetkoziKuldemenyAdatStepViewModel != null)
            {
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("Vamertek");
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("Tomeg");
            }
            VamadatSzerkesztesPanelVisibility = Visibility.Visible;
            KulonszolgaltatasFrissites();
            Dijszamitas();
        }

        /// <summary>
        /// Editing an existing line opens the panel but leaves K_POT and the fee alone. They are
        /// recomputed when the edit is accepted or rejected.
        /// </summary>
        protected override void ModifyCommandHandler()
        {
            base.ModifyCommandHandler();
            if (_nemzetkoziKuldemenyAdatStepViewModel != null)
            {
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("Vamertek");
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("Tomeg");
            }
            VamadatSzerkesztesPanelVisibility = Visibility.Visible;
        }

        /// <summary>
        /// After the base handler runs, the step revalidates and re-reads its totals, the panel
        /// closes, and K_POT and the fee are recomputed.
        /// </summary>
        protected override void RejectChangesCommandHandler()
        {
            base.RejectChangesCommandHandler();
            if (_nemzetkoziKuldemenyAdatStepViewModel != null)
            {
                _nemzetkoziKuldemenyAdatStepViewModel.IsValid();
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("Vamertek");
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("Tomeg");
            }
            VamadatSzerkesztesPanelVisibility = Visibility.Hidden;
            KulonszolgaltatasFrissites();
            Dijszamitas();
        }

        /// <summary>
        /// Accept is allowed only when the base allows it and the selected line passes every
        /// validator rule. The base check runs first, and SelectedEntity is used only after that
        /// check passes.
        /// </summary>
        protected override bool CanExecuteAcceptChangesCommand()
        {
            if (!base.CanExecuteAcceptChangesCommand())
            {
                return false;
            }

            var valid = this.SelectedEntity.Validator.ValidateAll();
            return valid.IsValid;


        }

        /// <summary>
        /// Recomputes the totals over every line of the shipment after the base handler runs.
        /// Weight only grows: with lines of 3.5 and 2 and a shipment Tomeg of 4, the sum 5.5
        /// replaces 4 and the step shows an info message. If Tomeg were 6, it would stay 6 and the
        /// message would be cleared. Vamertek instead always follows the sum: lines worth 100 and
        /// 50 set it to 150 whenever it differs.
        /// </summary>
        protected override void AcceptChangesCommandHandler()
        {
            base.AcceptChangesCommandHandler();
            // default(decimal) is 0, so an empty list gives totals of 0.
            var vamertek = default(decimal);
            var tomeg = default(decimal);
            foreach (var v in _nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok)
            {
                vamertek += v.AruErtek;
                tomeg += v.NettoTomegMennyisegiEgyseg;
            }

            if (_nemzetkoziKuldemeny.Tomeg < tomeg)
            {
                _nemzetkoziKuldemeny.Tomeg = tomeg;
                if (_nemzetkoziKuldemenyAdatStepViewModel != null)
                {
                    // Step values are formatted with the invariant culture, so 5.5 becomes 5.5
                    // with a dot whatever the UI culture is.
                    _nemzetkoziKuldemenyAdatStepViewModel.Tomeg = tomeg.ToString(System.Globalization.CultureInfo.InvariantCulture);
                    _nemzetkoziKuldemenyAdatStepViewModel.TomegInfoMessage = Lokalizacio.Instance.GetUIString("AVamadatokOsszesitettTomegeModositvaLettAzOssztomegre");
                    _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("TomegInfoMessage");
                }
            }
            else if (_nemzetkoziKuldemenyAdatStepViewModel != null)
            {
                _nemzetkoziKuldemenyAdatStepViewModel.TomegInfoMessage = string.Empty;
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("TomegInfoMessage");
            }

            if (_nemzetkoziKuldemeny.Vamertek != vamertek)
            {
                _nemzetkoziKuldemeny.Vamertek = vamertek;
                if (_nemzetkoziKuldemenyAdatStepViewModel != null)
                {
                    _nemzetkoziKuldemenyAdatStepViewModel.Vamertek = vamertek.ToString(System.Globalization.CultureInfo.InvariantCulture);
                    _nemzetkoziKuldemenyAdatStepViewModel.VamInfoMessage = ErrorMessageProvider.GetErrorMessages().ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre;
                    _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("VamInfoMessage");
                }
            }
            else if (_nemzetkoziKuldemenyAdatStepViewModel != null)
            {
                _nemzetkoziKuldemenyAdatStepViewModel.VamInfoMessage = string.Empty;
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("VamInfoMessage");
            }

            // The step revalidates and re-reads its totals only after the messages are set, so it
            // reflects the new values.
            if (_nemzetkoziKuldemenyAdatStepViewModel != null)
            {
                _nemzetkoziKuldemenyAdatStepViewModel.IsValid();
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("Vamertek");
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("Tomeg");
            }
            VamadatSzerkesztesPanelVisibility = Visibility.Hidden;
            KulonszolgaltatasFrissites();
            Dijszamitas();
        }

        /// <summary>
        /// Delete recomputes only Vamertek. Tomeg is never lowered here, but any weight message is
        /// cleared. If the remaining lines are worth 100 and 30, Vamertek becomes 130, and the step
        /// shows the adjustment message when the old value was different.
        /// </summary>
        protected override void DeleteCommandHandler()
        {
            base.DeleteCommandHandler();
            // Sum over an empty list yields 0, so deleting the last line sets Vamertek to 0.
            var vamertek = _nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok.Sum(v => v.AruErtek);
            if (_nemzetkoziKuldemenyAdatStepViewModel != null)
            {
                _nemzetkoziKuldemenyAdatStepViewModel.TomegInfoMessage = string.Empty;
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("TomegInfoMessage");
            }
            if (_nemzetkoziKuldemeny.Vamertek != vamertek)
            {
                _nemzetkoziKuldemeny.Vamertek = vamertek;
                if (_nemzetkoziKuldemenyAdatStepViewModel != null)
                {
                    _nemzetkoziKuldemenyAdatStepViewModel.Vamertek = vamertek.ToString(System.Globalization.CultureInfo.InvariantCulture);
                    _nemzetkoziKuldemenyAdatStepViewModel.VamInfoMessage = ErrorMessageProvider.GetErrorMessages().ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre;
                    _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("VamInfoMessage");
                }
            }
            else if (_nemzetkoziKuldemenyAdatStepViewModel != null)
            {
                _nemzetkoziKuldemenyAdatStepViewModel.VamInfoMessage = string.Empty;
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("VamInfoMessage");
            }

            if (_nemzetkoziKuldemenyAdatStepViewModel != null)
            {
                _nemzetkoziKuldemenyAdatStepViewModel.IsValid();
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("Vamertek");
                _nemzetkoziKuldemenyAdatStepViewModel.OnPropertyChanged("Tomeg");
            }
            KulonszolgaltatasFrissites();
            Dijszamitas();
        }

        /// <summary>
        /// Acts only when the shipment has K_VNY; without it nothing changes, even if K_POT is
        /// present. With at least two lines it makes sure K_POT is present and sets Potlapszam to
        /// (count + 1) / 3 using integer division: 2 lines give 1, 4 give 1, and 5 give 2. With
        /// fewer than two lines it removes K_POT and sets Potlapszam to 0.
        /// </summary>
        private void KulonszolgaltatasFrissites()
        {
            if (_nemzetkoziKuldemeny.Kulonszolgaltatasok.Contains("K_VNY"))
            {
                if (_nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok.Count >= 2)
                {
                    // The Contains check keeps K_POT from being added twice.
                    if (!_nemzetkoziKuldemeny.Kulonszolgaltatasok.Contains("K_POT"))
                    {
                        _nemzetkoziKuldemeny.Kulonszolgaltatasok.Add("K_POT");
                    }
                    int potlapszam = (_nemzetkoziKuldemeny.NemzetkoziKuldemenyVamadatok.Count + 1) / 3;
                    if (_nemzetkoziKuldemeny.Potlapszam != potlapszam)
                    {
                        _nemzetkoziKuldemeny.Potlapszam = potlapszam;
                    }
                }
                else
                {
                    if (_nemzetkoziKuldemeny.Kulonszolgaltatasok.Contains("K_POT"))
                    {
                        _nemzetkoziKuldemeny.Kulonszolgaltatasok.Remove("K_POT");
                    }
                    if (_nemzetkoziKuldemeny.Potlapszam != 0)
                    {
                        _nemzetkoziKuldemeny.Potlapszam = 0;
                    }
                }
            }
        }

        /// <summary>
        /// Runs the shipment's fee calculation with a local counter passed by ref and false as the
        /// second argument. Whatever the call writes back to the counter is discarded.
        /// </summary>
        private void Dijszamitas()
        {
            var utalvanykodAnullalva = 0;
            _nemzetkoziKuldemeny.Dijszamitas(ref utalvanykodAnullalva, false);
        }
    }
}
