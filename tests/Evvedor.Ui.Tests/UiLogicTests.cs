/*
 * Tests the desktop UI's logic without showing any window: HTML-to-XAML conversion, version and
 * expiry ordering, CSV exports, mapping response codes to messages, archive extraction, and the
 * language, terms and proxy settings. Most tests call static helpers or freshly created objects
 * directly. The settings tests write a per-user settings file and temporary culture folders beside
 * the assembly, and remove them in finally blocks so each run starts from the same state. The
 * credential test writes to the machine's credential store under the proxy credential name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using Evvedor.Common.Dto.Services.DataContracts;
using Evvedor.Common.Logging;
using Evvedor.Common.Service;
using Evvedor.Ui;
using Evvedor.Ui.Comparer;
using Evvedor.Ui.CultureSettings;
using Evvedor.Ui.HtmlConverter;
using Evvedor.Ui.Properties;
using Evvedor.Ui.Services;
using Evvedor.Ui.Utility;
using Xunit;

namespace Evvedor.Ui.Tests
{
    public class UiLogicTests
    {
        /// <summary>
        /// The WPF presentation namespace the converter's output uses; the Elements and Element
        /// lookups below must be qualified with it.
        /// </summary>
        private static readonly XNamespace Xaml = "http://schemas.microsoft.com/winfx/2006/xaml/presentation";

        // Updates tab: the marketing note's HTML becomes the FlowDocument the note dialog shows.
        [Fact]
        public void MarketingNoteHtmlBecomesFlowDocument()
        {
            // The h2, the p and the ul become three top-level paragraphs: the heading is bold, the
            // anchor becomes a Hyperlink with NavigateUri, br becomes a LineBreak, and the list
            // item becomes a bullet-prefixed line.
            string xaml = HtmlToXamlConverter.ConvertHtmlToXaml(
                "<h2>New &amp; better</h2><p>Read <b>this</b> <a href=\"https://example.com/notes\">notes</a><br>end</p><ul><li>one</li></ul>", true);

            var paragraphs = XElement.Parse(xaml).Elements(Xaml + "Paragraph").ToList();
            Assert.Equal(3, paragraphs.Count);
            // The &amp; entity is decoded to a plain ampersand in the text.
            Assert.Equal("New & better", paragraphs[0].Value);
            Assert.Equal("Bold", (string)paragraphs[0].Attribute("FontWeight"));
            Assert.Equal("this", paragraphs[1].Element(Xaml + "Bold").Value);
            Assert.Equal("https://example.com/notes", (string)paragraphs[1].Element(Xaml + "Hyperlink").Attribute("NavigateUri"));
            Assert.NotNull(paragraphs[1].Element(Xaml + "LineBreak"));
            Assert.Equal("\u2022 one", paragraphs[2].Value);
        }

        [Fact]
        public void MarketingNoteWithUnclosedTagsAndScriptStaysWellFormed()
        {
            // The div closes over the still-open i and b tags, the script content must be dropped,
            // and a bare < in text must survive; XElement.Parse succeeding shows the output is
            // well-formed XML.
            string xaml = HtmlToXamlConverter.ConvertHtmlToXaml("<div><i>open <b>both</div><script>x<y</script>a < b", true);

            var document = XElement.Parse(xaml);
            Assert.Contains("open both", document.Value);
            Assert.DoesNotContain("x<y", document.Value);
            Assert.Contains("a < b", document.Value);
        }

        // Updates tab: the newest update is the highest version, part by part.
        [Fact]
        public void VersionsCompareNumericallyPartByPart()
        {
            var compare = new VersionCompare();
            // Parts compare as numbers, so 10 beats 9, and missing trailing parts count as zero,
            // so 2.0 equals 2.0.0.
            Assert.True(compare.Compare("1.10", "1.9") > 0);
            Assert.Equal(0, compare.Compare("2.0", "2.0.0"));
            // In descending order, 3.0.1 comes before 3.0 because of its extra part, and 2.10
            // before 2.9 by numeric comparison.
            Assert.Equal(new[] { "3.0.1", "3.0", "2.10", "2.9" }, new[] { "2.9", "3.0", "2.10", "3.0.1" }.OrderByDescending(v => v, compare));
        }

        // Licenses tab: sorting by Expires puts texts that are no date first and Never last.
        [Fact]
        public void ExpiresSortByDateWithNeverLast()
        {
            // Texts that are not dates sort first, real dates follow in calendar order, and Never
            // sorts after every date.
            var sorted = new[] { "Never", "2025-Mar-01", "N/A", "2024-Dec-31" }.OrderBy(e => e, new ExpiresCompare()).ToList();
            Assert.Equal(new[] { "N/A", "2024-Dec-31", "2025-Mar-01", "Never" }, sorted);
        }

        // License details: CSV export of an active licence (key padded, fields with commas quoted).
        [Fact]
        public void LicenseDetailsExportRowsMatchTheHeader()
        {
            var active = new List<ActiveLicenseDetails>
            {
                new ActiveLicenseDetails { ProductKey = "AB12", SKU = "S-1", ActivationId = "A1", LicenseType = "commerce", ActivatedOn = "not a date", RequestorId = "Portal" }
            };

            // The product name contains a comma, so it must be quoted in the CSV row.
            var rows = active.ToExportTemplate("Tool, Pro", "Core 1.0").ToList();
            // Splitting on the quote-comma that ends the quoted product name, then on commas,
            // yields the 16 remaining fields. Index 3 is the group, 4 holds 1, 5 is the localised
            // licence type, 6 the masked key and 13 the activation id.
            string[] fields = rows.Single().ToCsv().Split(new[] { "\"," }, StringSplitOptions.None)[1].Split(',');

            Assert.StartsWith("\"Tool, Pro\",Core 1.0,", rows.Single().ToCsv());
            Assert.Equal(16, fields.Length);
            Assert.Equal(Resource.SAM_LicenseDetailsGroup_Active, fields[3]);
            Assert.Equal("1", fields[4]);
            Assert.Equal(Resource.commerce, fields[5]);
            Assert.Equal("AB12*******", fields[6]);
            Assert.Equal("A1", fields[13]);
        }

        [Fact]
        public void LicenseDetailsExportOfNoLicencesGivesOnePlaceholderRow()
        {
            // An empty list still exports one row, so the Expired group appears with licence type
            // None.
            var row = new List<ExpiredLicenseDetails>().ToExportTemplate("Tool", "Core 1.0").Single();
            Assert.Equal(Resource.SAM_LicenseDetailsGroup_Expired, row.Group);
            Assert.Equal(Resource.None, row.LicenseType);
        }

        // Licence service errors: a response code becomes the user's message; unknown codes the general one.
        [Fact]
        public void ResponseCodesMapToUserMessages()
        {
            // Codes are passed as their decimal strings, the enum value cast to int and formatted.
            Assert.Equal(Resource.SAM_USERMSG_ACTIVATE_PKEY_INVALID, UserNotification.GetNotification(((int)ServerMessageCodes.CLCResponseCodes.ActivatePKeyInvalid).ToString()));
            Assert.Equal(Resource.SAM_UPDATESERVICENOT_RUNNING, UserNotification.GetNotification("1206"));
            // Text that is not a known code falls back to the unexpected-error message.
            Assert.Equal(Resource.SAM_USERMSG_UNEXPECTED_PROCESS_ERROR, UserNotification.GetNotification("not a code"));
            // With the second argument true, the same kind of code maps to a different message,
            // here the file-read error for bad activation content.
            Assert.Equal(Resource.SAM_ValidationMsgActivateionFileReadError,
                UserNotification.GetNotification(((int)ServerMessageCodes.CLCResponseCodes.InvalidActivationFileContentError).ToString(), true));
        }

        // Offline activation: activation texts are read from a .zip, also from a .gz inside it;
        // other files are reported as not usable.
        [Fact]
        public void ActivationFilesAreReadFromArchives()
        {
            string folder = Path.Combine(Path.GetTempPath(), "evvui-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                // The extractor unpacks into the temp folder under the archive's name: a name of its own per run.
                string zipPath = Path.Combine(folder, "licences-" + Guid.NewGuid().ToString("N") + ".zip");
                using (var zip = ZipFile.Open(zipPath, ZipArchiveMode.Create))
                {
                    // Write disposes each entry stream; in Create mode a zip archive allows only
                    // one open entry at a time, so each must be closed before the next is created.
                    Write(zip.CreateEntry("first.txt").Open(), Encoding.UTF8.GetBytes("ACTIVATION-ONE"));
                    Write(zip.CreateEntry("readme.pdf").Open(), new byte[] { 1 });
                    // This entry's bytes are gzip-compressed, so its text can only be recovered if
                    // the extractor decompresses the nested .gz.
                    using (var gz = new GZipStream(zip.CreateEntry("second.txt.gz").Open(), CompressionMode.Compress))
                    {
                        Write(gz, Encoding.UTF8.GetBytes("ACTIVATION-TWO"));
                    }
                }

                var extractor = new ArchiveExtractor(new NullLogger());
                var contents = extractor.ExtractAndListFiles(zipPath).ToList();

                // Extraction order is not fixed, so the contents are sorted before comparing.
                Assert.Equal(new[] { "ACTIVATION-ONE", "ACTIVATION-TWO" }, contents.OrderBy(c => c));
                // The pdf is not taken as activation text; it goes into the invalid list with its
                // file name in FeatureName.
                Assert.Equal("readme.pdf", extractor.InvalidFileLicenseActivate.Single().FeatureName);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        // License history export: values with commas or quotes are quoted.
        [Fact]
        public void HistoryCsvQuotesValues()
        {
            var csv = new CsvExport();
            csv.AddRow();
            csv["Product"] = "Tool \"X\", Pro";
            csv["Action"] = "Activated";
            // Embedded quotes are doubled and the field is quoted because of its comma; each line,
            // the header included, ends with a trailing comma before the newline.
            Assert.Equal("Product,Action," + Environment.NewLine + "\"Tool \"\"X\"\", Pro\",Activated," + Environment.NewLine, csv.Export());
        }

        // Settings, language: the languages offered are en-US and the culture-named folders beside the
        // program; the chosen one is saved for the user and read back.
        [Fact]
        public void LanguagesComeFromCultureFoldersAndTheChoiceIsSaved()
        {
            // The languages are found as folders beside the UI assembly, so the test creates its
            // folders there.
            string folder = Path.GetDirectoryName(typeof(LanguageHelper).Assembly.Location);
            string culture = Path.Combine(folder, "de-DE"), other = Path.Combine(folder, "notaculture");
            Directory.CreateDirectory(culture);
            Directory.CreateDirectory(other);
            try
            {
                // de-DE is offered because its folder name is a culture name; notaculture is a
                // folder too but is not offered.
                var languages = new CultureSetting().GetAllLanguage().Select(l => l.Key).ToList();
                Assert.Contains("de-DE", languages);
                Assert.Contains("en-US", languages);
                Assert.DoesNotContain("notaculture", languages);

                // Separate CultureSetting instances show the choice goes through the saved
                // settings file, which the finally block deletes.
                new CultureSetting().SaveUserDisplayLanguagePreference("de-DE");
                Assert.Equal("de-DE", new CultureSetting().UserLanguagePreference);
            }
            finally
            {
                Directory.Delete(culture);
                Directory.Delete(other);
                File.Delete(SettingsFile);
            }
        }

        // Software terms: the accepted version is kept for the user; the program starts without asking
        // only while it equals the version of its configuration.
        [Fact]
        public void AcceptedTermsVersionIsKept()
        {
            try
            {
                // With no settings file present, the accepted version reads as an empty string.
                Assert.Equal(string.Empty, new CultureSetting().AcceptedSoftwareTermsVersion);
                new CultureSetting().SaveAcceptedSoftwareTermsVersion("7");
                Assert.Equal("7", new CultureSetting().AcceptedSoftwareTermsVersion);
            }
            finally
            {
                File.Delete(SettingsFile);
            }
        }

        // Settings, proxy: stored proxy credentials that the licence service does not confirm are dropped.
        [Fact]
        public void ProxyCredentialsTheLicenceServiceCannotConfirmAreDropped()
        {
            CredentialUtility.SetCredentials("SMProxyCredentials", "user", "secret", CredentialManagement.PersistanceType.LocalComputer);

            Assert.False(CommonMethods.ValidateStoredCredentials());
            // After failed validation the stored username reads back empty, so the unconfirmed
            // entry no longer holds the saved user.
            Assert.Equal(string.Empty, CredentialUtility.GetCredential("SMProxyCredentials").Username);
        }

        // Settings, proxy: the typed proxy password is kept as its UTF-8 bytes.
        [Fact]
        public void ProxyPasswordBytesAreTheTypedText()
        {
            var password = new System.Security.SecureString();
            // é takes two bytes in UTF-8, so these seven characters must give eight bytes.
            foreach (var c in "s3creté")
            {
                password.AppendChar(c);
            }

            using (var wrapper = new SecureStringWrapper(password))
            {
                Assert.Equal(Encoding.UTF8.GetBytes("s3creté"), wrapper.ToByteArray());
            }
        }

        /// <summary>
        /// The per-user settings file that the language and terms tests write; their finally blocks
        /// delete it so each run starts without it.
        /// </summary>
        private static string SettingsFile => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CultureSettings.xml");

        private static void Write(Stream stream, byte[] data)
        {
            // Disposing the given stream closes the zip entry or gzip stream, which writes out the
            // data before the archive is closed.
            using (stream)
            {
                stream.Write(data, 0, data.Length);
            }
        }

        /// <summary>
        /// Discards every log call, so the extractor can run without any logging setup.
        /// </summary>
        private class NullLogger : ILogger
        {
            public void Error(string eventId, string message, params object[] parameters) { }
            public void Fatal(string eventId, string message, params object[] parameters) { }
            public void Info(string eventId, string message, params object[] parameters) { }
            public void MethodLog(string eventId, bool isStarting = true) { }
            public void Trace(string eventId, string message, params object[] parameters) { }
            public void Warning(string eventId, string message, params object[] parameters) { }
        }
    }
}
