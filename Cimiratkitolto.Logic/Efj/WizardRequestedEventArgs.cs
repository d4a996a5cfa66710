/*
 * Event arguments carrying one IGenerator, set in the constructor and exposed without a public
 * setter.
 */
using System;
namespace Cimiratkitolto.Logic.Efj
{
    public class WizardRequestedEventArgs : EventArgs
    {
        public WizardRequestedEventArgs(IGenerator generator)
        {
            this.Generator = generator;
        }
        public IGenerator Generator { get; private set; }
    }
}
