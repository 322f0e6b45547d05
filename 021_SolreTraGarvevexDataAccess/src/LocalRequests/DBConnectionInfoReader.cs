using System;
using System.IO;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    /// <summary>
    /// Reads the SQL login of the field database from its connection info file ("name=value"
    /// lines: User, Password). Without the file, or without a line, the value stays null and
    /// Windows authentication is used.
    /// </summary>
    internal class DBConnectionInfoReader
    {
        internal DBConnectionInfoReader(string path)
        {
            if (string.IsNullOrEmpty(path) || !File.Exists(path))
                return;
            foreach (string line in File.ReadAllLines(path))
            {
                int equals = line.IndexOf('=');
                if (equals <= 0)
                    continue;
                string name = line.Substring(0, equals).Trim();
                string value = line.Substring(equals + 1).Trim();
                if (name.Equals("User", StringComparison.OrdinalIgnoreCase) || name.Equals("Username", StringComparison.OrdinalIgnoreCase))
                    Username = value;
                else if (name.Equals("Password", StringComparison.OrdinalIgnoreCase))
                    Password = value;
            }
        }

        internal string Username { get; private set; }

        internal string Password { get; private set; }
    }
}
