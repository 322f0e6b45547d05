/*
 * Holds the server name and optional SQL login for one SQL Server connection, and checks that the
 * login is complete. The connection mode is derived rather than stored: a blank Password means
 * Windows authentication. Because of that, IsValid only reports a problem when a password was
 * given and the username is blank.
 */
using JALBERIO.Setup.Stick.Validation;
using JALBERIO.Setup.Stick.Validation.Attributes;
using System.ComponentModel.DataAnnotations;

namespace JALBERIO.Setup.Stick.SQL
{
    #region Credential
    public class SqlCredential : IValidatable
    {
        [Required(ErrorMessage = "Unable To Connect To SQL Instance.  Please Verify That A Supported Version Of SQL Exists.")]
        [SqlServerInstance]
        public string ServerName { get; private set; }
        [Username]
        public string Username { get; private set; }
        [Password]
        public string Password { get; private set; }
        /// <summary>
        /// True when Password is null, empty or whitespace. For example, ("srv", "sa", "") selects
        /// Windows authentication, and the connector then ignores the username.
        /// </summary>
        public bool UseWindowsAuth
        {
            get
            {
                return string.IsNullOrWhiteSpace(Password);
            }
        }

        #region ctors
        /// <summary>
        /// Targets "localhost" with Windows authentication, because Username and Password stay
        /// null.
        /// </summary>
        public SqlCredential() : this("localhost") { }
        public SqlCredential(string ServerName)
        {
            this.ServerName = ServerName;
        }
        public SqlCredential(string ServerName, string Username, string Password)
        {
            this.ServerName = ServerName;
            this.Username = Username;
            this.Password = Password;
        }
        #endregion

        #region methods
        public ResponseModelBase IsValid()
        {
            var result = new ResponseModelBase();

            // This branch is only reached with a non-blank password, so in practice the check
            // fails only when the username is blank.
            if (UseWindowsAuth == false)
            {
                if (string.IsNullOrWhiteSpace(Username) ||
                    string.IsNullOrWhiteSpace(Password))
                {
                    result.Results.Add(new FailedResult("SqlCredential", Properties.Resources.EnterSqlCredentials));
                }
            }

            return result;
        }
        #endregion
    }
    #endregion
}
