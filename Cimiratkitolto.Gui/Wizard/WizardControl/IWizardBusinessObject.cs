/*
 * Defines two interfaces: one with Finish, Cancel and Dispose, one exposing a read-only Type.
 */
using System;

namespace Cimiratkitolto.Gui.Wizard.WizardControl
{
    public interface IWizardBusinessObject
    {
        void Finish();
        void Cancel();
        void Dispose();
    }

    public interface IProvideViewType
    {
        Type ViewType { get; }
    }
}
