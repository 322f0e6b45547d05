/*
 * Configures SQL Server Express on the local machine. It first checks that the server is Express
 * edition and runs on this machine, then sets the server default language to match the current
 * culture, and finally gives the sa login a random password and disables it. Main builds
 * Parameters, which may exit, then a Log, and calls IsLocalSqlExpress. Only when that returns true
 * does it open separate connections for the language step and the sa step. Errors from the two sa
 * statements are logged and skipped. Any other exception ends the process with OTHER_EXCEPTION. A
 * server that fails the check is only logged, and the process then exits with code 0.
 */
using System;
using System.Data.SqlClient;
using System.Globalization;

namespace JALBERIO.Setup.SqlConfigHelper
{
    class Program
    {
        static void Main(string[] args)
        {
            var parameters = new Parameters(args);
			var log = new Log(parameters.LogFile);

			try
			{
				if (IsLocalSqlExpress(parameters.ConnectionString, log))
				{
					using (var conn = new SqlConnection(parameters.ConnectionString))
					{
						using (var cmd = new SqlCommand())
						{
							// The numeric locale identifier of the current culture is looked up in
							// sys.syslanguages. The langid that matches becomes the server default
							// language.
							var lcid = CultureInfo.CurrentCulture.LCID;
                            log.LogMessage(string.Format("lcid: {0}", lcid));
                            cmd.Connection = conn;
							cmd.Parameters.AddWithValue("LCID", lcid);
							cmd.Connection.Open();
							cmd.CommandTimeout = 90;
							cmd.CommandText = "SELECT langid FROM sys.syslanguages WHERE lcid = @LCID";

							// ExecuteScalar returns null when no row matches, so a culture with no
							// SQL Server language skips the configuration. The langid column is
							// smallint, which is why the result is unboxed as Int16.
							var langidResult = cmd.ExecuteScalar();
                            if (langidResult != null)
                            {
                                var langid = (Int16)langidResult;
                                log.LogMessage("langid: " + langid);
                                cmd.Parameters.AddWithValue("LANGID", langid);
                                cmd.CommandText = "EXEC sp_configure 'default language', @LANGID";
                                cmd.ExecuteNonQuery();
                                // RECONFIGURE makes the value set by sp_configure take effect on
                                // the running server.
                                cmd.CommandText = "RECONFIGURE";
                                cmd.ExecuteNonQuery();
                            }
                            else
                            {
                                log.LogMessage("SQL does not support that language");
                            }
						}
					}

                    using (var conn = new SqlConnection(parameters.ConnectionString))
                    {
                        using (var cmd = new SqlCommand())
                        {
                            log.LogMessage("Setting SA password to random value");
                            // The GUID password is never logged or stored, so after this step the
                            // sa password is unknown.
                            var saPassword = Guid.NewGuid().ToString();
                            cmd.Connection = conn;
                            cmd.Connection.Open();
                            cmd.CommandTimeout = 90;
                            cmd.Parameters.AddWithValue("PASSWORD", saPassword);
                            // The statement runs as dynamic SQL. QUOTENAME turns the parameter
                            // into a single-quoted literal and doubles any embedded quote. The
                            // 36-character GUID is within QUOTENAME's 128-character input limit.
                            cmd.CommandText = "DECLARE @sql nvarchar(max); SET @sql = N'ALTER LOGIN [sa] WITH PASSWORD=' + QUOTENAME(@PASSWORD, ''''); EXEC (@sql)";

                            // Each sa statement has its own catch. A failed password change
                            // therefore still lets the disable step run, and neither failure
                            // reaches the outer handler or changes the exit code.
                            try
                            {
                                cmd.ExecuteNonQuery();
                            }
                            catch (Exception ex)
                            {
                                log.LogError(ex.Message);
                            }

                            cmd.CommandText = string.Format("ALTER LOGIN [sa] DISABLE");

                            try
                            {
                                cmd.ExecuteNonQuery();
                            }
                            catch (Exception ex)
                            {
                                log.LogError(ex.Message);
                            }
                        }
                    }
                }
			}
			catch (Exception ex)
			{
				log.LogError(ex.Message);
				Environment.Exit(ExitCodes.OTHER_EXCEPTION);
			}
		}

        static bool IsLocalSqlExpress(string connectionString, Log log)
        {
			try
			{
				using (var conn = new SqlConnection(connectionString))
				{
					using (var cmd = new SqlCommand())
					{
						cmd.Connection = conn;
						cmd.Connection.Open();
						cmd.CommandTimeout = 90;

						cmd.CommandText = "SELECT SERVERPROPERTY('EngineEdition')";
						object oEngineEdition = cmd.ExecuteScalar();
						// SQL Server reports EngineEdition 4 for Express. A null or any other
						// value rejects the server.
						if (oEngineEdition == null || Convert.ToInt32(oEngineEdition) != 4)
						{
							log.LogError("SQL Server is not Express edition.");
							return false;
						}

						cmd.CommandText = "SELECT @@SERVERNAME";
						string serverName = Convert.ToString(cmd.ExecuteScalar());
						string machineName = Environment.MachineName;
						if (!serverName.Equals(machineName, StringComparison.OrdinalIgnoreCase))
						{
							log.LogError(string.Format("SQL Server is not local. @@SERVERNAME = {0}, MACHINE = {1}.", serverName, machineName));
							return false;
						}

						return true;
					}
				}
			}
			catch (Exception ex)
			{
				log.LogError(ex.Message);
				Environment.Exit(ExitCodes.OTHER_EXCEPTION);
				return false;
			}
        }
    }
}
