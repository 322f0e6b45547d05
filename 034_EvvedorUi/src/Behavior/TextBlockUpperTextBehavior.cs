/*
 * Upper-cases a TextBlock's Text once, when the attached IsUpperText property becomes true. Text
 * assigned later is not converted, and setting the property back to false does not restore the
 * original casing.
 */
using System.Windows;
using System.Windows.Controls;

namespace Evvedor.Ui.Behavior
{
    public static class TextBlockUpperTextBehavior
    {
        public static readonly DependencyProperty IsUpperTextProperty = DependencyProperty.RegisterAttached("IsUpperText", typeof(bool), typeof(TextBlockUpperTextBehavior), new FrameworkPropertyMetadata(IsUpperTextPropertyChanged));

        public static void SetIsUpperText(DependencyObject textBlock, bool value)
        {
            textBlock.SetValue(IsUpperTextProperty, value);
        }

        public static bool GetIsUpperText(DependencyObject textBlock)
        {
            return (bool)textBlock.GetValue(IsUpperTextProperty);
        }

        private static void IsUpperTextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is not TextBlock textBlock)
            {
                return;
            }

            var isUpperText = (bool)e.NewValue;

            if (isUpperText)
            {
                // ToUpper follows the current culture's casing rules. Assigning Text sets a local
                // value, which replaces a one-way binding on Text.
                textBlock.Text = textBlock.Text.ToUpper();
            }
        }
    }
}
