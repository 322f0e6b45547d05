using SolreTra.Garvevex.DataAccess.Fdb.LocalRequests;

using Microsoft.Win32;

using System;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// This class is used to create a connection to the FDB.
    /// </summary>
    public class FdbConnection : IDisposable
    {

        #region Constants

        /// <summary>
        /// Fallback server used when the registry key is missing, its values are empty, or reading
        /// it throws.
        /// </summary>
        private const string DefaultServer = "(local)";

        #endregion

        #region Member Variables

        /// <summary>
        /// Default database name for FDB.
        /// </summary>
        public static string LibraryDatabaseName = "fdb_control";

        /// <summary>
        /// instance name for sql express server.
        /// </summary>
        public static string LocalDbServerName = string.Empty;

        /// <summary>
        /// Shared by all instances: it is created on the first parameterless Open and reused after
        /// that, so a later change to FdbConnectionInfoPath is not picked up.
        /// </summary>
        private static DBConnectionInfoReader s_dbConnectionInfo = null;

        private string m_strServer;

        private string m_strDatabase;

        private string m_strPassword;

        private string m_strUser;

        private SqlConnection sqlConn;	// Database Connection Object.

        #endregion

        #region Properties

        /// <summary>
        /// The Hostname of the SQL Server database engine to
        /// accept connections from.
        /// </summary>
        public string Server
        {
            get { return m_strServer; }
        }

        /// <summary>
        /// The Name of the FDB to create or open.
        /// </summary>
        public string Database
        {
            get { return m_strDatabase; }
        }

        /// <summary>
        /// The SQL Server login password used to control access to the FDB.
        /// </summary>
        public string Password
        {
            get { return m_strPassword; }
        }

        /// <summary>
        /// The SQL Server login user used to control access to the FDB.
        /// </summary>
        public string User
        {
            get { return m_strUser; }
        }

        public FdbConnection()
        {
        }

        /// <summary>
        /// Static constructor.
        /// </summary>
        static FdbConnection()
        {
            // Runs once per process and leaves its result only in LocalDbServerName. Worked cases
            // for FullDBServer: "HOST\MSSQLSERVER" gives "HOST", "MSSQLSERVER" or "." gives
            // "(local)", "SQLEXPRESS" gives "(local)\SQLEXPRESS", and "LAPTOP001\SQLEXPRESS" is
            // kept as is.
            Microsoft.Win32.RegistryKey localMachine = Microsoft.Win32.Registry.LocalMachine;

            string serverName = DefaultServer;

            try
            {
                // procure server name from registry.
                const string keyPath = @"SOFTWARE\SolreTra\CCT";

                // open key may return null; this is acceptable.
                RegistryKey cctInfo = localMachine.OpenSubKey(keyPath, false);

                if (cctInfo != null)
                {
                    string dbServerShort;

                    string dbServerFull;

                    using (cctInfo)
                    {
                        // e.g. "(local)"
                        dbServerShort = (string)cctInfo.GetValue("DBServer");

                        // e.g. "(local)/FMSSQLSERVER"
                        dbServerFull = (string)cctInfo.GetValue("FullDBServer", dbServerShort);
                    }

                    // After these two checks dbServerFull is never null or empty. A value stored
                    // as a non-string type fails the cast and lands in the catch, which gives
                    // "(local)".
                    if (string.IsNullOrEmpty(dbServerShort))
                    {
                        dbServerShort = DefaultServer;
                    }

                    if (string.IsNullOrEmpty(dbServerFull))
                    {
                        dbServerFull = dbServerShort;
                    }

                    // Only the trailing default instance name is cut off, at the last backslash.
                    if (dbServerFull.EndsWith(@"\MSSQLSERVER", StringComparison.InvariantCultureIgnoreCase))
                    {
                        // by default, sql server would install a dbserver by name "MSSQLSERVER"
                        // in this case, set the server name with only (local).
                        // e.g. "(local)"
                        serverName = dbServerFull.Substring(0, dbServerFull.LastIndexOf(@"\"));
                    }
                    else
                    {
                        // A bare name with no backslash is taken as an instance on this machine
                        // unless it names the default instance or the local host.
                        if (!dbServerFull.Contains(@"\"))
                        {
                            // when db server is installed with a name "MSSQLSERVER" and the
                            // registry value "FullDBServer" equals "MSSQLSERVER", then this causes
                            // the connection to fail since the default does not equal "(local)".
                            // if full db server name =MSSQLSERVER  then set serverName = DefaultServer.
                            // if full db server name = local then server name = "(local)\\" + fulldbservername.
                            // if full db server is something else, then set server name =
                            //      as found in full db server name (e.g. "LAPTOP001\\SQLEXPRESS").
                            if (dbServerFull.Equals("MSSQLSERVER", StringComparison.InvariantCultureIgnoreCase))
                            {
                                serverName = DefaultServer;
                            }
                            else if (!IsDefaultServer(dbServerFull))
                            {
                                serverName = @"(local)\" + dbServerFull;
                            }
                            else
                            {
                                serverName = DefaultServer;
                            }
                        }
                        else
                        {
                            // Already in "host\instance" form, so it is used verbatim.
                            serverName = dbServerFull;
                        }
                    }
                }
            }
            catch (Exception)
            {
                // any problems opening reg.key. fallback to default configuration.
                //
                serverName = DefaultServer;
            }
            finally
            {
                // Runs on every path. cctInfo has already been disposed by its using block.
                localMachine.Close();
            }

            LocalDbServerName = serverName;
        }

        // Return if the inputted string compares to the default server
        private static bool IsDefaultServer(string s)
        {
            // "(local)" is matched ignoring case. s must not be null.
            return
                s.Equals(DefaultServer, StringComparison.InvariantCultureIgnoreCase)
                    || s.Equals(@".");
        }

        /// <summary>
        /// Open a connection to an FDB using the windows user name and password for security.
        /// </summary>
        /// <param name="dbServerName"> The name of the database server.</param>
        /// <param name="databaseName"> The name of the database to open. </param>
        public void Open(string dbServerName, string databaseName)
        {
            // Replace the delimiter from "//" to "\\" for a win machine.
            dbServerName = dbServerName.Replace("//", "\\");
            // "//" is replaced first so that "HOST//SQLEXPRESS" becomes one backslash, not two.
            // dbServerName must not be null.
            dbServerName = dbServerName.Replace("/", "\\");

            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
            // A null name becomes an empty catalog, so SQL Server opens the login's default
            // database.
            builder.InitialCatalog = databaseName ?? string.Empty;
            builder.DataSource = dbServerName;
            // Windows authentication with pooling left at its default. This overload does not set
            // the Server, Database, User or Password properties.
            builder.IntegratedSecurity = true;

            sqlConn =
                new SqlConnection(builder.ConnectionString);

            try
            {
                sqlConn.Open();
            }
            catch (Exception ex)
            {
                string msg = "Unable to open a connection to the DB named " + databaseName + " at " +
                                dbServerName + " using the current user's Windows account credentials. \n Inner Exception:\n";

                Trace.WriteLine(TraceLevel.Error,
                    msg + ex, "FdbConnection", "Open");
                // The original exception is kept as the inner exception. sqlConn still holds the
                // unopened connection.
                throw new ApplicationException(msg, ex);
            }
        }

        /// <summary>
        /// Open a connection to an FDB.
        /// </summary>
        /// <param name="server">The name of the machine that SQL Server is running on.</param>
        /// <param name="database">The name of the FDB.</param>
        /// <param name="user">The name of the person who owns the database.</param>
        /// <param name="password">The user's password.</param>
        public void Open(string server, string database, string user, string password)
        {
            // The fields are set before the attempt, so the properties show the values tried even
            // when Open throws.
            m_strPassword = password;
            m_strUser = user;
            m_strServer = server;
            m_strDatabase = database;
            // Replace the delimiter from "//" to "\\" for a win machine.
            m_strServer = m_strServer.Replace("//", "\\");
            m_strServer = m_strServer.Replace("/", "\\");

            Trace.WriteLine(TraceLevel.Verbose, "Connection server string : " + m_strServer, "FdbConnection", "Open");

            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
            builder.UserID = m_strUser ?? string.Empty;
            builder.Password = m_strPassword ?? string.Empty;
            builder.InitialCatalog = m_strDatabase ?? string.Empty;
            builder.DataSource = m_strServer;
            // With pooling off, Close ends the physical connection instead of returning it to a
            // pool.
            builder.Pooling = false;

            sqlConn = new SqlConnection();
            sqlConn.ConnectionString = builder.ConnectionString;

            try
            {
                sqlConn.Open();
            }
            catch (Exception ex)
            {

                // The message carries the database, user and server but not the password.
                string msg =
                    string.Format("Unable to open a connection to the FDB named {0} as user {1} @ {2}. Check configuration for correct names and password.\n Inner Exception:\n",
                                    m_strDatabase,
                                    m_strUser,
                                    m_strServer);

                Trace.WriteLine(TraceLevel.Error,
                    msg + ex, "FdbConnection", "Open");
                throw new ApplicationException(msg, ex);
            }
        }


        /// <summary>
        /// Open a connection to the FDB and server named in the configuration.
        /// </summary>
        public void Open()
        {
            m_strDatabase = CCTConfiguration.FdbDataBaseName;
            m_strServer = CCTConfiguration.FdbServerHostname;

            // Replace the delimiter from "//" to "\\" for a win machine.
            m_strServer = m_strServer.Replace("//", "\\");
            m_strServer = m_strServer.Replace("/", "\\");

            if (s_dbConnectionInfo == null)
            {
                s_dbConnectionInfo = new DBConnectionInfoReader(CCTConfiguration.FdbConnectionInfoPath);
            }

            m_strUser = s_dbConnectionInfo.Username;

            m_strPassword = s_dbConnectionInfo.Password;

            // check if um/pwd are present in the hdr. ok to not have um/pw's in the FdbConnection.Info
            if (m_strUser != null && m_strPassword != null)
            {
                // SQL login is used only when both user and password are present. If either is
                // null, the Windows-authentication overload is used.
                Open(m_strServer, m_strDatabase, m_strUser, m_strPassword);
            }
            else
            {
                Open(m_strServer, m_strDatabase);
            }
        }

        /// <summary>
        /// Close the connection to this FDB.
        /// </summary>
        public void Close()
        {
            // Close and Dispose do the same thing and may both be called. Closing an already
            // closed SqlConnection does nothing.
            Dispose();
        }

        /// <summary>
        /// Get a reference to the underlying database connection object.
        /// </summary>
        /// <returns></returns>
        public SqlConnection ToSqlConnection()
        {
            // Null before the first Open.
            return sqlConn;
        }

        #endregion


        /// <summary>
        /// Returns default Command object bound to this FDB Connection.
        /// The SqlCommand will have the connection and CommandType defaults set
        /// to this object and CommandType.StoredProcedure respectively.
        /// </summary>
        public SqlCommand DefaultCommand
        {
            get
            {
                // A new command is built on each access, and the caller owns it.
                SqlCommand sqlComm = new SqlCommand();

                // Set up the command object
                sqlComm.Connection = sqlConn;
                sqlComm.CommandType = CommandType.StoredProcedure;
                // CommandTimeout is in seconds, so 300000 is about 83 hours.
                sqlComm.CommandTimeout = 300000;
                return sqlComm;
            }
        }

        public void Dispose()
        {
            // Does nothing before the first Open.
            if (sqlConn != null)
            {
                sqlConn.Close();
            }
        }
    }
}
