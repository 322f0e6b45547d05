using System;
using System.Linq;
using System.Threading;

namespace PackageImporter
{
    /// <summary>
    /// Picks the first view at startup and drives an import: confirm if already installed,
    /// otherwise import on a background thread.
    /// </summary>
    public class Controller
    {
        private Importer importer;
        private Log log;
        private MainWindow viewContainer;

        public Controller(Log log, MainWindow viewContainer)
        {
            this.viewContainer = viewContainer;
            this.log = log;
            string[] Arguments = Environment.GetCommandLineArgs();
            log.LogMessage("Command line arguments: " + String.Join(" ", Arguments));
            // See if the selected file was passed as an argument
            if (Arguments.Where(x => x.Contains(".jcpkg")).Any())
            {
                // Only the first matching argument is used, and Contains matches the text anywhere
                // in an argument, not only at its end.
                InitializePackageImport(Arguments.Where(x => x.Contains(".jcpkg")).First());
            }
            // Otherwise, check if it's a bundle
            else if (Arguments.Where(x => x.Contains(".bundle")).Any())
            {
                InitializePackageImport(Arguments.Where(x => x.Contains(".bundle")).First());
            }
            // If it's not a bundle or a jcpkg, show the prompt for the user to select an image
            else
            {
                ImageSelector ImageSelector = new ImageSelector(log, this);
                viewContainer.SetView(ImageSelector);
            }
        }

        public void ExitApplication()
        {
            viewContainer.Close();
        }

        /// <summary>
        /// Performs all the validations necessary before kicking off the import process.
        /// </summary>
        public void InitializePackageImport(string PackageFile)
        {
            try
            {
                // The Importer constructor opens and reads the whole package, so unreadable files
                // or bad metadata end up in the catch below.
                importer = new Importer(PackageFile, log);

                // If the package has already been installed, prompt the user to confirm if they wish to overwrite the existing package
                if (importer.IsPackageInstalled)
                {
                    viewContainer.SetView(new ReinstallPrompt(log, this));
                }
                else
                {
                    StartImport();
                }
            }
            catch (Exception e)
            {
                log.LogException(e);
                viewContainer.SetView(new ExceptionView(log.LogFile, e));
            }
        }

        public void StartImport()
        {
            // Start importing the image(s)
            PackageImportControl packageImportControl = new PackageImportControl(log, importer);
            // Creating this control subscribes it to Finished, which has to happen before the
            // import thread starts.
            viewContainer.SetView(packageImportControl);

            // ImportPackage raises Exception without a null check, so this handler must be
            // attached before the thread starts.
            importer.Exception += Importer_Exception;

            Thread importThread = new Thread(ImportThread);
            importThread.SetApartmentState(ApartmentState.STA);
            importThread.Start();
        }
        /// <summary>
        /// Runs off the UI thread; results come back only through the Finished and Exception
        /// events.
        /// </summary>
        private void ImportThread()
        {
            importer.ImportPackage();
        }

        /// <summary>
        /// Handles the exception event from <see cref="Importer.Exception"/>, so we can cleanly notify the user about the error.
        /// </summary>
        private void Importer_Exception(object sender, ExceptionEventArgs e)
        {
            // Since this is happening in the back-end, marshal the result to the UI thread so the application doesn't crash
            viewContainer.Dispatcher.BeginInvoke(new Action(() =>
            {
                log.LogException(e.Exception);
                viewContainer.SetView(new ExceptionView(log.LogFile, e.Exception));
            }));
        }
    }
}
