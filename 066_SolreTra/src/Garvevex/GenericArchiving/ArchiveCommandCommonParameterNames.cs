namespace SolreTra.Garvevex.GenericArchiving
{
    /// <summary>
    /// Contains common parameters that can be passed to all IArchiveCommands
    /// </summary>
    public class ArchiveCommandCommonParameterNames
    {
        /// <summary>
        /// Name of the archive to be used for an archive operation
        /// </summary>
        public const string ArchiveName = "ArchiveName";
    }
}
