using System;
using System.IO;
using System.Diagnostics;
using System.Text.RegularExpressions;
using System.Threading.Tasks;

namespace SolreTra.Garvevex.DataAccess.DataAccessSupport
{
    /// <summary>
    /// A wrapper to support incorporating SEPack into MST
    /// </summary>
    public class SEPackWrapper : IDisposable
    {
        #region Constants
        private const string SEPackExecutable = "sepack.exe";
        
        /// <summary>
        /// Initial buffer size for the intermediate file onto which packaging occurs..
        /// </summary>
        private const int BufferInitialSize = 256000;
        private const int ReturnSuccess = 0;
        private static readonly Regex UnsafeArgumentCharacters =
            new Regex(@"(\\*)""");
        #endregion

        #region Private Fields
        private MemoryStream packageBuffer;
        private FileStream outputStream;
        private int fileCount;
        private bool disposedValue;
        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the SEPackWrapper class
        /// </summary>
        /// <param name="packageFilePath"></param>
        public SEPackWrapper(string packageFilePath)
        {
            try
            {
                var fileInfo = new FileInfo(packageFilePath);
                if (fileInfo.Exists)
                {
                    fileInfo.Delete();
                }
                
                // Start with some reasonably-sized allocation
                packageBuffer = new MemoryStream(BufferInitialSize);
                // FileMode.Create truncates any file that survives the delete above; the file
                // stays open until WriteIndex or Dispose.
                outputStream = fileInfo.Open(FileMode.Create);
                fileCount = 0;
            }
            catch (Exception ex) when (ex is PathTooLongException || ex is NotSupportedException)
            {
                // Only path-format failures are mapped to ArgumentException; I/O and access errors
                // propagate unchanged.
                throw new ArgumentException("The path is not valid.", nameof(packageFilePath), ex);
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Adds a file to the intermediate package
        /// </summary>
        /// <param name="name">Name of the file to add</param>
        /// <param name="dataStream">A data stream from which to get the file data</param>
        public void AddFile(string name, Stream dataStream)
        {
            this.CheckState();

            var process = InvokeSEPack(
                new string[] { "-v", "-c", "-", "-n", name }
            );
            process.Start();
            // Error reading can only begin after Start; lines then arrive on a background thread
            // through RedirectStandardError.
            process.BeginErrorReadLine();

            DriveInputAndOutput(process, dataStream, packageBuffer);
            
            FinishProcess(process);

            this.fileCount++;
        }


        /// <summary>
        /// Creates a package file from the previously-added entries and writes the index to the file.
        /// </summary>
        /// <param name="name"></param>
        public void WriteIndex(string name)
        {
            this.CheckState();
            // With no entries, a placeholder file is packed so that the index step always has at
            // least one entry.
            if (this.fileCount == 0)
            {
                // Add a dummy file to allow operation
                this.AddFile("dummyDevice/0/0.0.0.0/file/bin", Stream.Null);
            }

            // Rewind the packageBuffer stream to copy it to the output file stream
            packageBuffer.Seek(0, SeekOrigin.Begin);


            // AddFile leaves packageBuffer positioned at its end, so the rewind above is needed,
            // or this step would read nothing.
            var process = InvokeSEPack(
                new string[] { "-v", "-x", "-", "-n", name }
            );
            process.Start();
            process.BeginErrorReadLine();

            DriveInputAndOutput(process, packageBuffer, outputStream);
            FinishProcess(process);

            // After this both streams are null, so any further AddFile or WriteIndex call fails in
            // CheckState with InvalidOperationException.
            Cleanup();
        }

        /// <summary>
        /// Ensures that the wrapper is in a correct state
        /// </summary>
        private void CheckState()
        {
            if (this.disposedValue)
            {
                throw new ObjectDisposedException("SEPackWrapper");
            }

            // The disposed check comes first, so a disposed wrapper reports
            // ObjectDisposedException rather than this.
            if (this.packageBuffer == null)
            {
                throw new InvalidOperationException("The package data stream is closed.");
            }
        }

        private void Cleanup()
        {
            if (this.packageBuffer != null)
            {
                this.packageBuffer.Close();
                this.packageBuffer = null;
            }
            if (this.outputStream != null)
            {
                this.outputStream.Close();
                this.outputStream = null;
            }
        }

        #endregion

        #region Static Methods

        private static void DriveInputAndOutput(Process process, Stream inputSource, Stream outputDestination)
        {
            // Standard output is drained on a separate task while input is written, so neither
            // pipe can fill and stall the tool while the other side waits.
            var outputTask = Task.Run(() => process.StandardOutput.BaseStream.CopyTo(outputDestination));
            inputSource.CopyTo(process.StandardInput.BaseStream);
            // Closing standard input is the only end-of-data signal the tool gets; without it the
            // output copy never completes.
            process.StandardInput.Close();
            // Waiting here ensures every output byte is in the destination before the caller
            // checks the exit code or reads the buffer.
            outputTask.Wait();
        }

        /// <summary>
        /// Escapes the arguments and joins them into a single command line
        /// </summary>
        /// <param name="args"></param>
        /// <returns>The escaped command line arguments</returns>
        internal static string EscapeArguments(string[] args)
        {
            string[] escapedArgs = new string[args.Length];
            for (int i = 0; i < args.Length; i++)
            {
                string s = args[i];
                // Double any backslashes that precede a quote, then insert a backslash before the quote
                escapedArgs[i] = UnsafeArgumentCharacters.Replace(s,
                    match => match.Groups[1].Value + match.Groups[1].Value + @"\""");

                // Surround the whole argument with quotes, if there are any spaces
                if (escapedArgs[i].Contains(" "))
                {
                    // Example: the argument a"b c becomes a\"b c, and because it contains a space
                    // it is then wrapped as "a\"b c".
                    escapedArgs[i] = @"""" + Regex.Replace(escapedArgs[i], @"\\+$", m => m.Value + m.Value) + @"""";
                }
            }

            return string.Join(" ", escapedArgs);
        }

        /// <summary>
        /// Prepares the invocation of SEPack as a Process
        /// </summary>
        /// <param name="args"></param>
        /// <returns>The prepared process that must be started</returns>
        private static Process InvokeSEPack(string[] args)
        {
            Process process = new Process();
            process.StartInfo.RedirectStandardInput = true;
            process.StartInfo.RedirectStandardOutput = true;
            process.StartInfo.FileName = GetSEPackPath();
            process.StartInfo.Arguments = EscapeArguments(args);
            // Redirecting the standard streams requires UseShellExecute to be false.
            process.StartInfo.UseShellExecute = false;
            process.StartInfo.CreateNoWindow = true;
            process.StartInfo.RedirectStandardError = true;
            process.ErrorDataReceived += RedirectStandardError;
            Trace.WriteLine(
                TraceLevel.Verbose,
                $"Invoking SEPack: { process.StartInfo.FileName } {process.StartInfo.Arguments}",
                nameof(SEPackWrapper),
                nameof(InvokeSEPack)
            );

            return process;
        }

        private static void FinishProcess(Process process)
        {
            // This is called only after output has been fully drained, so the wait cannot block on
            // a full pipe.
            process.WaitForExit();
            Trace.WriteLine(
                TraceLevel.Verbose,
                $"SEPack returned { process.ExitCode }",
                nameof(SEPackWrapper),
                nameof(FinishProcess)
            );

            // Any non-zero exit code throws, so a failed AddFile leaves fileCount unchanged.
            if (process.ExitCode != ReturnSuccess)
            {
                throw new SEPackException(process.ExitCode);
            }
        }

        private static void RedirectStandardError(object sendingProcess, DataReceivedEventArgs errData)
        {
            // A null Data marks the end of the error stream, and blank lines are not worth
            // logging.
            if (!string.IsNullOrEmpty(errData.Data))
            {
                Trace.WriteLine(
                    TraceLevel.Error, 
                    errData.Data, 
                    nameof(SEPackWrapper),
                    nameof(RedirectStandardError)
                );
            }
        }

        private static string GetSEPackPath()
        {
            return Path.Combine(Configuration.AssemblyPath, SEPackExecutable);
        }

        #endregion

        #region Exceptions

        /// <summary>
        /// Exception thrown when SEPack returns a non-zero value
        /// </summary>
        public class SEPackException : System.Exception
        {
            /// <summary>
            /// Initializes a new instance of the SEPackException class
            /// </summary>
            public SEPackException()
            {
            }

            /// <summary>
            /// Initializes a new instance of the SEPackException class with the
            /// given return code
            /// </summary>
            /// <param name="code">Return code SEPack.exe returned</param>
            public SEPackException(int code) : base($"SEPack.exe returned {code}")
            {
            }
        }

        #endregion

        #region IDisposable Support


        /// <summary>
        /// Releases all resources used by this instance
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    // Streams are released only on explicit disposal; the flag below makes
                    // repeated calls no-ops.
                    this.Cleanup();
                }

                disposedValue = true;
            }
        }

        /// <summary>
        /// Releases all resources used by this instance
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
