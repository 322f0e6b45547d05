/*
 * Looks up localized strings through the resource manager, using a culture held on one shared
 * instance. Setting a different culture updates that field and Resource.Culture, then raises
 * PropertyChanged once. Setting the same culture again changes nothing and raises no event.
 */
namespace Evvedor.Ui
{
    using System.ComponentModel;
    using System.Globalization;
    using Evvedor.Ui.Properties;

    /// <summary>
    /// Translates resource keys into the text of the current culture; text that is no key is
    /// returned as it is.
    /// </summary>
    public class TranslationSource : INotifyPropertyChanged
    {
        private CultureInfo currentCulture = CultureInfo.CurrentUICulture;

        public static TranslationSource Instance { get; } = new TranslationSource();

        public event PropertyChangedEventHandler PropertyChanged;

        public string this[string key]
        {
            get
            {
                if (string.IsNullOrEmpty(key))
                {
                    return key;
                }
                return Resource.ResourceManager.GetString(key, this.currentCulture) ?? key;
            }
        }

        public CultureInfo CurrentCulture
        {
            get => this.currentCulture;
            set
            {
                if (!Equals(this.currentCulture, value))
                {
                    this.currentCulture = value;
                    Resource.Culture = value;
                    // An empty property name tells WPF bindings that every property changed, the
                    // indexer included, so all bound translated text is read again in the new
                    // culture.
                    this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(string.Empty));
                }
            }
        }
    }
}
