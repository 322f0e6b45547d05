/*
 * Exercises pieces of the setup helper library directly, without an engine process. It covers
 * parameter mapping from command-line arguments, a DNS-name length launch condition checked
 * against a mocked environment, and SQL instance-name validation. It also covers loading bundle
 * metadata from a file written beside the assembly, and the HTML-to-XAML conversion used for
 * condition messages.
 */
using System;
using System.IO;
using System.Linq;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.Engines;
using JALBERIO.Setup.Stick.Helpers;
using JALBERIO.Setup.Stick.LaunchConditions;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.Testing;
using JALBERIO.Setup.Stick.Validation;
using Xunit;

namespace JALBERIO.Setup.Stick.Tests
{
    public class StickTests
    {
        [Fact]
        public void RepeatedSwitchIsRefused()
        {
            // Map walks the argument array as switch and value pairs; the second /PDIR makes the
            // collection throw instead of keeping either value.
            var refused = Assert.Throws<DuplicateParameterException>(() => new ParameterCollection(new TestEngine()) { new StringParameter("PDIR") }.Map(new[] { "/PDIR", "x", "/PDIR", "y" }));
            Assert.Equal("More than one value specified for Parameter /PDIR!", refused.Message);
        }

        [Fact]
        public void DnsNameLongerThanAllowedFailsTheLaunchCondition()
        {
            // The mocked host name is 21 characters long, so a limit of 15 fails and a limit of 21
            // passes, which shows that a name exactly at the limit is accepted.
            var environment = new EnvironmentMock(new Version(10, 0), true, true, "a-very-long-host-name", null, null, 0, false, false, new Version(4, 8));
            Assert.False(new DnsNameLength(new TraceLog(), environment, 15).IsConditionMet());
            Assert.True(new DnsNameLength(new TraceLog(), environment, 21).IsConditionMet());
        }

        [Fact]
        public void SqlCredentialWithBadInstanceNameFailsValidation()
        {
            // A semicolon in the server name is rejected and reported under the ServerName key,
            // while an instance name containing a backslash passes.
            var result = new SqlCredential("db1;drop").TryValidate();
            Assert.False(result.IsSuccess);
            Assert.Contains(result.Results, x => x.Key == "ServerName");
            Assert.True(new SqlCredential(@"db1\SQLEXPRESS").TryValidate().IsSuccess);
        }

        [Fact]
        public void PayloadOfASkippedPackageTypeDoesNotStopTheBundleLoad()
        {
            // LoadBundle reads the file beside the Stick assembly; the Msu package is skipped, its payload comes first.
            var file = Path.Combine(Path.GetDirectoryName(typeof(BootstrapperApplicationData).Assembly.Location), "BootstrapperApplicationData.xml");
            // Server's payload carries a DownloadUrl, and the assertions below expect Server alone
            // to be loaded as a package and marked downloadable.
            File.WriteAllText(file, "<BootstrapperApplicationData xmlns=\"http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData\">"
                + "<WixPackageProperties Package=\"Server\" PackageType=\"Msi\" DisplayName=\"Server\" />"
                + "<WixPackageProperties Package=\"KB1\" PackageType=\"Msu\" DisplayName=\"Update\" />"
                + "<WixPayloadProperties Payload=\"kb1.msu\" Package=\"KB1\" DownloadUrl=\"http://127.0.0.1/kb1.msu\" />"
                + "<WixPayloadProperties Payload=\"server.msi\" Package=\"Server\" DownloadUrl=\"http://127.0.0.1/server.msi\" />"
                + "</BootstrapperApplicationData>");
            var data = new BootstrapperApplicationData();
            try
            {
                data.LoadBundle();
            }
            finally
            {
                // The file is deleted in finally so that a failed load does not leave it behind
                // for the next run to read.
                File.Delete(file);
            }
            Assert.Equal("Server", Assert.Single(data.Packages).Id);
            Assert.True(data.Packages[0].IsDownloadable);
        }

        [Fact]
        public void ConditionalMessageHtmlBecomesFlowDocumentXaml()
        {
            // The expected text shows the mapping: b becomes Bold, ul and li become a Disc List of
            // ListItems, a becomes a Hyperlink with NavigateUri, br becomes LineBreak, and &nbsp;
            // becomes U+00A0 inside a Run.
            var xaml = HtmlToXamlConverter.ConvertHtmlToXaml("Needs <b>SQL&nbsp;2019</b><ul><li>one</li><li>two</li></ul><p>See <a href=\"http://x/\">x</a><br>end</p>", true);
            Assert.Equal("<FlowDocument xmlns=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation\"><Paragraph><Run>Needs </Run><Bold><Run>SQL\u00a02019</Run></Bold></Paragraph>"
                + "<List MarkerStyle=\"Disc\"><ListItem><Paragraph><Run>one</Run></Paragraph></ListItem><ListItem><Paragraph><Run>two</Run></Paragraph></ListItem></List>"
                + "<Paragraph><Run>See </Run><Hyperlink NavigateUri=\"http://x/\"><Run>x</Run></Hyperlink><LineBreak /><Run>end</Run></Paragraph></FlowDocument>", xaml);
        }
    }
}
