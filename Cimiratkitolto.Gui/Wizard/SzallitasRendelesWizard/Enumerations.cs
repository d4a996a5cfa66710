/*
 * Declares a finish delegate with the usual sender and EventArgs signature.
 */
using System;

namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard
{
    public delegate void FinishEventHandler(object sender, EventArgs e);
}
