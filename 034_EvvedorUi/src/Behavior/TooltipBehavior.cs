using System.Windows;
using System.Windows.Controls;

namespace Evvedor.Ui.Behavior
{
    /// <summary>
    /// Same as TextBlockTooltipBehavior, but set on a ContentPresenter whose Content is a
    /// TextBlock.
    /// </summary>
    public static class TooltipBehavior
    {
        public static readonly DependencyProperty AutoTooltipProperty = DependencyProperty.RegisterAttached("AutoTooltip", typeof(bool), typeof(TooltipBehavior), new PropertyMetadata(false, OnAutoTooltipPropertyChanged));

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
            if (dependencyObject is not ContentPresenter contentPresenter)
            {
                return;
            }

            // Only a TextBlock already set as Content when the property changes is handled. String
            // content, or content assigned later, gets no trimming or tooltip.
            if (contentPresenter.Content is TextBlock textBlock)
            {
                if (eventArgs.NewValue.Equals(true))
                {
                    textBlock.TextTrimming = TextTrimming.CharacterEllipsis;
                    ComputeAutoTooltip(textBlock);

                    // Compute again to ensure text is perfectly fitted to container
                    textBlock.SizeChanged += TextBlockSizeChanged;
                }
                else
                {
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
