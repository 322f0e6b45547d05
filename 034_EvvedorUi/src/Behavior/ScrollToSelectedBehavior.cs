/*
 * Scrolls a DataGrid so a given item is visible each time the attached SelectedItem property gets
 * a new non-null value. On other element types the property is stored but has no effect.
 */
using System.Windows;
using System.Windows.Controls;

namespace Evvedor.Ui.Behavior
{
    public static class ScrollToSelectedBehavior
    {
        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.RegisterAttached("SelectedItem", typeof(object), typeof(ScrollToSelectedBehavior), new PropertyMetadata(null, OnSelectedItemChange));

        public static object GetSelectedItem(DependencyObject source)
        {
            // Reading the value off the object's dispatcher thread throws
            // InvalidOperationException; here that case returns null instead.
            try
            {
                return source.GetValue(SelectedItemProperty);
            }
            catch (System.InvalidOperationException)
            {
                return null;
            }
        }

        public static void SetSelectedItem(DependencyObject source, object value)
        {
            source.SetValue(SelectedItemProperty, value);
        }

        private static void OnSelectedItemChange(DependencyObject sender, DependencyPropertyChangedEventArgs eventArgs)
        {
            if (sender is DataGrid dataGrid)
            {
                // Setting null leaves the scroll position unchanged. Setting the same item again
                // raises no change, so it does not scroll a second time.
                if (eventArgs.NewValue != null)
                {
                    dataGrid.ScrollIntoView(eventArgs.NewValue);
                }
            }
        }
    }
}
