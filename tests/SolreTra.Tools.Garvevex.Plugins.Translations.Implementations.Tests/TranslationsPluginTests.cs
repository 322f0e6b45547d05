/*
 * Writes a small EN-US translation folder to a temp directory and reads it through
 * TranslationsPlugin, using a file source over the disk. File 8 holds key=value lines whose key is
 * set.term. setsizes.properties gives each set's size as ID<set>=<size>. The tests expect set
 * 815's terms and its size of 40, a line split only at its first '=', and null for an unknown
 * locale or set.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SolreTra.Tools.Plugins.Files;
using Xunit;

namespace SolreTra.Tools.Garvevex.Plugins.Translations.Implementations.Tests
{
    public sealed class TranslationsPluginTests : IDisposable
    {
        private readonly string root = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        private readonly IFileSource files;

        public TranslationsPluginTests()
        {
            Directory.CreateDirectory(Path.Combine(root, "EN-US"));
            // Terms of sets 800, 81, 815 and 816 share one file. Set 815 has terms 1 and 2, and
            // term 2's value "a=b" itself contains '='.
            File.WriteAllLines(Path.Combine(root, "EN-US", "8"), new[] { "800.815=x", "81.1=Other", "815.1=Hello", "815.2=a=b", "816.1=Next" });
            File.WriteAllLines(Path.Combine(root, "setsizes.properties"), new[] { "ID81=3", "ID815=40" });
            files = new DiskSource(new DirectoryInfo(root));
        }

        public void Dispose() => Directory.Delete(root, true);

        [Fact]
        public void GivesTheTextOfATermOfATranslationSet()
        {
            var source = new TranslationsPlugin().GetTranslationSource("en-us", files);
            var set = source.GetSet(815);

            Assert.Equal("Hello", set.Get(1));
            Assert.Equal("a=b", set.Get(2));
            Assert.False(set.Contains(3));
            Assert.Equal(40, set.Size);
            Assert.True(source.Contains(815));
            // Set 81 has both a term line and a size line, yet the source is expected not to
            // contain it.
            Assert.False(source.Contains(81));
        }

        [Fact]
        public void AnUnknownSetOrLocaleGivesNull()
        {
            var plugin = new TranslationsPlugin();

            Assert.Null(plugin.GetTranslationSource("de-DE", files));
            // The locale is looked up here as "EN-US" and above as "en-us", and both resolve. Set
            // 817 has no lines, so GetSet returns null.
            Assert.Null(plugin.GetTranslationSource("EN-US", files).GetSet(817));
            Assert.Equal(new[] { "EN-US" }, plugin.GetSupportedLocales(files));
        }

        /// <summary>
        /// Presents one disk directory as both the file source and its root. Subdirectories and
        /// files are wrapped anew on each enumeration.
        /// </summary>
        private sealed class DiskSource : IFileSource, IDirectory
        {
            private readonly DirectoryInfo dir;
            public DiskSource(DirectoryInfo dir) => this.dir = dir;
            public IDirectory Root => this;
            public string Name => dir.Name;
            public IEnumerable<IDirectory> Directories => dir.GetDirectories().Select(d => new DiskSource(d));
            public IEnumerable<IFile> Files => dir.GetFiles().Select(f => new DiskFile(f));
        }

        private sealed class DiskFile : IFile
        {
            private readonly FileInfo file;
            public DiskFile(FileInfo file) => this.file = file;
            public string Name => file.Name;
            /// <summary>
            /// Each call opens a new read-only stream, which the caller must dispose.
            /// </summary>
            public Stream Open() => file.OpenRead();
        }
    }
}
