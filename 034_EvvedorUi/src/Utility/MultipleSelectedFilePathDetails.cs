/*
 * Bindable record for one file in a multi-file selection, holding a serial number, the path and
 * the extension; setting any of them raises PropertyChanged through ViewModelBase.
 */
namespace Evvedor.Ui.Utility
{
    using Evvedor.Ui.ViewModel;

    public class MultipleSelectedFilePathDetails : ViewModelBase
    {
        private int serialNumber;
        private string filePath;
        private string extension;

        /// <summary>
        /// Runs through the setters, but no handler can be subscribed yet, so no notification
        /// reaches anyone during construction.
        /// </summary>
        public MultipleSelectedFilePathDetails(string filePath, string extension, int serialNumber)
        {
            this.SerialNumber = serialNumber;
            this.FilePath = filePath;
            this.Extension = extension;
        }

        public int SerialNumber
        {
            get
            {
                return this.serialNumber;
            }

            // Raises the notification on every set, even when the value is unchanged.
            set
            {
                this.serialNumber = value;
                this.OnPropertyChanged("SerialNumber");
            }
        }

        /// <summary>
        /// Gets or sets FilePath.
        /// </summary>
        public string FilePath
        {
            get
            {
                return this.filePath;
            }

            set
            {
                this.filePath = value;
                this.OnPropertyChanged("FilePath");
            }
        }

        public string Extension
        {
            get
            {
                return this.extension;
            }

            set
            {
                this.extension = value;
                this.OnPropertyChanged("Extension");
            }
        }
    }
}
