namespace JALBERIO.Setup.DynamiteBA
{
    /// <summary>
    /// A set of constants defined and used by the IDS DynamiteBA bootrapper application
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// This is the number of bytes for comparison.
        /// </summary>
        public const double EightGB = 8589934592; // bytes for comparison

        /// <summary>
        /// This is the number of bytes for 1 GB
        /// </summary>
        public const double OneGB = 1073741824; // bytes for comparison

        /// <summary>
        /// The SQLSERVER property for the SQL Server hostname
        /// </summary>
        public const string SQLSERVER = "SQLSERVER";

        /// <summary>
        /// The SQLUSER property for the SQL Server username
        /// </summary>
        public const string SQLUSER = "SQLUSER";

        /// <summary>
        /// The SQLPASSWORD property for the SQL Server password
        /// </summary>
        public const string SQLPASSWORD = "SQLPASSWORD";

        /// <summary>
        /// The SQLTIMEOUT property for the SQL Server timeout
        /// </summary>
        public const string SQLTIMEOUT = "SQLTIMEOUT";

        /// <summary>
        /// The PDIR property for the Dynamite install directory
        /// </summary>
        public const string PDIR = "PDIR";

        /// <summary>
        /// The SqlExpress toggle property
        /// </summary>
        public const string SQLEXPRESS = "SqlExpress";

        /// <summary>
        /// The REMOVEDB property for the Remove the database check-box
        /// </summary>
        public const string REMOVEDB = "REMOVEDB";

        /// <summary>
        /// The KEEPGRAPHDATA property for the Stardog toggle
        /// </summary>
        public const string KEEPGRAPHDATA = "KEEPGRAPHDATA";

        /// <summary>
        /// The SITENAME property
        /// </summary>
        public const string SITENAME = "SITENAME";

        /// <summary>
        /// The ALLOWREBOOT property
        /// </summary>
        public const string ALLOWREBOOT = "ALLOWREBOOT";
    }
}
