/*
 * Runs short checks against a SQL Server instance during setup: whether a connection opens,
 * whether the login is sysadmin, whether SQL logins are allowed, the instance version and bitness,
 * and whether a database exists. Each method builds its own connection from the credential through
 * GetConnectionString, always against master with a five-second connect timeout. It opens the
 * connection, reads a single row or scalar, and closes it in a finally block. Any exception is
 * logged and turned into false or null, so callers cannot tell a failed connection from a negative
 * answer.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace JALBERIO.Setup.Stick.SQL
{
    public class SqlServerConnector : ISqlServerConnector
    {
        #region Fields
        /// <summary>
        /// Receives progress and failure messages. None of the methods here rethrow, so this log is
        /// the only record of why a check failed.
        /// </summary>
        private ILog log;
        #endregion
        public SqlServerConnector(ILog log)
        {
            this.log = log;
        }

        #region Public Methods
        /// <summary>
        /// Tests a SQL connection.
        /// </summary>
        /// <param name="credential">The SQL instance and the credentials used to connect to it</param>
        /// <returns>A <see cref="bool"/> indicating if the connection was successful</returns>
        public bool TestConnection(SqlCredential credential)
        {
            log.LogMessage("Testing SQL connection");

            // Creating the connection does not contact the server; Open below does, and any
            // exception it throws is caught.
            SqlConnection con = new SqlConnection(GetConnectionString(credential));

            try
            {
                con.Open();
                log.LogMessage("Connection state: " + con.State);
                // After a successful Open the state is Open, so in practice a false result comes
                // from the catch block.
                return (con.State == ConnectionState.Open);
            }
            catch
            {
                log.LogMessage("Failed to connect");
                return false;
            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// Determines whether or not the user has admin permissions on a given SQL instance.
        /// </summary>
        /// <param name="credential">The SQL instance and the credentials used to connect to it</param>
        public bool IsUserAdmin(SqlCredential credential)
        {
            log.LogMessage("Checking if the user has administrative permissions");

            SqlConnection con = new SqlConnection(GetConnectionString(credential));

            // IS_SRVROLEMEMBER returns 1 for a member, 0 for a non-member and NULL for an invalid
            // role. It reflects the login used to connect, so with Windows authentication it
            // checks the current Windows account.
            string query = "select IS_SRVROLEMEMBER('sysadmin') as IsAdmin";

            SqlCommand cmd = new SqlCommand(query, con);

            try
            {
                con.Open();
                SqlDataReader reader = cmd.ExecuteReader();

                reader.Read();

                // A NULL value makes GetInt32 throw, and the catch turns that into false.
                bool isAdmin = (reader.GetInt32(0) == 1);
                reader.Close();

                log.LogMessage(string.Format("IsUserAdmin: {0}", isAdmin));

                return isAdmin;
            }
            catch
            {
                log.LogMessage("Failed to connect");
                return false;
            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// Determines if a SQL instance has SqlServerAndWindows Authentication mode enabled.
        /// </summary>
        /// <param name="credential">The SQL instance and the credentials used to connect to it</param>
        public bool IsMixedMode(SqlCredential credential)
        {
            log.LogMessage("Checking if the SQL instance has mixed mode authentication enabled");
	        
            SqlConnection con = new SqlConnection(GetConnectionString(credential));

            // IsIntegratedSecurityOnly is 1 when only Windows authentication is allowed and 0 when
            // SQL Server logins are also allowed.
            string query = "SELECT SERVERPROPERTY('IsIntegratedSecurityOnly')";

            SqlCommand cmd = new SqlCommand(query, con);

            try
            {
                con.Open();
                SqlDataReader reader = cmd.ExecuteReader();

                reader.Read();

                // True here means the property is 0, which is mixed mode. For example, a server
                // returning 1 yields false.
                bool isIntegratedSecurity = (reader.GetInt32(0) == 0);
                reader.Close();
                
                log.LogMessage(string.Format("Is mixed mode enabled: {0}", isIntegratedSecurity));

                return isIntegratedSecurity;
            }
            catch
            {
                log.LogMessage("Failed to connect");
                return false;
            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// Determines if the SQL instance meets the parameters specified.
        /// </summary>
        /// <param name="credential">The SQL instance and the credentials used to connect to it</param>
        public SqlServerInstance GetInstanceInfo(SqlCredential credential)
        {
            log.LogMessage("Getting instance information");

            SqlConnection con = new SqlConnection(GetConnectionString(credential));

            // Reads the version string (such as "13.0.4001.0"), the edition text and a
            // two-character slice of @@VERSION. The edition counts as 64-bit when its text
            // contains "64", and the third column counts when it equals "64".
            string query = "select SERVERPROPERTY('ProductVersion') as ProductVersion, SERVERPROPERTY('Edition') as Bits, RIGHT(SUBSTRING(@@VERSION, CHARINDEX('<', @@VERSION), 4), 2) as OsBits";

            SqlCommand cmd = new SqlCommand(query, con);

            try
            {
                con.Open();
                SqlDataReader reader = cmd.ExecuteReader();

                reader.Read();

                // new Version throws on a string it cannot parse, and GetString throws on NULL. In
                // either case the catch returns null, so callers must handle a null instance.
                var instance = new SqlServerInstance(credential.ServerName, new Version(reader.GetString(0)), reader.GetString(1).Contains("64"), (reader.GetString(2) == "64"));

                reader.Close();

                log.LogMessage("Successfully retrieved instance information");

                return instance;
            }
            catch
            {
                log.LogMessage("Could not retrieve instance information");

                return null;
            }
            finally
            {
                con.Close();
            }
        }

        /// <summary>
        /// Determines if a database already exists
        /// </summary>
        public bool DatabaseExists(string databaseName, SqlCredential credential)
        {
            log.LogMessage("Checking if '" + databaseName + "' database exists");

            bool databaseExists = false;

            SqlConnection con = new SqlConnection(GetConnectionString(credential));

            string query = "select name from sys.databases where name = @databaseName";
            SqlCommand cmd = new SqlCommand(query, con);
            // The name is sent as a parameter. A null name becomes DBNull, which matches no row
            // because "= NULL" is never true in SQL.
            cmd.Parameters.AddWithValue("@databaseName", (object)databaseName ?? DBNull.Value);

            try
            {
                con.Open();

                SqlDataReader reader = cmd.ExecuteReader();
                // Read moves to the first row if there is one. HasRows alone decides the result,
                // so one matching row is enough.
                reader.Read();

                if (reader.HasRows)
                {
                    databaseExists = true;
                }
                
                reader.Close();

                log.LogMessage(String.Format("determined that database '{0}' {1}", databaseName, (databaseExists ? "exists" : "does not exist")));

                return databaseExists;
            }
            catch
            {
                log.LogMessage("Failed to connect");
                return false;
            }
            finally
            {
                con.Close();
            }
        }
        #endregion

        #region Private Methods
        private string GetConnectionString(SqlCredential credential)
        {
            var builder = new SqlConnectionStringBuilder();
            // A null server name becomes an empty data source, which makes Open fail and the
            // calling method return false or null.
            builder.DataSource = credential.ServerName ?? string.Empty;
            builder.InitialCatalog = "master";
            // Windows authentication follows from a blank password, so in that case any username
            // on the credential is dropped.
            if (credential.UseWindowsAuth)
            {
                builder.IntegratedSecurity = true;
            }
            else
            {
                builder.UserID = credential.Username ?? string.Empty;
                builder.Password = credential.Password;
            }
            // Value is in seconds. Each public method opens a fresh connection, so an unreachable
            // server can cost up to this delay on every call.
            builder.ConnectTimeout = 5;
            return builder.ConnectionString;
        }

        /// <summary>
        /// Runs the given query text against master and returns the first column of the first row.
        /// Returns null when there are no rows, or null after logging when anything throws. A NULL
        /// value comes back as DBNull.Value.
        /// </summary>
        public object ExecuteQuery(SqlCredential credential, string query)
        {
            SqlConnection con = new SqlConnection(GetConnectionString(credential));
            SqlCommand cmd = new SqlCommand(query, con);

            try
            {
                con.Open();
                return cmd.ExecuteScalar();
            }
            catch
            {
                log.LogMessage("Failed to connect");
                return null;
            }
            finally
            {
                con.Close();
            }

        }
        #endregion
    }
}
