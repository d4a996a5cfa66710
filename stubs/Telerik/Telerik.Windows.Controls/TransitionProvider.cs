// Stand-in for Telerik.Windows.Controls.TransitionControl.TransitionProvider: the type of the transitions a converter
// hands to a transition control; the stand-in draws no animation.
namespace Telerik.Windows.Controls.TransitionControl
{
    public abstract class TransitionProvider
    {
    }
}
