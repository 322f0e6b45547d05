namespace JALBERIO.Setup.Stick
{
    /// <summary>
    /// Takes the ids of the packages that were installed, so it can restart the matching services.
    /// </summary>
    public interface IServiceManager
    {
        // Restart services associated with certain platforms
        void StartServices(string[] installedPackageIds);
    }
}
