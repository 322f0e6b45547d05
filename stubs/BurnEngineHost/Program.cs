// Stand-in for the WiX v3 Burn engine host (burn.exe and its managed BA host), which is a native
// Windows program that cannot run here. Like Burn it loads the bootstrapper application named in
// the BA folder's BootstrapperCore.config into an AppDomain of that folder, creates it through
// BootstrapperApplicationFactory, hands it an IBootstrapperEngine and the Command parsed from the
// bundle's command line, and raises the detect, plan and apply callbacks for the packages listed
// in the folder's BootstrapperApplicationData.xml. Packages are not really installed: apply
// reports each planned package as executed. The exit code is the one the BA passes to Quit.
//
// mono BurnEngineHost.exe --ba <BA folder> [--var NAME=VALUE]... [--installed]
//      [--related TAG=VERSION[,Upgrade|Addon|Patch|Dependent|Detect[,MajorUpgrade|MinorUpdate|Downgrade|None|Remove]]]...
//      [--resume Reboot|RebootPending|...] -- <setup command line, e.g. -quiet /SQLSERVER db1 /PDIR /opt/app>
using System;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace BurnEngineHost
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            var baFolder = Path.GetFullPath(args[Array.IndexOf(args, "--ba") + 1]);
            // The BA folder brings BootstrapperCore.dll, as a bundle's BA payload does.
            AppDomain.CurrentDomain.AssemblyResolve += (sender, e) =>
                new AssemblyName(e.Name).Name == "BootstrapperCore" ? Assembly.LoadFrom(Path.Combine(baFolder, "BootstrapperCore.dll")) : null;
            return Run(args, baFolder);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static int Run(string[] args, string baFolder)
        {
            var setup = new AppDomainSetup
            {
                ApplicationBase = baFolder,
                ConfigurationFile = Path.Combine(baFolder, "BootstrapperCore.config")
            };
            var domain = AppDomain.CreateDomain("BootstrapperApplication", null, setup);
            var engine = (Engine)domain.CreateInstanceFromAndUnwrap(typeof(Engine).Assembly.Location, typeof(Engine).FullName);
            return engine.Run(args, baFolder);
        }
    }
}
