using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

// Burn's BootstrapperApplicationFactory creates the BA through this attribute.
[assembly: BootstrapperApplication(typeof(JALBERIO.Setup.DynamiteBA.DynamiteApplication))]
