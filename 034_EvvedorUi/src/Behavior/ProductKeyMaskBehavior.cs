/*
 * Keeps a TextBox's text as a lower-cased key made of dash-separated groups while the user types,
 * deletes or overtypes. Enabling the mask hooks PreviewKeyDown, which blocks the minus key except
 * at the dash slots. It also hooks TextChanged, which reformats the text through FormatProductKey
 * according to the kind of each change and then puts the saved caret and selection back.
 * FormatProductKey removes every dash, inserts dashes after the first 8 characters and then after
 * each further 4, and caps the result at 36 characters.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Evvedor.Ui.Behavior
{
    public static class ProductKeyMaskBehavior
    {
        public static readonly DependencyProperty IsMaskEnabledProperty = DependencyProperty.RegisterAttached("IsMaskEnabled", typeof(bool), typeof(ProductKeyMaskBehavior), new FrameworkPropertyMetadata(OnIsMaskEnabledChanged));

        public static bool GetIsMaskEnabled(TextBox textBox)
        {
            if (textBox == null)
            {
                throw new ArgumentNullException(nameof(textBox));
            }

            return textBox.GetValue(IsMaskEnabledProperty) is bool && (bool)textBox.GetValue(IsMaskEnabledProperty);
        }

        public static void SetIsMaskEnabled(TextBox textBox, bool isMaskEnabled)
        {
            if (textBox == null)
            {
                throw new ArgumentNullException(nameof(textBox));
            }

            textBox.SetValue(IsMaskEnabledProperty, isMaskEnabled);
        }

        private static void OnIsMaskEnabledChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
        {
            if (dependencyObject is TextBox textBox)
            {
                var isMaskEnabled = (bool)e.NewValue;
                // Both handlers are removed before being added, so setting the property repeatedly
                // never stacks duplicate subscriptions.
                textBox.PreviewKeyDown -= ProductKeyTextBoxPreviewKeyDown;
                textBox.TextChanged -= TextBoxOnTextChanged;

                if (isMaskEnabled)
                {
                    textBox.SetValue(IsMaskEnabledProperty, true);
                    textBox.PreviewKeyDown += ProductKeyTextBoxPreviewKeyDown;
                    textBox.TextChanged += TextBoxOnTextChanged;
                }
                else
                {
                    // Turning the mask off clears the local value rather than storing false; the
                    // handlers were already removed above.
                    textBox.ClearValue(IsMaskEnabledProperty);
                }
            }
        }

        private static void TextBoxOnTextChanged(object sender, TextChangedEventArgs e)
        {
            var productKeyTextBox = (TextBox)sender;
            if (productKeyTextBox == null)
            {
                return;
            }

            // Caret and selection are saved before the text is replaced below, so they can be
            // restored at the end.
            var currentPosition = productKeyTextBox.SelectionStart;
            var currentSelection = productKeyTextBox.SelectionLength;
            var currentCaretIndex = productKeyTextBox.CaretIndex;

            // The whole text is lower-cased on every edit, before any change is examined.
            productKeyTextBox.Text = productKeyTextBox.Text.ToLower();

            foreach (var change in e.Changes)
            {
                if (change.AddedLength > 0 && change.RemovedLength == 0)
                {
                    // When the insertion is not at the end, dashes may now be out of place, so the
                    // whole text is reformatted.
                    if (productKeyTextBox.CaretIndex != productKeyTextBox.Text.Length)
                    {
                        productKeyTextBox.Text = productKeyTextBox.Text.FormatProductKey();
                    }
                    else
                    {
                        var dashPosition = new[]
                        {
                            9,
                            14,
                            19,
                            24
                        };
                        // The caret sits just past a dash slot. Example: with "abcdefgh", typing
                        // "i" puts the caret at 9 with 'i' before it. Formatting gives
                        // "abcdefgh-i", and the saved caret moves to 10 to follow the inserted
                        // dash.
                        if (dashPosition.Contains(productKeyTextBox.CaretIndex))
                        {
                            if (!productKeyTextBox.Text.ElementAt(productKeyTextBox.CaretIndex - 1).ToString().Equals("-"))
                            {
                                productKeyTextBox.Text = productKeyTextBox.Text.FormatProductKey();
                                currentCaretIndex++;
                                currentPosition++;
                                continue;
                            }
                        }

                        // More than one character added at the end, as with a paste, is
                        // reformatted, and the caret moves to the end of the result.
                        if (change.AddedLength > 1)
                        {
                            productKeyTextBox.Text = productKeyTextBox.Text.FormatProductKey();
                            currentCaretIndex = productKeyTextBox.Text.Length;
                            currentPosition = productKeyTextBox.Text.Length;
                        }
                    }
                }
                else if (change.AddedLength == 0 && change.RemovedLength > 0)
                {
                    // After a deletion at the end, the text is left as it is, so a trailing dash
                    // stays. Anywhere else, the text is reformatted to close the gap.
                    productKeyTextBox.Text = productKeyTextBox.CaretIndex == productKeyTextBox.Text.Length ?
                                             productKeyTextBox.Text :
                                             productKeyTextBox.Text.FormatProductKey();
                }
                else if (change.AddedLength == 1 && change.RemovedLength == 1)
                {
                    var dashPosition = new[]
                    {
                        9,
                        14,
                        19,
                        24
                    };
                    // When a single character is overtyped at a dash slot and the character at the
                    // caret is not a dash, the character before the saved caret is replaced with a
                    // dash.
                    if (dashPosition.Contains(productKeyTextBox.CaretIndex))
                    {
                        if (!productKeyTextBox.Text.ElementAt(productKeyTextBox.CaretIndex).ToString().Equals("-"))
                        {
                            productKeyTextBox.Text = productKeyTextBox.Text.Remove(currentCaretIndex - 1, 1).Insert(currentCaretIndex - 1, "-");
                        }
                    }
                }
                else if (change.AddedLength >= 1 && change.RemovedLength > 1)
                {
                    // Replacing more than one character reformats the whole text.
                    productKeyTextBox.Text = productKeyTextBox.Text.FormatProductKey();
                }
            }

            // The positions saved before the edits are restored, including the one-step shift
            // added in the dash-slot case.
            productKeyTextBox.CaretIndex = currentCaretIndex;
            productKeyTextBox.SelectionStart = currentPosition;
            productKeyTextBox.SelectionLength = currentSelection;
        }

        private static void ProductKeyTextBoxOnPasting(object sender, DataObjectPastingEventArgs e)
        {
            var productKeyTextBox = (TextBox)sender;
            if (productKeyTextBox == null)
            {
                return;
            }

            var currentPosition = productKeyTextBox.SelectionStart;
            var currentSelection = productKeyTextBox.SelectionLength;
            var currentCaretIndex = productKeyTextBox.CaretIndex;

            if (e.DataObject.GetDataPresent(typeof(string)))
            {
                if (e.DataObject.GetData(typeof(string)) is string pastingData)
                {
                    productKeyTextBox.Text = productKeyTextBox.Text.Remove(currentPosition, currentSelection).Insert(currentCaretIndex, pastingData).FormatProductKey();
                }
            }

            productKeyTextBox.CaretIndex = productKeyTextBox.Text.Length;
            productKeyTextBox.SelectionStart = productKeyTextBox.Text.Length;
        }

        private static void ProductKeyTextBoxPreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (!(sender is TextBox productKeyTextBox))
            {
                return;
            }

            // Only the main keyboard minus key is checked; the numeric keypad's minus is a
            // different key value.
            var isDashKeyPressed = e.Key.Equals(Key.OemMinus);
            var isCaretIndex = new[]
            {
                8,
                13,
                18,
                23
            };
            // Indexes 8, 13, 18 and 23 are the places where FormatProductKey puts dashes, so a
            // typed dash is accepted only there.
            if (isDashKeyPressed && !isCaretIndex.Contains(productKeyTextBox.CaretIndex))
            {
                e.Handled = true;
            }
        }

        private static string FormatProductKey(this string value)
        {
            // Example: "abcdefghijkl" (12 characters) gets a dash at 8 and becomes "abcdefgh-ijkl"
            // (13). The next index, 13, is not below the length, so no trailing dash is added.
            var actualProductKey = value.Replace("-", string.Empty);

            // Specify the dash locations with a range
            for (var i = 8; i < actualProductKey.Length && i <= 23; i += 5)
            {
                actualProductKey = actualProductKey.Insert(i, "-");
            }

            // The loop stops after index 23, so there are at most 4 dashes. Input longer than 32
            // key characters is cut to 36 characters in total.
            return actualProductKey.Length <= 36 ? actualProductKey : actualProductKey.Substring(0, 36);
        }
    }
}
