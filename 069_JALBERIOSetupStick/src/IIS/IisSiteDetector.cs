/*
 * Lists the IIS site names on the machine by running appcmd from the system directory's inetsrv
 * folder and reading one name per line of its output. A run that exits with code 0 and yields at
 * least one name returns those names and logs each one. Any other outcome, including an exception
 * while starting or reading the process, is logged and gives a one-element array holding the
 * default site name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;

namespace JALBERIO.Setup.Stick.IIS
{
    public class IisSiteDetector : ISiteDetector
    {
        #region Fields

        private const string DEFAULTSITE = "Default Web Site";

        private ILog bundleLog;

        #endregion

        public IisSiteDetector(ILog bundleLog)
        {
            this.bundleLog = bundleLog;
        }

        public string[] DetermineSites()
        {
            try
            {
                Process iis = new Process();
                iis.StartInfo.UseShellExecute = false;
                iis.StartInfo.RedirectStandardOutput = true;
                iis.StartInfo.FileName = Environment.SystemDirectory + @"\inetsrv\appcmd.exe";
                iis.StartInfo.CreateNoWindow = true;
                iis.StartInfo.Arguments = @"list site /text:name";
                iis.Start();

                List<string> sites = new List<string>();

                // The output is read to the end of the stream before WaitForExit, so a full
                // redirected pipe cannot leave the child blocked while this method waits on it.
                while (!iis.StandardOutput.EndOfStream)
                {
                    string detectedSite = iis.StandardOutput.ReadLine();

                    // All environments seem to toss out an extra blank line.
                    if (detectedSite != "")
                    {
                        sites.Add(detectedSite);
                    }
                }

                iis.WaitForExit();

                // Names read from a run that exits with a non-zero code are dropped here, and the
                // default is used instead.
                if (sites.Any() && iis.ExitCode == 0)
                {
                    bundleLog.LogMessage(sites.Select(x => $"IIS site detected: {x}").ToArray());

                    // The user has IIS installed, so return the sites we found.
                    return sites.ToArray();
                }
            }
            catch (Exception ex)
            {
                bundleLog.LogException(ex);
            }

            bundleLog.LogMessage("No IIS sites detected");

            // No IIS sites were detected, so fall back to the default.
            return new string[] { DEFAULTSITE };
        }
    }
}
