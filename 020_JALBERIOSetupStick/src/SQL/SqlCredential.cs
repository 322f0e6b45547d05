/*
 * Holds the SQL Server target and login used during setup, validates it, and can build it from the
 * setup engine's variables. The authentication mode comes from Password alone: a blank or
 * whitespace password means Windows authentication, so Username only matters alongside a password.
 * SqlServerConnector reads these values to build its connection strings.
 */
using JALBERIO.Setup.Stick.Validation.Attributes;
using JALBERIO.Setup.Stick.Validation;

namespace JALBERIO.Setup.Stick.SQL
{
    public class SqlCredential : IValidatable
    {
        [SqlServerInstance]
        public string ServerName { get; private set; }
        [Username]
        public string Username { get; private set; }
        [Password]
        public string Password { get; private set; }
        /// <summary>
        /// Computed on every read and not stored; e.g. Password " " gives true and "x" gives false.
        /// </summary>
        public bool UseWindowsAuth => string.IsNullOrWhiteSpace(Password);
        /// <summary>
        /// The parameterless form targets "localhost" with no login, which means Windows
        /// authentication.
        /// </summary>
        public SqlCredential() : this("localhost")
        { }

        public SqlCredential(string ServerName)
        {
            this.ServerName = ServerName;
        }

		public int InstanceIsLocalAndDefaultOrNoSQLInstalled { get; set; }

        public SqlCredential(string ServerName, string Username, string Password)
        {
            this.ServerName = ServerName;
            this.Username = Username;
            this.Password = Password;
        }

        /// <summary>
        /// Collects every failure rather than stopping at the first, so an empty Results list means
        /// valid. With a non-blank password, only a blank Username can add the credentials failure.
        /// </summary>
        public ResponseModelBase IsValid()
        {
            ResponseModelBase Response = new ResponseModelBase();
            if (string.IsNullOrEmpty(ServerName))
            {
                Response.Results.Add(new Validation.FailedResult(nameof(ServerName), Properties.Resources.EnterInstanceName));
            }
            if (!UseWindowsAuth)
            {
                if (string.IsNullOrWhiteSpace(Username) || string.IsNullOrWhiteSpace(Password))
                {
                    Response.Results.Add(new Validation.FailedResult(nameof(SqlCredential), Properties.Resources.EnterSqlCredentials));
                }
            }
            return Response;
        }
        /// <summary>
        /// Returns null when HAS_NO_SQL_CONNECTION is 1, or when SQLSERVER is present but empty.
        /// Otherwise the three string variables are read as they are.
        /// </summary>
        public static SqlCredential FromEngineVariables(IEngine engine)
        {
            //if we are told to use local defaults we can't populate this from the variable
            if ((engine.NumericVariables.Contains("HAS_NO_SQL_CONNECTION") && engine.NumericVariables["HAS_NO_SQL_CONNECTION"] == 1) || (engine.StringVariables.Contains("SQLSERVER") && string.IsNullOrEmpty(engine.StringVariables["SQLSERVER"])))
                return null;

            return new SqlCredential(
                    engine.StringVariables["SQLSERVER"],
                    engine.StringVariables["SQLUSER"],
                    engine.StringVariables["SQLPASSWORD"]
                );
        }
    }
}
