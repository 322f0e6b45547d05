/*
 * Stores two per-user settings in a small XML file under the local application data folder: the
 * preferred UI culture and the accepted software-terms version. It also lists the cultures the
 * application can offer. Each read or write loads the document into _xDocument through LoadFile,
 * touches one child element of the AppSettings root, and drops the document through CloseFile in a
 * finally block. LoadFile repairs the file as it goes: a missing file is created from the
 * template, and an unparsable file or one with the wrong root is deleted and recreated, which also
 * sets UserProfile.IsCultureInvalid. Values read are cached in fields, and each save writes the
 * file before it updates those caches and the copy held by UserProfile.CultureSetting.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using Evvedor.Common.Configuration;
using Evvedor.Common.Logging;
using Evvedor.Common.Logging.Impl;
using Evvedor.Ui.Constants;
using Evvedor.Ui.Utility;

namespace Evvedor.Ui.CultureSettings
{
    /// <summary>
    /// This class provides culture settings related methods.
    /// This has methods to save and retrieve culture settings.
    /// The settings saved are current culture, accepted software terms version. 
    /// </summary>
    public class CultureSetting
    {
        /// <summary>
        /// Logger obtained once in the constructor and used by every method for trace, warning and
        /// error entries.
        /// </summary>
        private readonly ILogger _logWriter;
        /// <summary>
        /// Supplies the installed language list that GetSamSupportedCulture starts from.
        /// </summary>
        private readonly LanguageHelper _languageHelper;
        /// <summary>
        /// Cache for the AcceptedSoftwareTermsVersion getter; it stays empty until a non-blank
        /// value is read or saved.
        /// </summary>
        private string _acceptedSoftwareTermsVersion = string.Empty;
        /// <summary>
        /// Cache for the UserLanguagePreference getter, filled the same way as the terms-version
        /// cache.
        /// </summary>
        private string _userLanguagePreference = string.Empty;
        /// <summary>
        /// Document for the current operation only; it is set by LoadFile and nulled by CloseFile,
        /// so any code that uses it must call LoadFile first.
        /// </summary>
        private XDocument _xDocument;

        /// <summary>
        /// Constructor
        /// </summary>
        public CultureSetting()
        {
            _logWriter = Logger.Instance();
            _languageHelper = new LanguageHelper();
        }

        /// <summary>
        /// Gets or sets Accepted Software Terms Version
        /// </summary>
        public string AcceptedSoftwareTermsVersion
        {
            get
            {
                // A blank cache is not trusted, so an empty or missing element makes every later
                // get read the file again.
                if (!string.IsNullOrWhiteSpace(_acceptedSoftwareTermsVersion))
                {
                    return _acceptedSoftwareTermsVersion;
                }

                try
                {
                    // LoadFile may create or reset the file, so even the first read of a fresh
                    // profile finds an AppSettings root with empty child elements.
                    LoadFile();
                    var root = _xDocument.Root;
                    if (root != null)
                    {
                        var keyElement =
                            root.Elements(
                                    SamConstants.AcceptedSoftwareTermsVersionXmlTagName)
                                .FirstOrDefault();
                        // Only the first matching element counts, and a missing element gives an
                        // empty string rather than null.
                        _acceptedSoftwareTermsVersion = keyElement == null ? string.Empty : keyElement.Value;
                    }
                }
                catch
                {
                    // Any failure, including one that LoadFile rethrows, is swallowed here and
                    // reported as an empty version.
                    _acceptedSoftwareTermsVersion = string.Empty;
                }
                finally
                {
                    // Runs on success and on failure, so no loaded document is kept between calls.
                    CloseFile();
                }

                return _acceptedSoftwareTermsVersion;
            }

            private set => _acceptedSoftwareTermsVersion = value;
        }

        /// <summary>
        /// This property returns user language preference from culture setting XML
        /// </summary>
        public string UserLanguagePreference
        {
            get
            {
                // Same cached, self-repairing read as AcceptedSoftwareTermsVersion, but for the
                // UserCulture element.
                if (!string.IsNullOrWhiteSpace(_userLanguagePreference))
                {
                    return _userLanguagePreference;
                }

                try
                {
                    LoadFile();
                    var root = _xDocument.Root;
                    if (root != null)
                    {
                        var keyElement =
                            root.Elements(
                                    SamConstants.UserCultureXmlTagName)
                                .FirstOrDefault();
                        _userLanguagePreference = keyElement == null ? string.Empty : keyElement.Value;
                    }
                }
                catch
                {
                    _userLanguagePreference = string.Empty;
                }
                finally
                {
                    CloseFile();
                }

                return _userLanguagePreference;
            }

            private set => _userLanguagePreference = value;
        }

        /// <summary>
        /// Gets the App Software Terms Version from app.config
        /// </summary>
        public string AppSoftwareTermsVersion
        {
            get
            {
                // Read from application settings with an empty-string default, so a missing key
                // gives "" rather than null.
                return AppSettings.GetStringValue(
                    SamConstants.SoftwareTermsVersionKey,
                    string.Empty);
            }
        }

        /// <summary>
        /// Provides system current culture
        /// </summary>
        public string SystemCurrentCulture
        {
            get
            {
                // This is the UI culture of the current thread, not the preference stored in the
                // file.
                return CultureInfo.CurrentUICulture.Name;
            }
        }

        /// <summary>
        /// This method build initial structure of culture setting xml.
        /// </summary>
        private string CultureSettingsXmlTemplate
        {
            get
            {
                // Expands to
                // <AppSettings><UserCulture></UserCulture><AcceptedSoftwareTermsVersion></AcceptedSoftwareTermsVersion></AppSettings>,
                // which passes the root-name check in LoadFile.
                return string.Format("<{0}><{1}></{1}><{2}></{2}></{0}>",
                        SamConstants.CultureSettingsXmlRootTagName,
                        SamConstants.UserCultureXmlTagName,
                        SamConstants.AcceptedSoftwareTermsVersionXmlTagName);
            }
        }

        /// <summary>
        /// This property provides culture setting file path
        /// </summary>
        private string CultureSettingFilePath
        {
            get
            {
                // <LocalApplicationData>\CultureSettings.xml, one file per Windows user.
                // Path.Combine gives the same path on Windows, and a usable one under Mono.
                return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                       SamConstants.CultureSettingsFileName);
            }
        }

        /// <summary>
        /// This property determines if cultureSetting.xml exists or not
        /// </summary>
        private bool IsCultureSettingFileExists
        {
            // This check is made on every LoadFile call, so a file deleted between operations is
            // recreated on the next access.
            get { return File.Exists(CultureSettingFilePath); }
        }

        /// <summary>
        /// This method provides all languages supported by SAM.
        /// </summary>
        public IDictionary<string, string> GetSamSupportedCulture()
        {
            // en-US is the fallback culture, and the method also guarantees that it appears in the
            // list it returns.
            CultureInfo culture = new CultureInfo(SamConstants.DefaultCulture);
            IDictionary<string, string> langPair = _languageHelper.GetLanguages();
            // When no language resources are found, the user culture is forced to en-US, and the
            // list returned below then holds en-US alone.
            if (langPair == null || langPair.Count == 0)
            {
                _logWriter.Trace(SamConstants.CultureSettingValidateUserCulture,
                    SamConstants.NoResourceFileFound);
                langPair = new Dictionary<string, string>();
                UserProfile.CurrentUserCulture = culture;
            }

            //Default culture en-US should be present in the list
            if (!langPair.ContainsKey(culture.Name))
            {
                // For example, a helper result of only de-DE becomes de-DE plus en-US, where the
                // en-US value is its native name.
                langPair.Add(culture.Name, culture.NativeName);
            }

            return langPair;
        }

        /// <summary>
        /// Shows a warning on if selected culture doesn't have resource file available.
        /// The default language will be loaded to Software Manager
        /// </summary>
        /// <param name="culture">culture</param>
        public void ShowInvalidCultureWarning(string culture)
        {
            // Only logs the culture name and sets a flag; the fallback to the default language is
            // left to code that reads UserProfile.IsCultureInvalid.
            _logWriter.Warning(
                SamConstants.CultureSettingShowInvalidCultureWarning,
                string.Format(SamConstants.NoResourceFileInvalidCulture,
                    culture));
            // The same flag is also set by RestoreDefaultSettings, so it does not tell a bad
            // culture apart from a reset file.
            UserProfile.IsCultureInvalid = true;
        }

        /// <summary>
        /// This method returns all existing language in the file path
        /// </summary>
        /// <returns>Observable Collection</returns>
        public ObservableCollection<KeyValuePair<string, string>> GetAllLanguage()
        {
            ObservableCollection<KeyValuePair<string, string>> cultureCollection =
                new ObservableCollection<KeyValuePair<string, string>>();
            try
            {
                // Any exception from building the list, including the forced en-US setting, is
                // handled by the catch below.
                var installedCultures = GetSamSupportedCulture();

                foreach (var pair in installedCultures)
                {
                    // The display text is rebuilt from the key with a new CultureInfo, so the
                    // dictionary's own values are not used, and a key that is not a valid culture
                    // name throws here.
                    cultureCollection.Add(new KeyValuePair<string, string>(pair.Key,
                        new CultureInfo(pair.Key).NativeName));
                }
            }
            catch (Exception ex)
            {
                // The collection is not cleared first, so entries added before the failure remain,
                // and the current user culture is added after them.
                _logWriter.Trace(SamConstants.CultureSettingGetAllLanguage, ex.Message);
                cultureCollection.Add(new KeyValuePair<string, string>(UserProfile.CurrentUserCulture.Name,
                    UserProfile.CurrentUserCulture.NativeName));
            }

            return cultureCollection;
        }

        /// <summary>
        /// This method saves selected User Display Language Preference into CultureSettings.XML
        /// </summary>
        /// <param name="cultureInfoName">cultureInfoName</param>
        public void SaveUserDisplayLanguagePreference(string cultureInfoName)
        {
            try
            {
                // Unlike the getters, the save methods have no catch, so failures from LoadFile,
                // Save or CultureInfo reach the caller.
                LoadFile();
                var keyElement = _xDocument.Root.Elements(SamConstants.UserCultureXmlTagName)
                    .FirstOrDefault();
                if (keyElement == null)
                {
                    _xDocument.Root.Add(new XElement(SamConstants.UserCultureXmlTagName,
                        cultureInfoName));
                }
                else
                {
                    keyElement.Value = cultureInfoName;
                }

                // The file is written before either cache changes, so a failed write leaves the
                // in-memory preference untouched.
                Save();
                // Updates this instance's cache, then the instance held by UserProfile, which may
                // be a different object that would otherwise keep serving its old cached value.
                UserLanguagePreference = cultureInfoName;
                UserProfile.CultureSetting.UserLanguagePreference = cultureInfoName;
                // An invalid culture name throws here, after the file and both caches already hold
                // the new name.
                UserProfile.CurrentUserCulture = new CultureInfo(cultureInfoName);
            }
            finally
            {
                // Releases the document whether the save succeeded or threw.
                CloseFile();
            }
        }

        /// <summary>
        /// This method saves Accepted Software Terms Version into CultureSettings.XML
        /// </summary>
        /// <param name="version">version</param>
        public void SaveAcceptedSoftwareTermsVersion(string version)
        {
            try
            {
                // Same load, update and save order as SaveUserDisplayLanguagePreference, but for
                // the AcceptedSoftwareTermsVersion element, with no culture change afterwards.
                LoadFile();
                var keyElement =
                    _xDocument.Root.Elements(SamConstants.AcceptedSoftwareTermsVersionXmlTagName)
                        .FirstOrDefault();
                if (keyElement == null)
                {
                    _xDocument.Root.Add(new XElement(SamConstants.AcceptedSoftwareTermsVersionXmlTagName,
                        version));
                }
                else
                {
                    keyElement.Value = version;
                }

                // Both caches are updated only after this write succeeds.
                Save();
                AcceptedSoftwareTermsVersion = version;
                UserProfile.CultureSetting.AcceptedSoftwareTermsVersion = version;
            }
            finally
            {
                CloseFile();
            }
        }

        /// <summary>
        /// To create CultureSetting.xml with default settings
        /// </summary>
        private void CreateFileWithDefaultSettings()
        {
            try
            {
                // The created handle is closed before WriteAllText opens the path again, which
                // replaces the empty file with the template.
                var fileStream = File.Create(CultureSettingFilePath);
                fileStream.Close();
                fileStream.Dispose();
                File.WriteAllText(CultureSettingFilePath, CultureSettingsXmlTemplate);
            }
            catch (Exception ex)
            {
                _logWriter.Trace(SamConstants.CultureSettingCreateCultureSettings,
                    ex.Message);
                // Logs and rethrows, so a failure to create the file reaches LoadFile's callers.
                throw;
            }
        }

        /// <summary>
        /// To delete the CultureSetting.xml
        /// </summary>
        private void DeleteCultureSettingsFile()
        {
            try
            {
                // Deleting a file that does not exist does not throw, so a reset also works when
                // the file vanished in between.
                File.Delete(CultureSettingFilePath);
            }
            catch (Exception ex)
            {
                _logWriter.Trace(SamConstants.CultureSettingDeleteCultureSettingsFile, ex.Message);
                throw;
            }
        }

        /// <summary>
        /// This method deletes the exiting culture setting file and creates default settings file.
        /// </summary>
        private void RestoreDefaultSettings()
        {
            // Deletes before recreating, so the bad content is fully replaced by the template.
            DeleteCultureSettingsFile();
            CreateFileWithDefaultSettings();
            _logWriter.Warning(
                SamConstants.CultureSettingLoadFile,
                "The culture setting was invalid and has been reset.",
                null);
            // Marks the culture as invalid because the stored preference was lost in the reset.
            UserProfile.IsCultureInvalid = true;
        }

        /// <summary>
        /// To load CultureSetting.xml file
        /// </summary>
        private void LoadFile()
        {
            try
            {
                // A missing file is created from the template before loading, so a first run loads
                // empty settings instead of failing.
                if (!IsCultureSettingFileExists)
                {
                    CreateFileWithDefaultSettings();
                }

                // XDocument.Load reads the whole file and closes it, so _xDocument keeps no file
                // handle afterwards.
                _xDocument = XDocument.Load(CultureSettingFilePath);
            }
            catch (XmlException ex)
            {
                // Checks for a missing root element by exact message text, which only picks which
                // log entry to write; both branches then reset the file.
                if (ex.Message.Equals(SamConstants.RootElementMissingXmlExceptionMessage))
                {
                    _logWriter.Error(
                        SamConstants.CultureSettingLoadFile,
                        string.Format(
                            SamConstants.RootElementMissingInCultureSettingFileLogMessage,
                            SamConstants.CultureSettingsXmlRootTagName,
                            SamConstants.CultureSettingsFileName),
                        null);
                }
                else
                {
                    _logWriter.Error(SamConstants.CultureSettingLoadFile, ex.Message);
                }

                RestoreDefaultSettings();
                // The retry loads the freshly written template; if the reset itself fails, it
                // throws and ends the recursion instead.
                LoadFile();
            }
            catch (IOException ex)
            {
                // the process cannot access the file because it is being used by another process
                if (ex.HResult.Equals(-2147024864))
                {
                    FileStream fileStream = null;
                    try
                    {
                        // Opens read-only with FileShare.ReadWrite so that another process holding
                        // the file open does not block this read.
                        fileStream = new FileStream(
                            CultureSettingFilePath,
                            FileMode.Open,
                            FileAccess.Read,
                            FileShare.ReadWrite);

                        using (var streamReader = new StreamReader(fileStream))
                        {
                            // An XmlException thrown here is not caught by the XmlException clause
                            // above, because it is raised inside a catch block, so it propagates
                            // to the caller.
                            _xDocument = XDocument.Load(streamReader);
                        }
                    }
                    finally
                    {
                        if (fileStream != null)
                        {
                            fileStream.Dispose();
                        }
                    }
                }
                else
                {
                    // Any other IO failure is logged and rethrown without attempting a reset.
                    _logWriter.Error(SamConstants.CultureSettingLoadFile, ex.Message, null);
                    throw;
                }
            }
            catch (Exception ex)
            {
                _logWriter.Error(SamConstants.CultureSettingLoadFile,
                    ex.Message, null);
                throw;
            }

            // Applies to both load paths; a well-formed file whose root is not AppSettings is
            // reset and loaded again.
            if (_xDocument.Root == null ||
                !_xDocument.Root.Name.LocalName.Equals(SamConstants.CultureSettingsXmlRootTagName))
            {
                _logWriter.Warning(
                    SamConstants.CultureSettingLoadFile,
                    string.Format(SamConstants.RootElementMismatchedInCultureSettingFileLogMessage,
                        SamConstants.CultureSettingsXmlRootTagName,
                        SamConstants.CultureSettingsFileName));
                // After the reset, the recursive call reads the template, whose root matches, so
                // the check passes on the second pass.
                RestoreDefaultSettings();
                LoadFile();
            }
        }

        /// <summary>
        /// To close CultureSetting.xml file
        /// </summary>
        private void CloseFile()
        {
            // This only drops the in-memory document, since no file stays open after loading.
            _xDocument = null;
        }

        private void Save()
        {
            try
            {
                // Overwrites the file with the current document, so it must run before CloseFile
                // clears _xDocument.
                _xDocument.Save(CultureSettingFilePath);
            }
            catch (Exception ex)
            {
                _logWriter.Error(SamConstants.CultureSettingSave,
                    ex.Message);
                throw;
            }
        }
    }
}
