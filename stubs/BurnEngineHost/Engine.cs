/*
 * Runs a bootstrapper application in the current process. Run takes host switches before "--" and
 * bundle switches after it, sets a few built-in variables, loads package properties from
 * BootstrapperApplicationData.xml and creates the BA. It then runs the Detect, Plan and Apply work
 * that the BA queues, on the calling thread, until Quit completes the queue, and finally logs
 * every variable and the exit code. Package states live only in memory, so unlike Burn nothing on
 * the machine is detected, cached or changed.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace BurnEngineHost
{
    /// <summary>
    /// The engine side of Burn: variables, conditions, logging, and detect/plan/apply run on the
    /// engine thread from a queue that the BA fills through IBootstrapperEngine.
    /// </summary>
    public class Engine : MarshalByRefObject, IBootstrapperEngine
    {
        private const int E_NOTFOUND = unchecked((int)0x80070490);
        private const int E_MOREDATA = unchecked((int)0x800700EA);
        private const int E_INVALIDARG = unchecked((int)0x80070057);
        private const int E_USEREXIT = unchecked((int)0x80070642);

        private readonly Dictionary<string, object> variables = new Dictionary<string, object>();
        private readonly BlockingCollection<Action> queue = new BlockingCollection<Action>();
        private readonly List<Tuple<string, RelationType, Version, RelatedOperation>> related = new List<Tuple<string, RelationType, Version, RelatedOperation>>();
        private readonly List<Package> packages = new List<Package>();
        private IBootstrapperApplication ba;
        private StreamWriter log;
        private int exitCode;

        private class Package
        {
            public string Id, InstallCondition;
            public bool Permanent;
            public long Size;
            public PackageState State;
            public ActionState Execute;
        }

        public int Run(string[] args, string baFolder)
        {
            var dash = Array.IndexOf(args, "--");
            var hostArgs = dash < 0 ? args : args.Take(dash).ToArray();
            var bundleArgs = dash < 0 ? new string[0] : args.Skip(dash + 1).ToArray();

            variables["WixBundleName"] = "Bundle";
            variables["WixBundleVersion"] = new Version(1, 0, 0, 0);
            variables["WixBundleInstalled"] = 0L;
            variables["WixBundleElevated"] = 0L;
            variables["WixBundleOriginalSource"] = Path.Combine(baFolder, "setup.exe");
            variables["VersionNT64"] = Environment.Is64BitOperatingSystem ? 1L : 0L;
            // NTProductType and RebootPending are fixed at 1 and 0 here, where Burn reads them
            // from the running system.
            variables["NTProductType"] = 1L;
            variables["RebootPending"] = 0L;
            variables["ComputerName"] = Environment.MachineName;
            var resume = ResumeType.None;
            for (var i = 0; i < hostArgs.Length; i++)
            {
                if (hostArgs[i] == "--var")
                {
                    var pair = hostArgs[++i].Split(new[] { '=' }, 2);
                    variables[pair[0]] = ParseValue(pair[1]);
                }
                else if (hostArgs[i] == "--installed")
                    variables["WixBundleInstalled"] = 1L;
                else if (hostArgs[i] == "--resume")
                    resume = (ResumeType)Enum.Parse(typeof(ResumeType), hostArgs[++i], true);
                else if (hostArgs[i] == "--related")
                {
                    var parts = hostArgs[++i].Split('=', ',');
                    related.Add(Tuple.Create(parts[0],
                        parts.Length > 2 ? (RelationType)Enum.Parse(typeof(RelationType), parts[2], true) : RelationType.Upgrade,
                        new Version(parts[1]),
                        parts.Length > 3 ? (RelatedOperation)Enum.Parse(typeof(RelatedOperation), parts[3], true) : RelatedOperation.None));
                }
            }

            var command = ParseCommandLine(bundleArgs, resume);
            if (!variables.ContainsKey("WixBundleLog"))
                variables["WixBundleLog"] = Path.Combine(Path.GetTempPath(), variables["WixBundleName"] + "_" + DateTime.Now.ToString("yyyyMMddHHmmss") + ".log");
            using (log = new StreamWriter((string)variables["WixBundleLog"], true) { AutoFlush = true })
            {
                LoadPackages(Path.Combine(baFolder, "BootstrapperApplicationData.xml"));
                Log(LogLevel.Standard, "Burn engine stand-in, command line: '" + command.CommandLine + "', action: " + command.Action + ", display: " + command.Display);
                ba = new BootstrapperApplicationFactory().Create(this, ref command);
                ba.OnStartup();
                foreach (var work in queue.GetConsumingEnumerable())
                    work();
                ba.OnShutdown();
                foreach (var variable in variables.OrderBy(x => x.Key))
                    Log(LogLevel.Standard, "Variable: " + variable.Key + " = " + ToText(variable.Value));
                Log(LogLevel.Standard, "Exit code: " + exitCode);
            }
            return exitCode;
        }

        /// <summary>
        /// Burn takes its own switches (with - or /) and passes all other arguments to the BA.
        /// </summary>
        private Command ParseCommandLine(string[] args, ResumeType resume)
        {
            var action = LaunchAction.Install;
            var display = Display.Full;
            var restart = Restart.Prompt;
            string layoutDirectory = null;
            var passOn = new List<string>();
            for (var i = 0; i < args.Length; i++)
            {
                var arg = args[i];
                var name = arg.Length > 1 && (arg[0] == '-' || arg[0] == '/') ? arg.Substring(1).ToLowerInvariant() : null;
                switch (name)
                {
                    case "?": case "h": case "help": action = LaunchAction.Help; break;
                    case "q": case "quiet": case "s": case "silent": display = Display.None; break;
                    case "passive": display = Display.Passive; break;
                    case "norestart": restart = Restart.Never; break;
                    case "forcerestart": restart = Restart.Always; break;
                    case "promptrestart": restart = Restart.Prompt; break;
                    case "uninstall": action = LaunchAction.Uninstall; break;
                    case "repair": action = LaunchAction.Repair; break;
                    case "modify": action = LaunchAction.Modify; break;
                    case "layout":
                        action = LaunchAction.Layout;
                        if (i + 1 < args.Length && !args[i + 1].StartsWith("-") && !args[i + 1].StartsWith("/"))
                            layoutDirectory = args[++i];
                        break;
                    case "l": case "log": variables["WixBundleLog"] = Path.GetFullPath(args[++i]); break;
                    default: passOn.Add(arg.Contains(" ") ? "\"" + arg + "\"" : arg); break;
                }
            }
            variables["WixBundleAction"] = (long)action;

            object command = new Command();
            Set(command, "action", action);
            Set(command, "display", display);
            Set(command, "restart", restart);
            Set(command, "wzCommandLine", string.Join(" ", passOn));
            Set(command, "nCmdShow", 1);
            Set(command, "resume", resume);
            Set(command, "relation", RelationType.None);
            Set(command, "wzLayoutDirectory", layoutDirectory);
            return (Command)command;
        }

        private static void Set(object command, string field, object value)
        {
            typeof(Command).GetField(field, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).SetValue(command, value);
        }

        private void LoadPackages(string dataFile)
        {
            XNamespace p = "http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData";
            foreach (var node in XDocument.Load(dataFile).Root.Elements(p + "WixPackageProperties"))
            {
                packages.Add(new Package
                {
                    Id = (string)node.Attribute("Package"),
                    InstallCondition = (string)node.Attribute("InstallCondition"),
                    Permanent = (string)node.Attribute("Permanent") == "yes",
                    Size = long.TryParse((string)node.Attribute("InstalledSize"), out var size) ? size : 0
                });
            }
        }

        private static object ParseValue(string text)
        {
            if (long.TryParse(text, out var number))
                return number;
            if (text.StartsWith("v") && Version.TryParse(text.Substring(1), out var version))
                return version;
            return text;
        }

        private static string ToText(object value) => value is Version || value is long ? value.ToString() : (string)value;

        private static long VersionToLong(Version v) => ((long)v.Major << 48) | ((long)v.Minor << 32) | ((long)Math.Max(v.Build, 0) << 16) | (long)Math.Max(v.Revision, 0);

        private static Version LongToVersion(long v) => new Version((int)((v >> 48) & 0xFFFF), (int)((v >> 32) & 0xFFFF), (int)((v >> 16) & 0xFFFF), (int)(v & 0xFFFF));

        // ---- detect, plan and apply, run on the engine thread ----

        private void DoDetect()
        {
            var installed = (long)variables["WixBundleInstalled"] == 1;
            ba.OnDetectBegin(installed, packages.Count);
            // Each related bundle gets a new random GUID as its product code on every detect,
            // where Burn reports the installed bundle's own code.
            foreach (var bundle in related)
                ba.OnDetectRelatedBundle("{" + Guid.NewGuid() + "}", bundle.Item2, bundle.Item1, true, VersionToLong(bundle.Item3), bundle.Item4);
            // Package state is not read from the machine. Every package is Present when
            // --installed was given and Absent otherwise, where Burn detects each package
            // separately.
            foreach (var package in packages)
            {
                ba.OnDetectPackageBegin(package.Id);
                package.State = installed ? PackageState.Present : PackageState.Absent;
                ba.OnDetectPackageComplete(package.Id, 0, package.State);
            }
            ba.OnDetectComplete(0);
        }

        private void DoPlan(LaunchAction action)
        {
            variables["WixBundleAction"] = (long)action;
            var hr = 0;
            // No OnPlanRelatedBundle callbacks are raised for the bundles given with --related,
            // where Burn plans each related bundle as well.
            ba.OnPlanBegin(packages.Count);
            foreach (var package in packages)
            {
                var requested = action == LaunchAction.Uninstall
                    ? (package.Permanent ? RequestState.None : RequestState.Absent)
                    : action == LaunchAction.Repair ? RequestState.Repair
                    : string.IsNullOrEmpty(package.InstallCondition) || Evaluate(package.InstallCondition) ? RequestState.Present : RequestState.Absent;
                if (ba.OnPlanPackageBegin(package.Id, ref requested) == Result.Cancel)
                {
                    hr = E_USEREXIT;
                    break;
                }
                package.Execute = requested == RequestState.Repair ? ActionState.Repair
                    : requested == RequestState.Present && package.State != PackageState.Present ? ActionState.Install
                    : requested == RequestState.Absent && package.State == PackageState.Present ? ActionState.Uninstall
                    : ActionState.None;
                var rollback = package.Execute == ActionState.Install ? ActionState.Uninstall : package.Execute == ActionState.Uninstall ? ActionState.Install : ActionState.None;
                Log(LogLevel.Standard, "Planned package: " + package.Id + ", state: " + package.State + ", requested: " + requested + ", execute: " + package.Execute);
                ba.OnPlanPackageComplete(package.Id, 0, package.State, requested, package.Execute, rollback);
            }
            ba.OnPlanComplete(hr);
        }

        private void DoApply()
        {
            var hr = 0;
            var executing = packages.Where(x => x.Execute != ActionState.None).ToList();
            if (ba.OnApplyBegin() == Result.Cancel)
            {
                ba.OnApplyComplete(E_USEREXIT, ApplyRestart.None);
                return;
            }
            ba.OnApplyPhaseCount(2);
            ba.OnRegisterBegin();
            ba.OnRegisterComplete(0);
            // Caching and executing only raise the BA callbacks and update the in-memory states.
            // No payload is copied and no package is run, a cancel is followed by no rollback, and
            // restart is always reported as none.
            ba.OnCacheBegin();
            foreach (var package in executing.Where(x => x.Execute != ActionState.Uninstall))
            {
                ba.OnCachePackageBegin(package.Id, 1, package.Size);
                ba.OnCacheAcquireBegin(package.Id, package.Id, CacheOperation.Copy, package.Id);
                ba.OnCacheAcquireComplete(package.Id, package.Id, 0, 0);
                ba.OnCacheVerifyBegin(package.Id, package.Id);
                ba.OnCacheVerifyComplete(package.Id, package.Id, 0, 0);
                ba.OnCachePackageComplete(package.Id, 0, 0);
            }
            ba.OnCacheComplete(0);
            ba.OnExecuteBegin(executing.Count);
            for (var i = 0; i < executing.Count && hr == 0; i++)
            {
                var package = executing[i];
                if (ba.OnExecutePackageBegin(package.Id, true) == Result.Cancel)
                {
                    hr = E_USEREXIT;
                    break;
                }
                ba.OnExecuteProgress(package.Id, 100, (i + 1) * 100 / executing.Count);
                package.State = package.Execute == ActionState.Uninstall ? PackageState.Absent : PackageState.Present;
                Log(LogLevel.Standard, "Executed package: " + package.Id + ", action: " + package.Execute);
                ba.OnExecutePackageComplete(package.Id, 0, ApplyRestart.None, 0);
            }
            ba.OnExecuteComplete(hr);
            if (hr == 0)
                variables["WixBundleInstalled"] = (long)variables["WixBundleAction"] == (long)LaunchAction.Uninstall ? 0L : 1L;
            ba.OnApplyComplete(hr, ApplyRestart.None);
        }

        // ---- IBootstrapperEngine ----

        public void GetPackageCount(out int pcPackages) => pcPackages = packages.Count;

        public int GetVariableNumeric(string wzVariable, out long pllValue)
        {
            pllValue = 0;
            if (!variables.TryGetValue(wzVariable, out var value))
                return E_NOTFOUND;
            if (value is long number)
                pllValue = number;
            else if (value is Version version)
                pllValue = VersionToLong(version);
            else if (!long.TryParse((string)value, out pllValue))
                return E_INVALIDARG;
            return 0;
        }

        public int GetVariableString(string wzVariable, IntPtr wzValue, ref int pcchValue)
        {
            if (!variables.TryGetValue(wzVariable, out var value))
                return E_NOTFOUND;
            var text = ToText(value) ?? string.Empty;
            if (wzValue == IntPtr.Zero || pcchValue <= text.Length)
            {
                // As Burn: the needed size, with the terminating null.
                pcchValue = text.Length + 1;
                return E_MOREDATA;
            }
            var chars = (text + "\0").ToCharArray();
            System.Runtime.InteropServices.Marshal.Copy(chars, 0, wzValue, chars.Length);
            pcchValue = text.Length;
            return 0;
        }

        public int GetVariableVersion(string wzVariable, out long pqwValue)
        {
            pqwValue = 0;
            if (!variables.TryGetValue(wzVariable, out var value))
                return E_NOTFOUND;
            if (value is Version version)
                pqwValue = VersionToLong(version);
            else if (value is long number)
                pqwValue = number;
            else if (Version.TryParse(((string)value).TrimStart('v'), out version))
                pqwValue = VersionToLong(version);
            else
                return E_INVALIDARG;
            return 0;
        }

        public int FormatString(string wzIn, StringBuilder wzOut, ref int pcchOut)
        {
            // Only [Name] made of word characters is replaced. Burn also turns escapes such as
            // [\[] into the bare character; here they are left as they are, so EscapeString output
            // does not come back unchanged through FormatString.
            var text = Regex.Replace(wzIn ?? string.Empty, @"\[(\w+)\]", m => variables.TryGetValue(m.Groups[1].Value, out var value) ? ToText(value) : string.Empty);
            if (pcchOut <= text.Length)
            {
                pcchOut = text.Length;
                return E_MOREDATA;
            }
            wzOut.Clear().Append(text);
            pcchOut = text.Length;
            return 0;
        }

        public int EscapeString(string wzIn, StringBuilder wzOut, ref int pcchOut)
        {
            var text = Regex.Replace(wzIn ?? string.Empty, @"[\[\]{}]", m => "[\\" + m.Value + "]");
            if (pcchOut <= text.Length)
            {
                pcchOut = text.Length;
                return E_MOREDATA;
            }
            wzOut.Clear().Append(text);
            pcchOut = text.Length;
            return 0;
        }

        public void EvaluateCondition(string wzCondition, out bool pf) => pf = Evaluate(wzCondition);

        private bool Evaluate(string condition) => string.IsNullOrWhiteSpace(condition) || new Condition(condition, variables).Evaluate();

        public void Log(LogLevel level, string wzMessage)
        {
            lock (variables)
                log.WriteLine("[" + DateTime.Now.ToString("HH:mm:ss") + "] " + (level == LogLevel.Error ? "e: " : "i: ") + wzMessage);
        }

        public void SetVariableNumeric(string wzVariable, long llValue) { lock (variables) variables[wzVariable] = llValue; }

        public void SetVariableString(string wzVariable, IntPtr wzValue)
        {
            lock (variables)
            {
                if (wzValue == IntPtr.Zero)
                    variables.Remove(wzVariable);
                else
                    variables[wzVariable] = System.Runtime.InteropServices.Marshal.PtrToStringUni(wzValue);
            }
        }

        public void SetVariableVersion(string wzVariable, long qwValue) { lock (variables) variables[wzVariable] = LongToVersion(qwValue); }

        public void Detect(IntPtr hwndParent) => queue.Add(DoDetect);

        public void Plan(LaunchAction action) => queue.Add(() => DoPlan(action));

        /// <summary>
        /// This host runs with the rights it was started with, so elevation always succeeds.
        /// </summary>
        public int Elevate(IntPtr hwndParent)
        {
            // Burn would start an elevated process behind a UAC prompt that the user can decline;
            // here only OnElevate is raised and WixBundleElevated is set.
            ba.OnElevate();
            variables["WixBundleElevated"] = 1L;
            return 0;
        }

        public void Apply(IntPtr hwndParent) => queue.Add(DoApply);

        public void Quit(int dwExitCode)
        {
            exitCode = dwExitCode;
            queue.CompleteAdding();
        }

        public void CloseSplashScreen() { }
        /// <summary>
        /// This method, the next two and LaunchApprovedExe throw NotSupportedException, where Burn
        /// carries out the call.
        /// </summary>
        public void SendEmbeddedError(int dwErrorCode, string wzMessage, int dwUIHint, out int pnResult) => throw new NotSupportedException("Not embedded in another bundle");
        public void SendEmbeddedProgress(int dwProgressPercentage, int dwOverallProgressPercentage, out int pnResult) => throw new NotSupportedException("Not embedded in another bundle");
        public void SetUpdate(string wzLocalSource, string wzDownloadSource, long qwValue, UpdateHashType hashType, byte[] rgbHash, int cbHash) => throw new NotSupportedException("No update feed");
        /// <summary>
        /// This and SetDownloadSource only log the new source, since no payload is ever acquired
        /// here.
        /// </summary>
        public void SetLocalSource(string wzPackageOrContainerId, string wzPayloadId, string wzPath) => Log(LogLevel.Standard, "Local source of " + wzPackageOrContainerId + ": " + wzPath);
        public void SetDownloadSource(string wzPackageOrContainerId, string wzPayloadId, string wzUrl, string wzUser, string wzPassword) => Log(LogLevel.Standard, "Download source of " + wzPackageOrContainerId + ": " + wzUrl);
        public void LaunchApprovedExe(IntPtr hwndParent, string wzApprovedExeForElevationId, string wzArguments, int dwWaitForInputIdleTimeout) => throw new NotSupportedException("No approved exe");
    }
}
