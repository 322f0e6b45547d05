using System.Windows;
using System.Windows.Controls;

namespace Evvedor.Ui.Behavior
{
    /// <summary>
    /// Trims overflowing text with an ellipsis and shows the full text as a tooltip only while it
    /// is cut off.
    /// </summary>
    public static class TextBlockTooltipBehavior
    {
        public static readonly DependencyProperty AutoTooltipProperty =
            DependencyProperty.RegisterAttached(
                "AutoTooltip",
                typeof(bool),
                typeof(TextBlockTooltipBehavior),
                new PropertyMetadata(false, OnAutoTooltipPropertyChanged));

        public static bool GetAutoTooltip(DependencyObject dependencyObject)
        {
            return (bool)dependencyObject.GetValue(AutoTooltipProperty);
        }

        public static void SetAutoTooltip(DependencyObject dependencyObject, bool value)
        {
            dependencyObject.SetValue(AutoTooltipProperty, value);
        }

        private static void OnAutoTooltipPropertyChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs eventArgs)
        {
            if (dependencyObject is TextBlock textBlock)
            {
                if (eventArgs.NewValue.Equals(true))
                {
                    textBlock.TextTrimming = TextTrimming.CharacterEllipsis;
                    // This first pass may run before layout, while ActualWidth is still 0.
                    // SizeChanged corrects it once the real width is known.
                    ComputeAutoTooltip(textBlock);

                    // Compute again to ensure text is perfectly fitted to container
                    textBlock.SizeChanged += TextBlockSizeChanged;
                }
                else
                {
                    // Turning the behavior off only stops recalculation. Trimming and the last
                    // tooltip stay as they are.
                    textBlock.SizeChanged -= TextBlockSizeChanged;
                }
            }
        }

        private static void TextBlockSizeChanged(object sender, SizeChangedEventArgs eventArgs)
        {
            ComputeAutoTooltip(sender as TextBlock);
        }

        private static void ComputeAutoTooltip(TextBlock textBlock)
        {
            // Measuring against infinite space yields the width the untrimmed text wants.
            textBlock.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));

            var desiredWidth = textBlock.DesiredSize.Width;

            /* If desired width of textblock(without trimming) is really
                 * more than its actual width, enable tooltip with the content
                 * of the textblock. Otherwise simply set the tooltip to null
                 * so that it won't be displayed to the user */
            ToolTipService.SetToolTip(textBlock, textBlock.ActualWidth < desiredWidth ? textBlock.Text : null);
        }
    }
}
