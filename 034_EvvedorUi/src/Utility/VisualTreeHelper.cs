namespace Evvedor.Ui.Utility
{
    using System.Collections.Generic;
    using System.Windows;
    using System.Windows.Media;

    /// <summary>
    /// Visual tree helper class.
    /// </summary>
    public static class VisualTreeHelper
    {
        /// <summary>
        /// Get all the child collection from parent visual item.
        /// </summary>
        /// <typeparam name="T">Type of child control</typeparam>
        /// <param name="parent">Parent control</param>
        /// <returns>returns the child controls of given parent.</returns>
        public static List<T> GetVisualChildCollection<T>(this object parent) where T : Visual
        {
            var visualCollection = new List<T>();
            GetVisualChildCollection(parent as DependencyObject, visualCollection);
            return visualCollection;
        }

        /// <summary>
        /// Get visual child collection.
        /// </summary>
        /// <typeparam name="T">Type of the control</typeparam>
        /// <param name="parent">Parent dependecy object</param>
        /// <param name="visualCollection">Child control collections.</param>
        private static void GetVisualChildCollection<T>(DependencyObject parent, List<T> visualCollection) where T : Visual
        {
            // The fully qualified name is needed because this class has the same name as the WPF
            // helper.
            int count = System.Windows.Media.VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i < count; i++)
            {
                DependencyObject child = System.Windows.Media.VisualTreeHelper.GetChild(parent, i);
                // A match is added and its own children are not searched, so a T nested inside
                // another T is not returned. Results come depth-first in tree order.
                if (child is T)
                {
                    visualCollection.Add(child as T);
                }
                else if (child != null)
                {
                    GetVisualChildCollection(child, visualCollection);
                }
            }
        }
    }
}
