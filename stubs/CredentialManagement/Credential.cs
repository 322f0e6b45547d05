// Stand-in for the CredentialManagement library (Credential, PersistanceType), which wraps the
// Windows Credential Manager (CredRead/CredWrite/CredDelete) and is not served. It keeps each
// target's user name and password in a file of its own under the user's local application data
// folder (CredentialManagement/<target>), so Save, Load and Delete work on any system.
using System;
using System.IO;
using System.Text;

namespace CredentialManagement
{
    public enum PersistanceType
    {
        Session = 1,
        LocalComputer = 2,
        Enterprise = 3
    }

    public class Credential
    {
        public string Target { get; set; }

        public string Username { get; set; }

        public string Password { get; set; }

        public PersistanceType PersistanceType { get; set; } = PersistanceType.LocalComputer;

        private string FilePath
        {
            get
            {
                string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CredentialManagement");
                return Path.Combine(folder, Convert.ToBase64String(Encoding.UTF8.GetBytes(Target ?? string.Empty)).Replace('/', '_'));
            }
        }

        public bool Save()
        {
            if (string.IsNullOrEmpty(Target))
            {
                return false;
            }
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
            File.WriteAllLines(FilePath, new[] { Encode(Username), Encode(Password) });
            return true;
        }

        public bool Load()
        {
            if (string.IsNullOrEmpty(Target) || !File.Exists(FilePath))
            {
                return false;
            }
            string[] lines = File.ReadAllLines(FilePath);
            Username = Decode(lines[0]);
            Password = Decode(lines[1]);
            return true;
        }

        public bool Delete()
        {
            if (string.IsNullOrEmpty(Target) || !File.Exists(FilePath))
            {
                return false;
            }
            File.Delete(FilePath);
            return true;
        }

        private static string Encode(string value) => Convert.ToBase64String(Encoding.UTF8.GetBytes(value ?? string.Empty));

        private static string Decode(string value) => Encoding.UTF8.GetString(Convert.FromBase64String(value));
    }
}
