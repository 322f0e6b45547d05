/*
 * Parses the command line into a connection string and a log file path. When either one is absent
 * or has no value after its switch, the process ends with its own exit code. Switch names are
 * matched case-insensitively, each switch consumes the argument after it, and other arguments are
 * skipped.
 */
using System;

namespace JALBERIO.Setup.SqlConfigHelper
{
    public class Parameters
    {
        public string ConnectionString { get; private set; }
		public string LogFile { get; private set; }

        public Parameters(string[] args)
        {
            this.ConnectionString = string.Empty;
            this.LogFile = string.Empty;
            // Example: for {"/LogFile", "c:\a.log", "/connectionstring", "Server=."}, i=0 sets
            // LogFile, the i++ skips to i=2, and that step sets ConnectionString. If a switch is
            // repeated, the last value wins.
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i].ToLower() == "/connectionstring")
                {
                    // A switch in last position has nothing to consume, so the process exits here
                    // with the matching _DATA code.
                    if (i + 1 < args.Length)
                    {
                        this.ConnectionString = args[i + 1];
                        i++;
                    }
                    else
                    {
                        Console.WriteLine("ERROR - The connectionstring parameter must supply a connection string");
                        Environment.Exit(ExitCodes.MISSING_CONNECTIONSTRING_PARAMETER_DATA);
                    }
                }
				else if (args[i].ToLower() == "/logfile")
				{
					if (i + 1 < args.Length)
					{
						this.LogFile = args[i + 1];
						i++;
					}
					else
					{
						Console.WriteLine("ERROR - The logfile parameter must supply a file path");
                        Environment.Exit(ExitCodes.MISSING_LOGFILE_PARAMETER_DATA);
					}
				}
            }

            // Only emptiness is checked, so an explicit empty value such as /connectionstring ""
            // also ends up here. The connection string is checked first, so when both are missing
            // the exit code is MISSING_CONNECTIONSTRING_PARAMETER.
            if (this.ConnectionString == string.Empty)
            {
                Console.WriteLine("ERROR - The connectionstring parameter is required");
                Environment.Exit(ExitCodes.MISSING_CONNECTIONSTRING_PARAMETER);
            }

			if (this.LogFile == string.Empty)
			{
				Console.WriteLine("ERROR - The logfile parameter is required");
                Environment.Exit(ExitCodes.MISSING_LOGFILE_PARAMETER);
			}
        }
    }
}
