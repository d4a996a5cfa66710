/*
 * Limits a TextBox to unsigned decimal text with at most Decimals fractional digits. Typed input
 * and pastes are both checked by building the text as it would read after the edit, then testing
 * it with IsValid. Rejected typing is marked handled, and rejected or non-text pastes are
 * cancelled, so the TextBox keeps its old content. Detaching removes both hooks.
 */
using System;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interactivity;
using System.Globalization;

namespace Cimiratkitolto.Gui.Behavior
{
    public class DoubleTextBoxBehavior : Behavior<TextBox>
    {
        /// <summary>
        /// Invariant culture gives "." whatever the user's locale, so a typed comma fails the
        /// pattern.
        /// </summary>
        private static readonly string _separator =
                                        CultureInfo.InvariantCulture.NumberFormat.NumberDecimalSeparator;

        /// <summary>
        /// Defaults to 2 fractional digits.
        /// </summary>
        public static readonly DependencyProperty DecimalsProperty =
                            DependencyProperty.Register("Decimals", typeof(int),
                            typeof(DoubleTextBoxBehavior), new FrameworkPropertyMetadata(2));

        public int Decimals
        {
            get { return (int)GetValue(DecimalsProperty); }
            set { SetValue(DecimalsProperty, value); }
        }

        protected override void OnAttached()
        {
            base.OnAttached();
            AssociatedObject.PreviewTextInput += OnPreviewTextInput;
            DataObject.AddPastingHandler(AssociatedObject, OnPaste);
        }

        private void OnPaste(object sender, DataObjectPastingEventArgs e)
        {
            if (e.DataObject.GetDataPresent(DataFormats.Text))
            {
                string paste = Convert.ToString(e.DataObject.GetData(DataFormats.Text));
                string text = CreateNewText(paste);

                if (!IsValid(text)) { e.CancelCommand(); return; }

            }
            else
            {
                e.CancelCommand();
            }
        }

        private void OnPreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            string text = CreateNewText(e.Text);
            // Setting Handled stops the character from reaching the TextBox.
            e.Handled = !IsValid(text);
        }

        private string CreateNewText(string text)
        {
            string currentText = AssociatedObject.Text;

            // When the caret lies past the end of the text, the separator is appended so the
            // insert position falls within the string.
            if (currentText.Length < AssociatedObject.CaretIndex)
            {
                currentText += _separator;
            }

            string newText = string.Empty;

            // A selection is removed before insertion, so the checked text is what the replacement
            // would produce.
            if (AssociatedObject.SelectionLength > 0)
            {
                newText = currentText.Remove
                                (AssociatedObject.SelectionStart,
                                 AssociatedObject.SelectionLength)
                                     .Insert(AssociatedObject.CaretIndex, text);
            }
            else
            {
                newText = currentText.Insert(AssociatedObject.CaretIndex, text);
            }

            return newText;
        }

        protected override void OnDetaching()
        {
            base.OnDetaching();
            AssociatedObject.PreviewTextInput -= OnPreviewTextInput;
            DataObject.RemovePastingHandler(AssociatedObject, OnPaste);
        }

        private bool IsValid(string newText)
        {
            // Allows digits, then at most one separator followed by digits: "", "12" and "12."
            // pass, "-1" and "1.2.3" fail; inside the brackets the separator is a literal
            // character.
            bool valid = Regex.IsMatch(newText, string.Format("^[0-9]*([{0}][0-9]*)?$", _separator));

            if(valid)
            {
                var result = newText.Split(new string[] { _separator }, StringSplitOptions.None);

                // With Decimals 2, "3.145" splits into "3" and "145", and three digits exceed the
                // limit, so the text is rejected.
                if (result.Length > 1)
                {
                    if (result[1].Length > Decimals)
                    {
                        valid = false;
                    }
                }
            }

            return valid;
        }
    }
}
