/*
 * Runs checks and queries against a SQL Server instance for setup: reachability, sysadmin
 * membership, mixed-mode authentication, version and edition, database names and existence, and
 * single-value queries. Each operation builds a fresh connection from a SqlCredential through
 * GetConnection, opens it, runs one command and closes it, so calls share no connection state.
 * Failures are caught, logged and turned into false, null or an empty list instead of exceptions,
 * so callers cannot tell an unreachable server from a negative answer.
 */
using System.Linq;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace JALBERIO.Setup.Stick.SQL
{
    public class SqlServerConnector : ISqlServerConnector
    {
        private ILog log;

        public SqlServerConnector(ILog log)
        {
            this.log = log;
        }

        /// <summary>
        /// Returns true only when Open succeeds and the state then reads Open. Any exception, such
        /// as running past the five-second connect limit set in GetConnection, gives false.
        /// </summary>
        public bool TestConnection(SqlCredential credential)
        {
            log.LogMessage("Testing SQL connection");
            using (SqlConnection connection = GetConnection(credential))
            {
                try
                {
                    connection.Open();
                    log.LogMessage("Connection state: " + connection.State.ToString());
                    return connection.State == System.Data.ConnectionState.Open;
                }
                catch
                {
                    log.LogMessage("Failed to connect to SQL");
                    return false;
                }
                finally
                {
                    // Close runs on success and on failure, before the using block disposes the
                    // connection.
                    connection.Close();
                }
            }
        }

        public bool IsUserAdmin(SqlCredential credential)
        {
            log.LogMessage("Checking if the user has administrative permissions");
            using (SqlConnection connection = GetConnection(credential))
            {
                // IS_SRVROLEMEMBER returns 1 when the current login is in the sysadmin role, so
                // any other value gives false.
                using (SqlCommand command = new SqlCommand("select IS_SRVROLEMEMBER('sysadmin') as IsAdmin", connection))
                {
                    try
                    {
                        connection.Open();
                        using (var reader = command.ExecuteReader())
                        {
                            reader.Read();
                            var result = reader.GetInt32(0) == 1;
                            reader.Close();
                            log.LogMessage($"IsUserAdmin: {result}");
                            return result;
                        }
                    }
                    catch
                    {
                        // A failed read also lands here, for example a NULL that GetInt32 cannot
                        // convert, so false covers both "not an admin" and "could not tell".
                        log.LogMessage("Failed to connect to SQL");
                        return false;
                    }
                    finally
                    {
                        connection.Close();
                    }
                }
            }
        }

        public bool IsMixedMode(SqlCredential credential)
        {
            log.LogMessage("Checking if the SQL instance has mixed mode authentication enabled");
            using (SqlConnection connection = GetConnection(credential))
            {
                using (SqlCommand command = new SqlCommand("SELECT SERVERPROPERTY('IsIntegratedSecurityOnly')", connection))
                {
                    try
                    {
                        connection.Open();
                        using (var reader = command.ExecuteReader())
                        {
                            reader.Read();
                            // IsIntegratedSecurityOnly is 1 when only Windows authentication is
                            // allowed and 0 for mixed mode, so 0 maps to true.
                            var result = reader.GetInt32(0) == 0;
                            reader.Close();
                            log.LogMessage($"Is mixed mode enabled: {result}");
                            return result;
                        }
                    }
                    catch
                    {
                        log.LogMessage("Failed to connect to SQL");
                        return false;
                    }
                    finally
                    {
                        connection.Close();
                    }
                }
            }
        }

        public SqlServerInstance GetInstanceInfo(SqlCredential credential)
        {
            log.LogMessage("Getting instance information");
            using (SqlConnection connection = GetConnection(credential))
            {
                // Edition is read into the Bits column. The third column takes the four characters
                // of @@VERSION that start at the first '<' and keeps the last two, so version text
                // containing "<X64>" yields "64".
                using (SqlCommand command = new SqlCommand("select SERVERPROPERTY('ProductVersion') as ProductVersion, "
                     + "SERVERPROPERTY('Edition') as Bits, "
                     + "RIGHT(SUBSTRING(@@VERSION, CHARINDEX('<', @@VERSION), 4), 2) as OsBits", connection))
                {
                    try
                    {
                        connection.Open();
                        using (var reader = command.ExecuteReader())
                        {
                            reader.Read();

                            // The 64-bit flag comes from the edition text containing "64", and
                            // Express from the edition containing "express" in any case. A
                            // ProductVersion such as "15.0.2000.5" becomes a Version with Major 15
                            // and Build 2000.
                            var sqlInstance = new SqlServerInstance(
                                credential.ServerName,
                                new System.Version(reader.GetString(0)),
                                reader.GetString(1).Contains("64"),
                                reader.GetString(2) == "64",
                                reader.GetString(1).ToLowerInvariant().Contains("express"));

                            reader.Close();

                            log.LogMessage("Successfully retrieved instance information");

                            return sqlInstance;
                        }
                    }
                    catch
                    {
                        log.LogMessage("Could not retrieve instance information");
                        // Null means the connection, the query or the parsing of a column failed.
                        return null;
                    }
                    finally
                    {
                        connection.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Returns every database name on the instance, system databases included. If something
        /// fails, the list holds whatever was read before the failure, which is empty when the
        /// connection could not open.
        /// </summary>
        public IList<string> GetDatabases(SqlCredential credential)
        {
            List<string> databases = new List<string>();
            using (SqlConnection connection = GetConnection(credential))
            {
                using (SqlCommand command = new SqlCommand(@"
                    SELECT name FROM sys.databases;
                ", connection))
                {
                    try
                    {
                        connection.Open();
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                databases.Add(reader["name"].ToString());
                            }
                        }
                    }
                    catch
                    {
                        log.LogMessage("Failed to connect to SQL");
                    }
                    finally
                    {
                        connection.Close();
                    }
                }
            }

            return databases;
        }

        public bool DatabaseExists(string databaseName, SqlCredential credential)
        {
            log.LogMessage("Checking if '" + databaseName + "' database exists");
            var result = false;
            using (SqlConnection connection = GetConnection(credential))
            {
                using (SqlCommand command = new SqlCommand("select name from sys.databases where name = @name", connection))
                {
                    // The name goes in as a parameter, so it is matched exactly as data. A null
                    // name is searched for as an empty string.
                    command.Parameters.AddWithValue("@name", databaseName ?? string.Empty);
                    try
                    {
                        connection.Open();
                        using (var reader = command.ExecuteReader())
                        {
                            reader.Read();
                            // HasRows is true when the query returned any matching row, whatever
                            // the preceding Read did.
                            if (reader.HasRows)
                            {
                                result = true;
                            }
                            reader.Close();

                            log.LogMessage($"determined that database '{databaseName}' {(result ? "exists" : "does not exist")}");

                            return result;
                        }
                    }
                    catch
                    {
                        log.LogMessage("Failed to connect to SQL");
                        return false;
                    }
                    finally
                    {
                        connection.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Builds the connection but does not open it; the caller owns it and must dispose it. It
        /// defaults to master, allows five seconds to connect, and uses integrated security when
        /// UseWindowsAuth is true. Otherwise it uses the username and password, with nulls replaced
        /// by empty strings.
        /// </summary>
        public SqlConnection GetConnection(SqlCredential credential, string database = "master")
        {
            var builder = new SqlConnectionStringBuilder
            {
                DataSource = credential.ServerName ?? string.Empty,
                InitialCatalog = database ?? string.Empty,
                ConnectTimeout = 5
            };
            if (credential.UseWindowsAuth)
            {
                builder.IntegratedSecurity = true;
            }
            else
            {
                builder.UserID = credential.Username ?? string.Empty;
                builder.Password = credential.Password ?? string.Empty;
            }
            return new SqlConnection(builder.ConnectionString);
        }

        /// <summary>
        /// Runs the query text as given and returns the first column of the first row. Null comes
        /// back both on failure and when the query yields no rows, while a SQL NULL in that cell
        /// comes back as DBNull.
        /// </summary>
        public object ExecuteQuery(SqlCredential credential, string query)
        {
            using (SqlConnection connection = GetConnection(credential))
            {
                using (SqlCommand command = new SqlCommand(query, connection))
                {
                    try
                    {
                        connection.Open();
                        return command.ExecuteScalar();
                    }
                    catch
                    {
                        log.LogMessage("Failed to connect");
                        return null;
                    }
                    finally
                    {
                        connection.Close();
                    }
                }
            }
        }
    }
}
