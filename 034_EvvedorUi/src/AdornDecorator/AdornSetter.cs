using System.Windows;
using Evvedor.Ui.View;

namespace Evvedor.Ui.AdornDecorator
{
    /// <summary>
    /// Represent the class that will render the style of the window
    /// </summary>
    public static class AdornSetter
    {
        /// <summary>
        /// Applies visual to indicate that the application is disabled.
        /// </summary>
        public static void ApplyDisabledLook()
        {
            // Each call adds another overlay, so repeated calls stack and darken further.
            // RemoveDisabledLook clears them all.
            var objToAdorn = GetElementToAdorn();

            if (objToAdorn != null)
            {
                var ad = new AdornDecorator(objToAdorn);
                AdornDecorator.AttachAdorner(ad, objToAdorn);
            }
        }

        /// <summary>
        /// Removes any applied visual that indicate the application is
        /// disabled.
        /// </summary>
        public static void RemoveDisabledLook()
        {
            var objToAdorn = GetElementToAdorn();

            if (objToAdorn != null)
            {
                AdornDecorator.DettachAdorner(objToAdorn);
            }
        }

        /// <summary>
        /// Gets the element that needs to be adorn based on the hierarchy of the main window.
        /// </summary>
        /// <returns>UIElement generated from active window.</returns>
        private static UIElement GetElementToAdorn()
        {
            var activeWindow = GetActiveWindow();

            if (activeWindow is null)
            {
                return null;
            }

            // The window's first logical child is adorned rather than the Window. GetAdornerLayer
            // searches upward, so the Window itself would find no layer.
            var childrenEnumerator = LogicalTreeHelper.GetChildren(activeWindow).GetEnumerator();
            childrenEnumerator.MoveNext();
            return (UIElement)childrenEnumerator.Current;
        }

        /// <summary>
        /// Gets the most parent window that are open or active.
        /// </summary>
        /// <returns>The owned window of the application</returns>
        private static Window GetActiveWindow()
        {
            // Only the first owned window is considered. A NotificationDialog there is passed over
            // and the main window is dimmed instead.
            if (Application.Current.MainWindow.OwnedWindows.Count.Equals(0))
            {
                return Application.Current.MainWindow;
            }
            else
            {
                var firstNestedWindow = Application.Current.MainWindow.OwnedWindows[0];
                if (firstNestedWindow is not null && firstNestedWindow.GetType() != typeof(NotificationDialog))
                {
                    return firstNestedWindow;
                }
            }

            return Application.Current.MainWindow;
        }
    }
}
