/*
 * Opens the help PDF and the terms and conditions PDF that sit next to the executing assembly, by
 * starting a process for the file. The help file is looked up first in a folder named after the
 * user's culture, then under en-US, and the user gets a dialog when either fallback happens. Each
 * public entry point finds its file, then passes it to OpenFile with a FileType code. OpenFile
 * uses that code to pick the error log entry and dialog shown if the file can't be opened.
 * Exceptions are logged and never rethrown to the caller.
 */
namespace Evvedor.Ui.Utility
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Reflection;
    using System.Runtime.InteropServices;
    using System.Text;
    using Evvedor.Common.Logging;
    using Evvedor.Common.Logging.Impl;
    using Evvedor.Ui.Properties;
    using Evvedor.Ui.View;

    /// <summary>
    /// This class is used to open the help document.
    /// </summary>
    public static class PdfHelper
    {
        /// <summary>
        /// Sets the shared logger before any method runs, so every path below can log.
        /// </summary>
        static PdfHelper()
        {
            LogWriter = Logger.Instance();
        }

        [DllImport("shell32.dll", EntryPoint = "FindExecutable")]
        public static extern long FindExecutableA(string filePath, string directory, StringBuilder result);

        /// <summary>
        /// The one logger used by all methods of this class.
        /// </summary>
        private static readonly ILogger LogWriter;

        /// <summary>
        /// Opens the help file.
        /// </summary>
        public static void OpenHelpFile()
        {
            // Returns an empty string when neither the cultured nor the en-US copy exists. In that
            // case the user has already been shown a dialog.
            string helpFilePath = GetHelpFilePath("12012389.pdf");

            try
            {
                // An empty path means there is nothing to open; the error was already logged and
                // shown.
                if (!string.IsNullOrWhiteSpace(helpFilePath))
                {
                    OpenFile(helpFilePath, (int)UiConstants.FileType.HelpFile);
                }
            }
            catch (Exception exception)
            {
                // Any exception escaping the lookup or open is only traced, never shown to the
                // user.
                LogWriter.Trace("PdfHelper.OpenHelpFile", exception.Message);
            }
        }

        /// <summary>
        /// Opens the terms and condition file
        /// </summary>
        /// <remarks>If multiple language support added to the Terms And Condition file then General.LanguageResourceKey value should be added to file name before extension</remarks>
        public static void OpenTermsAndConditionFile()
        {
            const string TermsAndConditionsFileName = "Resources/SolreTra Software Terms.pdf";
            // Resolved against the executing assembly's folder, so it doesn't depend on the
            // current working directory.
            string logicalPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + TermsAndConditionsFileName;

            try
            {
                // A missing file is logged as an error and reported in a dialog that names the
                // relative file name.
                if (!File.Exists(logicalPath))
                {
                    string errorMessage = string.Format(Resource.SAM_SOFTWARE_TERMS_FILE_NOT_FOUND_MESSAGE, TermsAndConditionsFileName);
                    LogWriter.Error("PdfHelper.GetTermsAndConditionFilePath", errorMessage);
                    var notificationDialog = new NotificationDialog(Resource.SAM_SOFTWARE_TERMS_FILE_NOT_FOUND_DIALOG_TITLE, errorMessage, UiHelper.DialogType.Error);
                    notificationDialog.ShowMessage();
                }
                else
                {
                    OpenFile(logicalPath, (int)UiConstants.FileType.TermsAndConditionsFile);
                }
            }
            catch (Exception exception)
            {
                LogWriter.Trace("PdfHelper.OpenTermsAndConditionFile", exception.Message);
            }
        }

        /// <summary>
        /// Lookup order is &lt;assembly folder&gt;\&lt;culture name&gt;\fileName, then &lt;assembly
        /// folder&gt;\en-US\fileName, and otherwise an empty string. For example, with culture
        /// de-DE and no de-DE copy but an en-US copy, the method returns the en-US path and shows a
        /// warning message.
        /// </summary>
        private static string GetHelpFilePath(string fileName)
        {
            // using the current culture filename
            string path = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + UserProfile.CurrentUserCulture.Name + "\\" + fileName;
            if (!File.Exists(path))
            {
                path = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\en-US\\" + fileName;

                string notificationDialogMessage;
                // This is the last fallback; if it is missing too, the path is cleared.
                if (!File.Exists(path))
                {
                    // cannot locate last fallback help file
                    path = string.Empty;
                    notificationDialogMessage = string.Format(Resource.SAM_Help_FileNotFoundMessage, fileName);
                    LogWriter.Error("PdfHelper.GetHelpFilePath", notificationDialogMessage);
                }
                else
                {
                    notificationDialogMessage = string.Format(Resource.SAM_Help_CulturedFileNotFound, fileName, UserProfile.CurrentUserCulture.NativeName);
                    LogWriter.Warning("PdfHelper.GetHelpFilePath", notificationDialogMessage);
                }

                // The dialog appears in both fallback cases, including when the en-US copy was
                // found and will still be opened.
                var notificationDialog = new NotificationDialog(Resource.SAM_Help_FileNotFoundDialogTitle, notificationDialogMessage, UiHelper.DialogType.Error);
                notificationDialog.ShowMessage();
            }
            else
            {
                return path;
            }

            return path;
        }

        /// <summary>
        /// Starts a process with the file path as its FileName. Any exception from Start is caught
        /// and turned into a log entry and an error dialog, chosen by fileType. Any fileType other
        /// than the two known codes fails silently.
        /// </summary>
        private static void OpenFile(string filePath, int fileType)
        {
            // Disposing the Process object releases only its handle; it doesn't end the started
            // program.
            using (var p = new Process())
            {
                try
                {
                    ProcessStartInfo ps = new ProcessStartInfo();
                    p.StartInfo = ps;
                    ps.FileName = filePath;
                    p.Start();
                    return;
                }
                catch (Exception)
                {
                    // fileType is compared with the enum values cast to int, matching how the
                    // callers pass it.
                    if (fileType == (int)UiConstants.FileType.HelpFile)
                    {
                        LogWriter.Error("PdfHelper.OpenHelpFile", Resource.SAM_Help_ViewerNotFoundMessage);
                        var notificationDialog = new NotificationDialog(Resource.SAM_Help_FileNotFoundDialogTitle, Resource.SAM_Help_ViewerNotFoundMessage, UiHelper.DialogType.Error);
                        notificationDialog.ShowMessage();
                    }
                    else if (fileType == (int)UiConstants.FileType.TermsAndConditionsFile)
                    {
                        LogWriter.Error("PdfHelper.OpenTermsAndConditionFile", Resource.SAM_SOFTWARE_TERMS_VIEWER_NOT_FOUND_MESSAGE);
                        var notificationDialog = new NotificationDialog(Resource.SAM_SOFTWARE_TERMS_FILE_NOT_FOUND_DIALOG_TITLE, Resource.SAM_SOFTWARE_TERMS_VIEWER_NOT_FOUND_MESSAGE, UiHelper.DialogType.Error);
                        notificationDialog.ShowMessage();
                    }

                    return;
                }
            }
        }
    }
}
