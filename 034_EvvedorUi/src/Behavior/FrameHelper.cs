/*
 * Lets markup set a Frame's page as a string. Whenever the attached Source property changes, the
 * callback navigates the frame to a Uri built from the new value, and it casts the target to Frame
 * without checking.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace Evvedor.Ui.Behavior
{
    public static class FrameHelper
    {
        public static readonly DependencyProperty SourceProperty = DependencyProperty.RegisterAttached("Source", typeof(string), typeof(FrameHelper), new PropertyMetadata(OnSourceChanged));

        public static string GetSource(DependencyObject dependencyObject)
        {
            return (string)dependencyObject.GetValue(SourceProperty);
        }

        public static void SetSource(DependencyObject dependencyObject, string source)
        {
            dependencyObject.SetValue(SourceProperty, source);
        }

        private static void OnSourceChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var frame = (Frame)d;
            // The single-argument Uri constructor accepts only an absolute URI string, so a
            // relative path throws here instead of navigating.
            frame.Navigate(new Uri(e.NewValue.ToString()));
        }
    }
}
