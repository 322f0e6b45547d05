using Evvedor.Common.Logging;
using Evvedor.Common.Logging.Impl;
using Evvedor.Ui.Common;
using Evvedor.Ui.Constants;
using Evvedor.Ui.HtmlConverter;
using Evvedor.Ui.Properties;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Markup;

namespace Evvedor.Ui.Behavior
{
    /// <summary>
    /// This class injects text as HTML content into FlowDocument
    /// </summary>
    public static class HtmlRichTextBoxBehavior
    {
        /// <summary>
        /// This field represents the common instance of logger class.
        /// </summary>
        private static readonly ILogger LogWriter;

        /// <summary>
        /// Using a DependencyProperty as the backing store for Text.  This enables animation, styling, binding, etc...
        /// </summary>
        public static readonly DependencyProperty TextProperty =
            DependencyProperty.RegisterAttached("Text", typeof(string), typeof(HtmlRichTextBoxBehavior),
                new PropertyMetadata(string.Empty, OnValueChanged)
                );

        /// <summary>
        /// GetText method
        /// </summary>
        /// <param name="dependencyObject">dependencyObject</param>
        /// <returns>String</returns>
        public static string GetText(DependencyObject dependencyObject)
        {
            return (string)dependencyObject.GetValue(TextProperty);
        }

        /// <summary>
        /// SetText method
        /// </summary>
        /// <param name="dependencyObject">dependencyObject</param>
        /// <param name="value">value</param>
        public static void SetText(DependencyObject dependencyObject, string value)
        {
            dependencyObject.SetValue(TextProperty, value);
        }

        /// <summary>
        /// This method represents the initializer for HtmlRichTextBoxBehavior.
        /// </summary>
        static HtmlRichTextBoxBehavior()
        {
            LogWriter = Logger.Instance();
        }

        /// <summary>
        /// Invokes when the value is changed.
        /// </summary>
        /// <param name="dependencyObject">dependencyObject</param>
        /// <param name="e">e</param>
        private static void OnValueChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
        {
            // true marks entry; the matching false is logged on the success and offline paths
            // only.
            LogWriter.MethodLog("ExternalInterface.ApiBase.HandleApiResponse.OnValueChanged", true);
            GetHTMLContent(dependencyObject, e);
        }

        /// <summary>
        /// This method gets HTML content and displays it in richtextbox
        /// </summary>
        /// <param name="dependencyObject">dependencyObject</param>
        /// <param name="e">e</param>
        private static void GetHTMLContent(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
        {
            // The cast throws for any element that is not a RichTextBox, so this property is only
            // usable on a RichTextBox. The null check below does not cover that case.
            RichTextBox richTextBox = (RichTextBox)dependencyObject;

            if (richTextBox == null)
            {
                return;
            }

            try
            {
                // In case of no Internet connection , network issue message will be displayed.
                if (!Evvedor.Ui.Common.AppHelper.IsInternetConnected())
                {
                    // The connection check runs before the new value is looked at, so when offline
                    // the network message replaces any content, even a null value.
                    DisplayMessageInRichTextBox(richTextBox, Resource.SAM_MarketingHighlight_Network_Issue);

                    LogWriter.MethodLog("ExternalInterface.ApiBase.HandleApiResponse.OnValueChanged", false);
                    return;
                }
            }
            catch (Exception ex)
            {
                // In case of exception, the network issue message will be displayed
                LogWriter.Trace("ExternalInterface.ApiBase.HandleApiResponse.OnValueChanged", ex.Message);
                DisplayMessageInRichTextBox(richTextBox, Resource.SAM_MarketingHighlight_Network_Issue);
                return;
            }

            string rawContent = string.Empty;
            // A null value leaves the current document as it is.
            if (e.NewValue != null)
            {
                // Checks whether the new value is the network issue message or the failed to load message,
                // which are displayed as plain messages.
                rawContent = e.NewValue.ToString();
                // Both placeholder messages match resource strings exactly and are shown as plain
                // paragraphs instead of being run through the HTML converter.
                if (rawContent == Resource.SAM_MarketingHighlight_Network_Issue)
                {
                    DisplayMessageInRichTextBox(richTextBox, Resource.SAM_MarketingHighlight_Network_Issue);
                    return;
                }
                else if (rawContent == Resource.SAM_MarketingHighlight_Failed_To_Load_Information)
                {
                    DisplayMessageInRichTextBox(richTextBox, Resource.SAM_MarketingHighlight_Failed_To_Load_Information);
                    return;
                }
            }
            else
            {
                return;
            }

            try
            {
                // Any converter or parser error shows the invalid-content message instead of the
                // HTML.
                richTextBox.Document = XamlReader.Parse(
                    HtmlToXamlConverter.ConvertHtmlToXaml(rawContent, true)) as FlowDocument;
                LogWriter.MethodLog("ExternalInterface.ApiBase.HandleApiResponse.OnValueChanged", false);
            }
            catch (Exception ex)
            {
                LogWriter.Trace("ExternalInterface.ApiBase.HandleApiResponse.OnValueChanged", ex.Message);
                DisplayMessageInRichTextBox(richTextBox, Resource.SAM_MarketingHighlight_Invalid_Content);
            }
        }

        /// <summary>
        /// This method clears the richtext box and displays the message 
        /// </summary>
        /// <param name="richTextBox">RichTextBox</param>
        /// <param name="message">message</param>
        private static void DisplayMessageInRichTextBox(RichTextBox richTextBox, string message)
        {
            // With no document nothing is shown. Otherwise all existing blocks are replaced by one
            // paragraph with 5 units of top padding.
            if (richTextBox.Document != null)
            {
                richTextBox.Document.Blocks.Clear();
                richTextBox.Document.Blocks.Add(
                                        new Paragraph(new Run(message))
                                        {
                                            Padding = new Thickness(0, 5, 0, 0)
                                        }
                                    );
            }
        }
    }
}
