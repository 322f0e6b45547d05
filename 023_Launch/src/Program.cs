/*
 * Reads a small configuration file and starts the program it names. If the first argument ends in
 * .cfg, it chooses the file; otherwise launch.cfg beside the executable is used. Config line one
 * is the working directory, line two the program, and any further lines are joined with spaces as
 * arguments. Command-line arguments after the config name are quoted and appended. Each failure
 * shows a message box and exits with its own code: 1 when the config is missing, 2 or 3 when the
 * start fails.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Launch
{
  internal static class Program
  {
    /// <summary>
    /// Entries are lower case because the first argument is lower-cased before the lookup, so
    /// "/HELP" also matches.
    /// </summary>
    private static readonly IEnumerable<string> HelpArguments = new [] { "-?", "/?", "-help", "--help" };

    private static void Main( string[] args )
    {
      if( ( args.Length > 0 ) && HelpArguments.Contains( args[ 0 ].ToLowerInvariant() ) ) 
      {
        ShowUsage();
        Environment.Exit( 0 );
      }

      var configFile = "launch.cfg";
      var configProvided = false;

      // Only the first argument can name a config file; without a .cfg suffix, every argument is
      // passed on to the program.
      if( args.Length > 0 && args[ 0 ].EndsWith( ".cfg", StringComparison.InvariantCultureIgnoreCase ) )
      {
        configFile = args[ 0 ];
        configProvided = true;
      }

      // Stays null when no candidate exists. A provided relative name is resolved against the
      // current directory, while the default name is looked up beside the executable.
      var configLocation = default( string );

      if( configProvided )
      {
        // A rooted path is used only if it exists, so a missing absolute file is reported with the
        // message box.
        if( Path.IsPathRooted( configFile ) && File.Exists( configFile ) )
        {
          configLocation = configFile;
        }

        else if( File.Exists( Path.Combine( Environment.CurrentDirectory, configFile ) ) )
        {
          configLocation = Path.Combine( Environment.CurrentDirectory, configFile );
        }
      }

      else if( File.Exists( Path.Combine( Path.GetDirectoryName( Assembly.GetExecutingAssembly().Location ), configFile ) ) )
      {
        configLocation = Path.Combine( Path.GetDirectoryName( Assembly.GetExecutingAssembly().Location ), configFile );
      }

      if( configLocation == null )
      {
        MessageBox.Show( $"Could not find '{configFile}', unable to start application", "Unable to start application", MessageBoxButtons.OK, MessageBoxIcon.Error );
        Environment.Exit( 1 );
      }

      var configLines = File.ReadAllLines( configLocation );

      // A config with fewer than two lines starts nothing and the launcher ends with exit code 0.
      if( configLines.Length >= 2 )
      {
        var processArguments = "";

        if( configLines.Length > 2 )
        {
          processArguments = string.Join( " ", configLines.Skip( 2 ) );
        }

        // Example: "Launch.exe app.cfg a b", with "-x" as the config's third line, gives the
        // arguments -x "a" "b".
        if( args.Skip( configProvided ? 1 : 0 ).Any() )
        {
          var quotedCommandLineArguments = string.Join( " ", args.Skip( configProvided ? 1 : 0 ).Select( arg => $"\"{arg}\"" ) );

          if( quotedCommandLineArguments.Length > 0 )
          {
            processArguments += ( processArguments.Length > 0 ? " " : "" ) + quotedCommandLineArguments;
          }
        }

        var file = configLines[ 1 ];

        var processInfo = new ProcessStartInfo()
        {
          Arguments = processArguments,
          FileName = file,
          UseShellExecute = false,
          WorkingDirectory = configLines[ 0 ]
        };

        try
        {
          // A null result means no new process was started; this exits with 2, while an exception
          // exits with 3 and shows its details.
          if( Process.Start( processInfo ) == null )
          {
            MessageBox.Show( $"Could not start '{file}', unable to start application", "Unable to start application", MessageBoxButtons.OK, MessageBoxIcon.Error );
            Environment.Exit( 2 );
          }
        }

        catch( Exception ex )
        {
          MessageBox.Show( $"Could not start '{file}', unable to start application\r\nDetails: {ex.ToString()}", "Unable to start application", MessageBoxButtons.OK, MessageBoxIcon.Error );
          Environment.Exit( 3 );
        }
      }
    }

    private static void ShowUsage()
    {
      // Get copyright text from assembly metadata
      var copyright = Assembly.GetExecutingAssembly().GetCustomAttribute< AssemblyCopyrightAttribute >().Copyright;

      MessageBox.Show( $"{copyright}\r\nUsage: Launch.exe [config] [application arguments]\r\n" +
        $"   [config] Absolute or relative path to configuration file (must end with .cfg)\r\n" +
        $"   [application arguments] Additional arguments to add to those from the configuration file\r\n" +
        $"\r\n" +
        $"The configuration file format is expected as:\r\n" +
        $"<working directory> The working directory for the application\r\n" +
        $"<application path> The path to the application to launch\r\n" +
        $"[arguments] Optional arguments for the application\r\n", "Usage", MessageBoxButtons.OK, MessageBoxIcon.Information );
    }
  }
}
