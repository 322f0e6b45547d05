namespace JALBERIO.Setup.DynamiteBA
{
    /// <summary>
    /// An enum with all the available views in our user interface.
    /// </summary>
    public enum Views
    {
        /// <summary>
        /// Specifies the site data and install directory view
        /// </summary>
        CustomPath, 

        /// <summary>
        /// Specifies the site name selection view
        /// </summary>
        CustomSite,

        /// <summary>
        /// The database connection view
        /// </summary>
        DatabaseConnection,

        /// <summary>
        /// The view used for connecting to a remote sql server for the local app
        /// </summary>
        LocalDatabaseConnection,

        /// <summary>
        /// The view used for connecting to a remote sql server for an upgrade
        /// </summary>
        UpgradeDatabaseConnection,

        /// <summary>
        /// The view used for connecting to a remote sql server for an uninstall
        /// </summary>
        UninstallDatabaseConnection,

        /// <summary>
        /// The view used for installing sql express.
        /// </summary>
        SQLExpress
    }
}
