namespace JALBERIO.Setup.DynamiteBA.LaunchConditions
{
    using JALBERIO.Setup.Stick;
    using JALBERIO.Setup.Stick.SQL;
    using System.Collections.Generic;
    using System.Linq;
    using JALBERIO.Setup.DynamiteBA.UserInterface;
    using JALBERIO.Setup.DynamiteBA.Properties;

    /// <summary>
    /// This launch conditions checks that the SQL Server available is supported by Dynamite
    /// </summary>
    public class SqlServerLaunchCondition : LaunchCondition
    {
        /// <summary>
        /// This boolean specifies if the installer is installing the server
        /// </summary>
        private bool isServer;
        /// <summary>
        /// The connection view's view data for accessing the view and changing the underlying model properties
        /// </summary>
        private SQLConnectionViewData connViewData;
        /// <summary>
        /// All the SQL server instances found on the computer
        /// </summary>
        private List<SqlServerInstance> sqlInstances;
        /// <summary>
        /// The Supported SQL Server check
        /// </summary>
        private SqlVersionCompare supportedSql;

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlServerLaunchCondition"/> class.
        /// </summary>
        /// <param name="log">The log.</param>
        /// <param name="connViewData">The viewmodel containing information pertaining to the SQL connection.</param>
        /// <param name="isServer">if set to <c>true</c> the service is being installed on the server.</param>
        /// <param name="supportedSql">The SQL version supported.</param>
        public SqlServerLaunchCondition(ILog log, SQLConnectionViewData connViewData, bool isServer, SqlVersionCompare supportedSql)
            : base(log)
        {
            this.isServer = isServer;
            this.connViewData = connViewData;
            this.supportedSql = supportedSql;

            // Instances are detected once here and reused on every evaluation, so a server
            // installed or started after construction is not seen by this condition.
            this.sqlInstances = new SqlServerDetector(log).DetermineLocalSqlServerInstances().ToList();
        }

        /// <summary>
        /// Gets the exception message.
        /// </summary>
        public override string ExceptionMessage
        {
            get { return Resources.NoValidSql; }
        }

        /// <summary>
        /// Gets a value indicating whether the condition is met.
        /// True indicates that the installer should continue; false that it should stop.
        /// </summary>
        protected override bool DetermineIfConditionIsMet()
        {
            // if we are installing a remote database we can check that later
            if (this.connViewData.Remote == SQLConnectionViewData.RemoteType.Yes || 
                (this.connViewData.Remote == SQLConnectionViewData.RemoteType.ServerOnly && this.isServer))
            {
                return true;
            }

            // if we are installing SQL Express, then we don't care what is on the client.
            if (this.connViewData.InstallSqlExpress && !this.isServer && !this.sqlInstances.Any())
            {
                return true;
            }

            // The first supported instance is enough; an empty instance list falls through and
            // fails the condition.
            foreach (var sqlInstance in this.sqlInstances)
            {
                // Value is read directly, so the check must return a value for every detected
                // instance or this throws instead of returning false.
                if (this.supportedSql.IsVersionSupported(sqlInstance).Value)
                {
                    return true;
                }
            }

            return false;
        }
    }
}
