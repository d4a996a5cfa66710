/*
 * Lets view-model code ask for a file, folder or window dialog without touching the view. Each
 * Show method packs the dialog object and its result callback into a matching event-args object
 * and raises the matching request event. Whoever subscribes is left to display the dialog and call
 * the callback. If no handler is attached, the null-conditional invoke does nothing, so no dialog
 * appears and the callback is never run.
 */
using System;
using System.Windows.Forms;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// Holds no state besides the four event subscriptions. Each request is raised synchronously on
    /// the calling thread, so handlers run before the Show method returns.
    /// </summary>
    public class DialogService
    {
        public event EventHandler<MvvmShowSaveFileDialogEventArgs> ShowSaveFileDialogRequest;
        public event EventHandler<MvvmShowOpenDialogEventArgs> ShowOpenDialogRequest;
        public event EventHandler<MvvmShowFolderDialogEventArgs> ShowFolderDialogRequest;
        public event EventHandler<MvvmShowWindowEventArgs> ShowWindowRequest;

        public void ShowSaveFileDialog(SaveFileDialog dialog, Action<SaveFileDialog, DialogResult> resultAction)
        {
            ShowSaveFileDialogRequest?.Invoke(this, new MvvmShowSaveFileDialogEventArgs(dialog, resultAction));
        }

        /// <summary>
        /// resultAction defaults to null, so a handler of ShowWindowRequest must allow ResultAction
        /// to be null before calling it.
        /// </summary>
        public void ShowWindow(DialogParameters dp, DialogWindowType dwType, Action<WindowClosedEventArgs> resultAction = null)
        {
            ShowWindowRequest?.Invoke(this, new MvvmShowWindowEventArgs(dp, dwType, resultAction));
        }

        public void ShowOpenDialog(OpenFileDialog dialog, Action<OpenFileDialog, DialogResult> resultAction)
        {
            ShowOpenDialogRequest?.Invoke(this, new MvvmShowOpenDialogEventArgs(dialog, resultAction));
        }
        public void ShowFolderDialog(FolderBrowserDialog dialog, Action<FolderBrowserDialog, DialogResult> resultAction)
        {
            ShowFolderDialogRequest?.Invoke(this, new MvvmShowFolderDialogEventArgs(dialog, resultAction));
        }
    }

    /// <summary>
    /// Carries the Telerik DialogParameters and window type for ShowWindowRequest. All three
    /// properties stay settable after construction.
    /// </summary>
    public class MvvmShowWindowEventArgs : EventArgs
    {
        public MvvmShowWindowEventArgs(DialogParameters dp, DialogWindowType dwType, Action<WindowClosedEventArgs> resultAction)
        {
            ResultAction = resultAction;
            Dp = dp;
            DwtType = dwType;
        }

        public Action<WindowClosedEventArgs> ResultAction { get; set; }
        public DialogParameters Dp { get; set; }
        public DialogWindowType DwtType { get; set; }
    }
    /// <summary>
    /// Holds references to the caller's own dialog and callback, so options set on the dialog
    /// before the request reach the handler unchanged.
    /// </summary>
    public class MvvmShowOpenDialogEventArgs : EventArgs
    {
        public MvvmShowOpenDialogEventArgs(OpenFileDialog dialog, Action<OpenFileDialog, DialogResult> resultAction)
        {
            ResultAction = resultAction;
            Dialog = dialog;
        }

        public Action<OpenFileDialog, DialogResult> ResultAction { get; set; }
        public OpenFileDialog Dialog { get; set; }
    }

    /// <summary>
    /// Same shape as the open-dialog args, typed for FolderBrowserDialog.
    /// </summary>
    public class MvvmShowFolderDialogEventArgs : EventArgs
    {
        public MvvmShowFolderDialogEventArgs(FolderBrowserDialog dialog, Action<FolderBrowserDialog, DialogResult> resultAction)
        {
            ResultAction = resultAction;
            Dialog = dialog;
        }

        public Action<FolderBrowserDialog, DialogResult> ResultAction { get; set; }
        public FolderBrowserDialog Dialog { get; set; }
    }

    /// <summary>
    /// Same shape as the open-dialog args, typed for SaveFileDialog.
    /// </summary>
    public class MvvmShowSaveFileDialogEventArgs : EventArgs
    {
        public MvvmShowSaveFileDialogEventArgs(SaveFileDialog dialog, Action<SaveFileDialog, DialogResult> resultAction)
        {
            ResultAction = resultAction;
            Dialog = dialog;
        }

        public Action<SaveFileDialog, DialogResult> ResultAction { get; set; }
        public SaveFileDialog Dialog { get; set; }
    }
}
