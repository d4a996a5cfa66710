/*
 * A TextBox subclass that adds a Suffix string property, null by default, and overrides its
 * default style key so a style keyed by this type is used instead of the plain TextBox style.
 */
using System.Windows;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.Behavior
{
    public class TextBoxWithSuffix : TextBox
    {
        static TextBoxWithSuffix()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TextBoxWithSuffix), new FrameworkPropertyMetadata(typeof(TextBoxWithSuffix)));
        }

        public static readonly DependencyProperty SuffixProperty = DependencyProperty.Register(nameof(Suffix), typeof(string), typeof(TextBoxWithSuffix), new PropertyMetadata(default(string)));

        public string Suffix
        {
            get { return (string)GetValue(SuffixProperty); }
            set { SetValue(SuffixProperty, value); }
        }
    }
}
