/*
 * Declares finish and cancel delegates shaped like the standard EventHandler.
 */
using System;

namespace Cimiratkitolto.Gui.Wizard.WizardControl.Models
{
    #region Dialog Signal Event Handlers

    /// <summary>
    /// This is a separate type from the same-named delegate in SzallitasRendelesWizard, so neither
    /// converts to the other.
    /// </summary>
    public delegate void FinishEventHandler(object o, EventArgs e);
    public delegate void CancelEventHandler(object o, EventArgs e);
    #endregion
}
