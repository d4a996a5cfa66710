/*
 * Any, Integer and Decimal name the three kinds of input a mask selects.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interactivity;

namespace Cimiratkitolto.Gui.Controls
{
    public enum MaskType
    {
        Any,
        Integer,
        Decimal
    }

}
