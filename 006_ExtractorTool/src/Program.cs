/*
 * Copies the package and certificate files embedded as manifest resources in this program into two
 * folders under the common application data directory, which can be overridden with "-p" and "-c".
 * Main reads the arguments, opens an optional log and picks an update mode. In any mode other than
 * Default it fills the shared Packages list with the file names already in the package folder.
 * Each embedded ".bundle" resource is then checked against that list by IsPackageUpdateRequired,
 * which may delete older files, before it is written out. Every ".cert" resource is written
 * unconditionally. The exit code reports the failure stage.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using System.Reflection;

namespace ExtractorTool
{
    public class BundleExtractor
    {
        /// <summary>
        /// Chosen with "-u" and parsed ignoring case; a missing or unparsable value falls back to
        /// Default.
        /// </summary>
        enum UpdateEnum
        {
            Default,        //Deploy bundle only if it does not exist on target machine
            Replace,        //Delete bundle if it exist. Deploy bundle regardless.
            Newest,         //Delete bundle if it exist and newer. Deploy bundle newer.
        }

        /// <summary>
        /// File names, without directory, found in the package folder at start; null in Default
        /// mode. Matched entries are removed as resources are processed, so a later resource with
        /// the same id no longer sees them.
        /// </summary>
        static List<string> Packages = null;

        /// <summary>
        /// Opens in append mode so earlier runs are kept; a null path yields a null writer, which
        /// makes Log fall back to the console.
        /// </summary>
        static StreamWriter StartLog(string path) => path == null ? null : new StreamWriter(new FileStream(path, FileMode.Append, FileAccess.Write, FileShare.Read));

        static void Log(StreamWriter log, string message)
        {
            // The "s" format gives a sortable local timestamp prefix.
            var fullMessage = $"[{DateTime.Now.ToString("s")}] ";
            if (log != null)
                log.WriteLine(fullMessage + message);
            else
                Console.WriteLine(fullMessage + message);
        }

        /// <summary>
        /// Only the first occurrence of key counts, and it needs a following value; on false,
        /// result is left untouched, so callers can preload a default.
        /// </summary>
        static bool TryGetParam(string[] args, string key, ref string result)
        {
            var index = -1;
            for (var i = 0; i < args.Length && index == -1 ; ++i)
                if (args[i] == key)
                    index = i;
            // Fails when the key is absent or is the last argument, e.g. {"-p"} has length 1 < 0 +
            // 2.
            if (index == -1 || args.Length < index + 2)
                return false;
            result = args[index + 1];
            return true;
        }

        /// <summary>
        /// Returns true when the resource should be written: nothing with the same id exists, or a
        /// matching file was deleted.
        /// </summary>
        static bool IsPackageUpdateRequired(string resource, string destination, UpdateEnum updateType, StreamWriter log = null)
        {
            // Without a file list there is nothing to compare, so extraction always proceeds.
            if (updateType == UpdateEnum.Default || Packages == null)
                return true;
            var deleted = false;
            var existed = false;
            // The id is everything before the last '-', e.g. "Pump-12.bundle" gives "Pump"; a name
            // without '-' makes Substring throw outside the try and ends extraction in Main's
            // catch.
            var index = resource.LastIndexOf('-');
            var resourceId = resource.Substring(0, index);
            // Iterating backwards keeps RemoveAt from skipping the next entry.
            for (var i = Packages.Count - 1; i >= 0; --i)
            {
                try
                {
                    var packageIndex = Packages[i].LastIndexOf('-');
                    var packageId = Packages[i].Substring(0, packageIndex);
                    if (!resourceId.Equals(packageId, StringComparison.OrdinalIgnoreCase))
                        continue;
                    existed = true;
                    switch (updateType)
                    {
                        // Every existing file with the same id is deleted, whatever its version.
                        case UpdateEnum.Replace:
                            File.Delete(Path.Combine(destination, Packages[i]));
                            Packages.RemoveAt(i);
                            deleted = true;
                            break;
                        case UpdateEnum.Newest:
                            // The version is the text between the last '-' and the last '.', e.g.
                            // "Pump-12.bundle" gives "12".
                            var currentVersionIndex = resource.LastIndexOf('.');
                            var existingVersionIndex = Packages[i].LastIndexOf('.');
                            var currentVersionParsed = long.TryParse(resource.Substring(index + 1, currentVersionIndex - index - 1), out long currentVersion);
                            var existingVersionParsed = long.TryParse(Packages[i].Substring(packageIndex + 1, existingVersionIndex - index - 1), out long existingVersion);
                            // An existing file with an unreadable version is replaced; otherwise
                            // only a strictly higher new version replaces it. Existing "Pump-10"
                            // with new "Pump-12" deletes; the reverse keeps the file and returns
                            // false.
                            if (!existingVersionParsed || existingVersionParsed && currentVersionParsed && currentVersion > existingVersion)
                            {
                                File.Delete(Path.Combine(destination, Packages[i]));
                                deleted = true;
                            }
                            Packages.RemoveAt(i);
                            break;
                    }
                }
                catch (Exception e)
                {
                    // Errors are logged only to a file log, never to the console, and the loop
                    // moves on to the next entry.
                    if (log != null)
                    {
                        Log(log, $"Error during package update determination for file:{resource}");
                        Log(log, e.Message);
                    }
                }
            }
            return deleted || !existed;
        }

        public static int Main(string[] args)
        {
            var result = 0;
            StreamWriter log = null;
            try
            {
                string logPath = null;
                // A lone argument is taken as the log path itself.
                if (args.Length == 1)
                {
                    logPath = args[0];
                }
                else if (!TryGetParam(args, "-l", ref logPath) && TryGetParam(args, "-g", ref logPath))
                {
                    // "-g" is used only without "-l"; "setup.log" becomes
                    // "setup_bundle_extractor.log".
                    logPath = logPath.Replace(".log", "_bundle_extractor.log");
                }
                using (log = StartLog(logPath))
                {
                    string packagesPath = null;
                    string certificatesPath = null;
                    string updateTypeString = null;

                    packagesPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Dranotra Controls", "GarvevexIII", "Packages");
                    certificatesPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Dranotra Controls", "GarvevexIII", "Package Certificates");
                    TryGetParam(args, "-p", ref packagesPath);
                    TryGetParam(args, "-c", ref certificatesPath);

                    UpdateEnum updateType;

                    if(TryGetParam(args, "-u", ref updateTypeString))
                    {
                        var isEnumValid = Enum.TryParse(updateTypeString, true, out updateType);
                        updateType = isEnumValid ? updateType : UpdateEnum.Default;
                    } else
                        updateType = UpdateEnum.Default;
                    try
                    {
                        Directory.CreateDirectory(packagesPath);
                        Directory.CreateDirectory(certificatesPath);
                        // Names only, so they compare directly with resource names, which are also
                        // used unchanged as output file names.
                        Packages = updateType == UpdateEnum.Default ? null : Directory.GetFiles(packagesPath).Select(f => Path.GetFileName(f)).ToList();
                        var assembly = Assembly.GetExecutingAssembly();
                        var resources = assembly.GetManifestResourceNames();
                        var packageResources = resources.Where(r => r.EndsWith(".bundle")); //Package file names should always end with ".bundle"
                        var certResources = resources.Where(r => r.EndsWith(".cert")); //Certificate file names should always end with ".cert"
                        // Each failure sets the code and continues; a later certificate failure
                        // overwrites code 1 with 2.
                        foreach (var resource in packageResources)
                        {
                            if(IsPackageUpdateRequired(resource, packagesPath, updateType, log))
                            {
                                try
                                {
                                    using (var stream = assembly.GetManifestResourceStream(resource))
                                    using (var fileStream = new FileStream(Path.Combine(packagesPath, resource), FileMode.Create, FileAccess.Write, FileShare.None))
                                    {
                                        stream.CopyTo(fileStream);
                                    }
                                }
                                catch (Exception e)
                                {
                                    Log(log, $"Unable to extract file: {resource}");
                                    Log(log, e.Message);
                                    result = 1;
                                }
                            }
                        }

                        //We want to always re-extract certificates
                        foreach (var resource in certResources)
                        {
                            try
                            {
                                using (var stream = assembly.GetManifestResourceStream(resource))
                                using (var fileStream = new FileStream(Path.Combine(certificatesPath, resource), FileMode.Create, FileAccess.Write, FileShare.None))
                                {
                                    stream.CopyTo(fileStream);
                                }
                            }
                            catch (Exception e)
                            {
                                Log(log, $"Unable to extract file: {resource}");
                                Log(log, e.Message);
                                result = 2;
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        // Reached for errors outside the per-file handlers, such as directory
                        // creation or a resource name without '-'.
                        Log(log, e.Message);
                        result = 3;
                    }
                }
            }
            catch (Exception e)
            {
                // Covers failures opening the log; log may then be null, so the message goes to
                // the console.
                Log(log, e.Message);
                result = 4;
            }
            return result;
        }
    }
}
