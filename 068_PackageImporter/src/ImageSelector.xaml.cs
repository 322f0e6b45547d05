using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;

namespace PackageImporter
{
    /// <summary>
    /// Interaction logic for ImageSelector.xaml
    /// </summary>
    public partial class ImageSelector : System.Windows.Controls.UserControl
    {
        private Log log;
        private Controller controller;

        public ImageSelector(Log log, Controller controller)
        {
            InitializeComponent();
            this.log = log;
            this.controller = controller;
        }

        private void BtnBrowse_Click(object sender, RoutedEventArgs e)
        {
            // .zip is accepted here as a legacy package, alongside .jcpkg and .bundle.
            System.Windows.Forms.OpenFileDialog OpenFileDialog = new System.Windows.Forms.OpenFileDialog
            {
                Filter = "All (*.jcpkg,*.bundle,*.zip)|*.jcpkg;*.bundle;*.zip" +
                    "|Dranotra Controls Packages (*.jcpkg)|*.jcpkg" +
                    "|Dranotra Controls Bundles (*.bundle)|*.bundle" +
                    "|Legacy Packages (*.zip)|*.zip"
            };

            // Let the user pick the file to open
            if (OpenFileDialog.ShowDialog() == DialogResult.OK)
            {
                // Clear out the textbox and message
                txtPhysicalPath.Text = string.Empty;

                // If file is valid, fill in the textbox
                if (Validate(OpenFileDialog.FileName))
                {
                    txtPhysicalPath.Text = OpenFileDialog.FileName;
                }
            }
        }

        private void BtnImport_Click(object sender, RoutedEventArgs e)
        {
            // Validated again because the box is editable and the file may have changed since
            // browsing.
            if (Validate(txtPhysicalPath.Text))
            {
                controller.InitializePackageImport(txtPhysicalPath.Text);
            }
        }

        /// <summary>
        /// Makes sure the selected image is valid. 
        /// </summary>
        /// <returns>True if valid, false otherwise.</returns>
        private bool Validate(string path)
        {
            // Reset validation message
            SetValidationMessage(string.Empty);
            
            // Make sure file exists
            if (!System.IO.File.Exists(path))
            {
                SetValidationMessage("File does not exist");
                return false;
            }
            // Make sure extension is valid
            if (!path.EndsWith(".bundle") && !path.EndsWith(".jcpkg") && !path.EndsWith(".zip"))
            {
                SetValidationMessage("Incorrect file type");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Updates what message is shown to the user in the UI about why the current image is not valid
        /// </summary>
        public void SetValidationMessage(string message)
        {
            // Queued on the dispatcher; an empty message clears the text without writing to the
            // log.
            this.Dispatcher.BeginInvoke(new System.Action(() =>
            {
                if (!string.IsNullOrEmpty(message))
                {
                    log.LogMessage("Image selection validation failed: " + message);
                }
                tbkValidationMessage.Text = message;
            }));
        }
    }
}
