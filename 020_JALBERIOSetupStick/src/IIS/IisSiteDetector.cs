/*
 * Lists the IIS site names on this machine by running appcmd.exe with "list site /text:name" and
 * reading its standard output one line at a time. Each detected name is logged. If nothing usable
 * comes back or the process throws, the caller still gets a one-element array holding the default
 * site name.
 */
using JALBERIO.Setup.Stick.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;

namespace JALBERIO.Setup.Stick.IIS
{
    public class IisSiteDetector : ISiteDetector
    {
        /// <summary>
        /// Fallback site name, returned whenever no site could be read.
        /// </summary>
        const string DEFAULTSITE = "Default Web Site";

        private ILog bundleLog;

        public IisSiteDetector(ILog bundleLog)
        {
            this.bundleLog = bundleLog;
        }

        /// <summary>
        /// Returns an array of IIS site names
        /// </summary>
        public string[] DetermineSites()
        {
            try
            {
                var process = new Process();
                process.StartInfo.UseShellExecute = false;
                process.StartInfo.RedirectStandardOutput = true;
                process.StartInfo.FileName = Environment.SystemDirectory + @"\inetsrv\appcmd.exe";
                process.StartInfo.CreateNoWindow = true;
                process.StartInfo.Arguments = "list site /text:name";
                process.Start();

                var builder = new List<string>();
                // All output is read before WaitForExit. A child process that fills the redirected
                // output buffer would otherwise block, and both sides would wait forever.
                while (!process.StandardOutput.EndOfStream)
                {
                    var line = process.StandardOutput.ReadLine();
                    if (line != "")
                    {
                        builder.Add(line);
                    }
                }

                process.WaitForExit();

                // Both conditions must hold. Names printed by a run that exits with a nonzero code
                // are dropped, and the default site is used instead.
                if (builder.Any() && process.ExitCode == 0)
                {
                    bundleLog.LogMessage(builder.Select(x => "IIS site detected: " + x).ToArray());
                    return builder.ToArray();
                }
            }
            catch (Exception ex)
            {
                // Exceptions, for example a missing appcmd.exe, are only logged. Control then
                // falls through to the default-site result.
                bundleLog.LogException(ex);
            }

            bundleLog.LogMessage("No IIS sites detected");
            return new string[] { DEFAULTSITE };
        }
    }
}
