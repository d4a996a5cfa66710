/*
 * Edits the document list of a NemzetkoziKuldemeny by binding the shared list editor to that
 * object's own NemzetkoziKuldemenyDokumentumok collection, so adding and deleting rows changes the
 * shipment object directly. The selectable DokumentumTipus values come from the "VamDokTipus"
 * entries of Alapadatok.ListValasztas. The base class's New, Modify, Accept and Reject commands
 * are extended to show or hide the editing panel. Accepting also requires the selected document to
 * pass its validator.
 */
namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard.Model
{
    using Cimiratkitolto.DataRepository;
    using Cimiratkitolto.Gui.ViewModel;
    using Cimiratkitolto.Logic;
    using Cimiratkitolto.Model;
    using System;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Windows;
    public class DokumentumokViewModel : EditableEntityListViewModelBase<NemzetkoziKuldemenyDokumentum>
    {
        /// <summary>
        /// Filled once in the constructor. Each Id is parsed from sKod with Convert.ToInt32, so a
        /// null code becomes 0 and a non-numeric code throws FormatException.
        /// </summary>
        public ObservableCollection<DokumentumTipus> ValaszthatoDokumentumTipusok { get; set; }

        private readonly NemzetkoziKuldemeny _nemzetkoziKuldemeny;
        /// <summary>
        /// Left unassigned, this holds the enum default, Visibility.Visible, which is what the
        /// parameterless constructor keeps.
        /// </summary>
        private Visibility mDokumentumSzerkesztesPanelVisibility;

        public Visibility DokumentumSzerkesztesPanelVisibility
        {
            get { return mDokumentumSzerkesztesPanelVisibility; }
            set
            {
                // Raises the change notification only on a real change.
                if (mDokumentumSzerkesztesPanelVisibility != value)
                {
                    mDokumentumSzerkesztesPanelVisibility = value;
                    OnPropertyChanged("DokumentumSzerkesztesPanelVisibility");
                }
            }
        }

        /// <summary>
        /// Starts from an empty list that is not tied to any shipment, and leaves
        /// _nemzetkoziKuldemeny null.
        /// </summary>
        public DokumentumokViewModel() : base(true)
        {
            this.EntityList = new ObservableCollection<NemzetkoziKuldemenyDokumentum>();

            // The ObservableCollection constructor copies the query results at once, so the data
            // is read before the unit of work is disposed.
            using (UnitOfWorkGlobalDb _unitOfWork = new UnitOfWorkGlobalDb())
                ValaszthatoDokumentumTipusok = new ObservableCollection<DokumentumTipus>(_unitOfWork.Alapadatok.ListValasztas().Where(v => v.sLista == "VamDokTipus").Select(v => new DokumentumTipus { Id = Convert.ToInt32(v.sKod), Megnevezes = v.sNev }));
        }

        public DokumentumokViewModel(NemzetkoziKuldemeny nemzetkoziKuldemeny, bool visibleEditorDetails = true)
            : base(visibleEditorDetails)
        {
            if (nemzetkoziKuldemeny == null)
            {
                throw new ArgumentNullException("nemzetkoziKuldemeny");
            }

            this._nemzetkoziKuldemeny = nemzetkoziKuldemeny;
            // Shares the collection instance rather than copying it, so the base class's Add and
            // Remove calls change the shipment's collection.
            this.EntityList = nemzetkoziKuldemeny.NemzetkoziKuldemenyDokumentumok;

            // The panel stays hidden until New or Modify opens an edit.
            DokumentumSzerkesztesPanelVisibility = Visibility.Hidden;

            using (UnitOfWorkGlobalDb _unitOfWork = new UnitOfWorkGlobalDb())
                ValaszthatoDokumentumTipusok = new ObservableCollection<DokumentumTipus>(_unitOfWork.Alapadatok.ListValasztas().Where(v => v.sLista == "VamDokTipus").Select(v => new DokumentumTipus { Id = Convert.ToInt32(v.sKod), Megnevezes = v.sNev }));
        }

        /// <summary>
        /// The base NewCommandHandler calls this to build a blank document linked to the owning
        /// shipment by both its Id and its entity.
        /// </summary>
        protected override NemzetkoziKuldemenyDokumentum CreateEntity()
        {
            return new NemzetkoziKuldemenyDokumentum(new NemzetkoziKuldemenyDokumentumEntity
            {
                KuldemenyId = this._nemzetkoziKuldemeny.Id,
                Kuldemeny = this._nemzetkoziKuldemeny.GetEntity()
            });
        }

        protected override void NewCommandHandler()
        {
            base.NewCommandHandler();
            // Shown only after the base class has added, begun editing and selected the new row.
            DokumentumSzerkesztesPanelVisibility = Visibility.Visible;
        }

        protected override void ModifyCommandHandler()
        {
            base.ModifyCommandHandler();
            DokumentumSzerkesztesPanelVisibility = Visibility.Visible;
        }

        protected override void RejectChangesCommandHandler()
        {
            base.RejectChangesCommandHandler();
            // The base class removes a rejected row that was never accepted, so the panel closes
            // on an empty or previous selection.
            DokumentumSzerkesztesPanelVisibility = Visibility.Hidden;
        }

        protected override bool CanExecuteAcceptChangesCommand()
        {
            // The base check runs first because it ensures SelectedEntity is not null before
            // Validator is accessed.
            if (!base.CanExecuteAcceptChangesCommand())
            {
                return false;
            }

            // Any failing rule keeps Accept disabled, so an invalid document cannot leave edit
            // mode this way.
            return this.SelectedEntity.Validator.ValidateAll().IsValid;
        }

        protected override void AcceptChangesCommandHandler()
        {
            base.AcceptChangesCommandHandler();
            DokumentumSzerkesztesPanelVisibility = Visibility.Hidden;
        }
    }
}
