/*
 * Generic list editor for IEditableEntity items that exposes New, Modify, Delete, AcceptChanges
 * and RejectChanges commands over EntityList and SelectedEntity. The CanExecute checks allow only
 * one entity in edit mode at a time. New is refused while any item is editing, and Modify and
 * Delete are refused while the selected item is editing. A new item goes through CreateEntity,
 * which subclasses must override, is added and put into edit mode, and then leaves edit mode
 * through Accept or Reject. Delete asks for confirmation through the shared dialog service and
 * removes the item in the callback. EditorControlDisabled is derived from the selection and is
 * re-announced after every step that changes edit mode.
 */
namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard.Model
{
    using System;
    using System.ComponentModel;
    using Telerik.Windows.Controls;
    using System.Linq;
    using System.Windows;
    using System.Collections.ObjectModel;
    using Cimiratkitolto.Logic.Common;
    using Cimiratkitolto.Logic;
    using Cimiratkitolto.Gui.ViewModel;

    public class EditableEntityListViewModelBase<TEntity> : ViewModelBase
        where TEntity : IEditableEntity
    {
        private ObservableCollection<TEntity> _entityList;
        private TEntity _selectedEntity;
        private RelayCommand _accpetChangesCommand;
        private RelayCommand _deleteCommand;
        private RelayCommand _modifyCommand;
        private RelayCommand _newCommand;
        private RelayCommand _rejectChangesCommand;
        private Visibility _editorDetailsVisibility;

        /// <summary>
        /// Maps the flag to Visible or Collapsed, and Collapsed also frees the space the details
        /// take in the layout.
        /// </summary>
        protected EditableEntityListViewModelBase(bool visibleEditorDetails)
        {
            EditorDetailsVisibility = visibleEditorDetails
                ? Visibility.Visible : Visibility.Collapsed;
        }

        public TEntity SelectedEntity
        {
            get { return _selectedEntity; }
            set
            {
                // Raises notifications even when the same value is set again, and also announces
                // EditorControlDisabled because that property is derived from the selection.
                _selectedEntity = value;
                this.OnPropertyChanged(() => this.SelectedEntity);
                this.OnPropertyChanged(() => this.EditorControlDisabled);
            }
        }

        public ObservableCollection<TEntity> EntityList
        {
            get { return _entityList; }
            set
            {
                // Replacing the list leaves SelectedEntity unchanged, so the selection may still
                // point to an item of the old list.
                _entityList = value;
                this.OnPropertyChanged(() => this.EntityList);
            }
        }

        public Visibility EditorDetailsVisibility
        {
            get { return _editorDetailsVisibility; }
            set
            {
                _editorDetailsVisibility = value;
                this.OnPropertyChanged(() => this.EditorDetailsVisibility);
            }
        }

        protected bool IsInDesignTime
        {
            // Creates a new DependencyObject on each call only to read the designer-mode attached
            // property.
            get { return DesignerProperties.GetIsInDesignMode(new DependencyObject()); }
        }

        #region Commands

        public RelayCommand NewCommand
        {
            get
            {
                // Each command is created lazily and then reused, and its handlers point to
                // virtual methods so that subclass overrides take effect.
                return _newCommand ??
                       (_newCommand = new RelayCommand(() => NewCommandHandler(), () => CanExecuteNewCommand()));
            }
        }

        public RelayCommand ModifyCommand
        {
            get
            {
                return _modifyCommand ??
                       (_modifyCommand =
                           new RelayCommand(() => ModifyCommandHandler(), () => CanExecuteModifyCommand()));
            }
        }

        public RelayCommand DeleteCommand
        {
            get
            {
                return _deleteCommand ??
                       (_deleteCommand =
                           new RelayCommand(() => DeleteCommandHandler(), () => CanExecuteDeleteCommand()));
            }
        }

        public RelayCommand AcceptChangesCommand
        {
            get
            {
                return _accpetChangesCommand ??
                       (_accpetChangesCommand =
                           new RelayCommand(() => AcceptChangesCommandHandler(), () => CanExecuteAcceptChangesCommand()));
            }
        }

        public RelayCommand RejectChangesCommand
        {
            get
            {
                return _rejectChangesCommand ??
                       (_rejectChangesCommand =
                           new RelayCommand(() => RejectChangesCommandHandler(), () => CanExecuteRejectChangesCommand()));
            }
        }

        #endregion

        #region RejectChanges

        protected virtual bool CanExecuteRejectChangesCommand()
        {
            return this.SelectedEntity != null
                   && this.SelectedEntity.IsInEditMode;
        }

        protected virtual void RejectChangesCommandHandler()
        {
            if (this.SelectedEntity != null
                && this.SelectedEntity.IsInEditMode)
            {
                this.SelectedEntity.RejectChanges();

                // A new entity that is rejected existed only for this edit, so it is removed from
                // the list instead of being kept blank.
                if (this.SelectedEntity.IsNew)
                {
                    this.EntityList.Remove(this.SelectedEntity);
                }

                this.OnPropertyChanged(() => this.EditorControlDisabled);
            }
        }

        #endregion

        #region AcceptChanges

        protected virtual bool CanExecuteAcceptChangesCommand()
        {
            return this.SelectedEntity != null
                   && this.SelectedEntity.IsInEditMode;
        }

        protected virtual void AcceptChangesCommandHandler()
        {
            if (this.SelectedEntity != null
                && this.SelectedEntity.IsInEditMode)
            {
                this.SelectedEntity.AcceptChanges();
                // Clearing IsNew makes a later Modify followed by Reject keep the entity instead
                // of removing it.
                this.SelectedEntity.IsNew = false;
                this.OnPropertyChanged(() => this.EditorControlDisabled);
            }
        }

        #endregion

        #region New

        protected virtual bool CanExecuteNewCommand()
        {
            // When the list is null this returns true, but NewCommandHandler then does nothing.
            if (this.EntityList != null)
            {
                // ha van szerkesztés alatt lévő rekord, akkor nem lehet új rekordot felvinni
                if (this.EntityList.Any(e => e.IsInEditMode))
                {
                    return false;
                }
            }
            return true;
        }

        protected virtual TEntity CreateEntity()
        {
            // Throws NotSupportedException unless a subclass overrides it, so every subclass that
            // offers New must supply this method.
            throw new NotSupportedException();
        }

        protected virtual void NewCommandHandler()
        {
            if (this.EntityList != null)
            {
                var entity = CreateEntity();
                // IsNew is set before the entity is added to the list, so RejectChanges can tell
                // that this row should be removed.
                entity.IsNew = true;
                this.EntityList.Add(entity);
                entity.Edit();
                // Selecting the entity after Edit makes the SelectedEntity setter report
                // EditorControlDisabled as false.
                this.SelectedEntity = entity;
                this.OnPropertyChanged(() => this.EditorControlDisabled);
            }
        }

        #endregion

        #region Modify

        protected virtual bool CanExecuteModifyCommand()
        {
            return this.SelectedEntity != null
                   && !this.SelectedEntity.IsInEditMode;
        }

        protected virtual void ModifyCommandHandler()
        {
            if (this.SelectedEntity != null)
            {
                // CanExecuteModifyCommand already blocks an entity that is in edit mode; this
                // handler itself checks only for null.
                this.SelectedEntity.Edit();
                this.OnPropertyChanged(() => this.EditorControlDisabled);
            }
        }

        #endregion

        #region Delete

        protected virtual bool CanExecuteDeleteCommand()
        {
            return this.SelectedEntity != null
                   && !this.SelectedEntity.IsInEditMode;
        }

        protected virtual void DeleteCommandHandler()
        {
            if (this.EntityList != null
                && this.SelectedEntity != null)
            {
                DialogParameters dp = new DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("BiztosHogyTorolniSzeretneAkijeloltElemet")
                };
                // The dialog does not remove anything; removal happens in DeleteCommandConfirm
                // when the window closes.
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Confirm, DeleteCommandConfirm);
            }
        }

        public void DeleteCommandConfirm(WindowClosedEventArgs result)
        {
            // DialogResult is a nullable bool, so both a closed dialog (null) and a cancelled one
            // (false) leave the list unchanged.
            if (result.DialogResult == true)
            {
                // Removes whatever is selected when the callback runs. If that item is no longer
                // in the list, Remove returns false and nothing happens.
                this.EntityList.Remove(this.SelectedEntity);
                this.OnPropertyChanged(() => this.EditorControlDisabled);
            }
        }

        #endregion

        /// <summary>
        /// Returns true when nothing is selected or when the selected entity is not being edited.
        /// For example, selecting a row after Edit gives false, and selecting it again after Accept
        /// gives true.
        /// </summary>
        public bool EditorControlDisabled
        {
            get
            {
                return this.SelectedEntity != null
                       ? !this.SelectedEntity.IsInEditMode
                       : true;
            }
        }

        public bool HasEditedEntity
        {
            get
            {
                // Returns false when the list is null, and otherwise true if any item is in edit
                // mode.
                bool result = false;
                if (this.EntityList != null)
                {
                    result = this.EntityList.Any(i => i.IsInEditMode);
                }

                return result;
            }
        }

        public bool HasInvalidEntity
        {
            get
            {
                // Returns false when the list is null, and otherwise true if any item reports
                // IsInvalid.
                bool result = false;
                if (this.EntityList != null)
                {
                    result = this.EntityList.Any(i => i.IsInvalid);
                }

                return result;
            }
        }
    }
}
