/*
 * One-way binding converter that returns the bound text with every carriage return and line feed
 * removed. Null or non-string input becomes an empty string, and converting back throws.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace Evvedor.Ui.Behavior
{
    public class RemoveNewLineConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Environment.NewLine is removed first, and the two single-character passes then
            // remove any lone CR or LF that remains.
            return (value as string ?? string.Empty).Replace(Environment.NewLine, string.Empty)
                                                    .Replace("\n", string.Empty)
                                                    .Replace("\r", string.Empty);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException("Method not implemented");
        }
    }
}
