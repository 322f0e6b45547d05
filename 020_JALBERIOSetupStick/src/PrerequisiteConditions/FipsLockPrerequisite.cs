/*
 * Prerequisite that lists users whose stored passwords fail a retrievability test. RunCheck runs
 * only when credentials are set and the security database exists. It reads each user with a
 * non-empty password and keeps those that are not one of three built-in accounts and whose
 * password PasswordStorage.SIPS reports as not plain-text-retrievable. If any are found, it writes
 * their names to a timestamped temp file and marks itself applicable. GetMessageBlocks then builds
 * the warning text with a link that opens that file.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Windows;
using System.Windows.Documents;
using JALBERIO.Setup.Stick.SQL;
using SqlCredential = JALBERIO.Setup.Stick.SQL.SqlCredential;
using SolreTra.Garvevex.GarvevexSecurityLibrary.PasswordStorage;

namespace JALBERIO.Setup.Stick.PrerequisiteConditions
{
    public class FipsLockPrerequisite : IPrerequisite
    {
        private readonly IEngine engine;
        private readonly ISqlServerConnector sqlServerConnector;
        private readonly ILog log;

        /// <summary>
        /// Database holding tblUser; when it is absent the whole check is skipped.
        /// </summary>
        private const string SECURITY_DB_NAME = "GarvevexIII";

        private bool hasUsersThatWillBeLocked;
        private string outputUserFile;

        public FipsLockPrerequisite(IEngine engine, ISqlServerConnector sqlServerConnector, ILog log)
        {
            this.engine = engine;
            this.sqlServerConnector = sqlServerConnector;
            this.log = log;
        }
        
        public void RunCheck()
        {
            var sqlCredential = SqlCredential.FromEngineVariables(engine);
            if (sqlCredential == null)
            {
                return;
            }

            var usersThatWillBeLocked = new List<string>();

            // Checking existence first means a server without this database gives no warning and
            // runs no failing query.
            if (!sqlServerConnector.DatabaseExists(SECURITY_DB_NAME, sqlCredential))
            {
                log.LogMessage($"Did not find database '{SECURITY_DB_NAME}', not performing FIPS lock check.");
                return;
            }

            log.LogMessage($"Found database '{SECURITY_DB_NAME}', performing FIPS lock check.");
            using (var connection = sqlServerConnector.GetConnection(sqlCredential, SECURITY_DB_NAME))
            using (var cmd = new SqlCommand(@"
                SELECT UserName, Password FROM tblUser WHERE LEN(Password) > 0
            ", connection))
            {
                try
                {
                    connection.Open();
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var user = reader["UserName"].ToString();
                            var password = reader["Password"].ToString();
                            // Built-in accounts are never listed, whatever their stored password.
                            if (!IsInternalAccount(user) &&
                                !PasswordStorage.SIPS.IsPlainTextPasswordRetrievable(password))
                            {
                                usersThatWillBeLocked.Add(user);
                            }
                        }
                        
                        log.LogMessage($"Found {usersThatWillBeLocked.Count} FIPS lock users.");
                    }
                }
                catch (Exception e)
                {
                    // Users read before the exception are kept and still written out below.
                    log.LogMessage("Failed to determine FIPS lock users because:");
                    log.LogException(e);
                }
                finally
                {
                    connection.Close();
                }
            }

            if (usersThatWillBeLocked.Count > 0)
            {
                hasUsersThatWillBeLocked = true;
                // AppendAllLines creates the file if it is absent and otherwise appends to it.
                outputUserFile = $"{Path.GetTempPath()}LockedUsers_{DateTime.Now:yyyyMMddHHmmsss}.txt";
                log.LogMessage("Writing FIPS lock users to '" + outputUserFile + "'");
                File.AppendAllLines(outputUserFile, usersThatWillBeLocked);
            }
        }

        /// <summary>
        /// Case-insensitive match against three fixed account names.
        /// </summary>
        private static bool IsInternalAccount(string user)
        {
            return string.Equals(user, "IntraComputer", StringComparison.InvariantCultureIgnoreCase) ||
                string.Equals(user, "GarvevexSysAgent", StringComparison.InvariantCultureIgnoreCase) ||
                string.Equals(user, "BasicSysAgent", StringComparison.InvariantCultureIgnoreCase);
        }

        public bool IsApplicable()
        {
            return hasUsersThatWillBeLocked;
        }

        public bool ContainsHtml()
        {
            return false;
        }

        /// <summary>
        /// Relies on RunCheck having set outputUserFile. The link text is fixed while its target is
        /// the timestamped file, and the last two points are indented 15 units under the second
        /// line.
        /// </summary>
        public Block[] GetMessageBlocks()
        {
            return new Block[]
            {
                new Paragraph { Inlines = {
                    new Run("• " + Properties.Resources.FIPSLockWarningLine1 + " "),
                    CreateFileLink("LockedUsers.txt", outputUserFile),
                }},
                new Paragraph(new Run("• " + Properties.Resources.FIPSLockWarningLine2)) { Margin = new Thickness(0, 0, 0, 0) },
                new Paragraph(new Run("• " + Properties.Resources.FIPSLockWarningLine2a)) { Margin = new Thickness(15, 5, 0, 0) },
                new Paragraph(new Run("• " + Properties.Resources.FIPSLockWarningLine2b)) { Margin = new Thickness(15, 5, 0, 0) }
            };
        }

        public BlockCollection GetHtmlToXamlMessageBlocks()
        {
            return null;
        }

        /// <summary>
        /// The click handler passes the file URI to Process.Start so the file is opened outside the
        /// setup window.
        /// </summary>
        private static Hyperlink CreateFileLink(string name, string file)
        {
            var hyperLink = new Hyperlink(new Run(name)) { NavigateUri = new Uri("file://" + file) };
            hyperLink.RequestNavigate += (sender, args) =>
            {
                Process.Start(new ProcessStartInfo(args.Uri.AbsoluteUri));
            };

            return hyperLink;
        }
    }
}
