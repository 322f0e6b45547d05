/*
 * Thin static wrapper around the CredentialManagement Credential type that reads, saves and
 * deletes an entry by target name; UserPass carries the result of a read.
 */
namespace Evvedor.Ui.Utility
{
    using CredentialManagement;

    public class CredentialUtility
    {
        public static UserPass GetCredential(string target)
        {
            Credential credential = new Credential { Target = target };

            // A failed Load yields a UserPass holding two empty strings rather than null, so
            // callers test the fields, not the object.
            if (!credential.Load())
            {
                return new UserPass("", "");
            }

            return new UserPass(credential.Username, credential.Password);
        }

        /// <summary>
        /// Returns the result of Save; the delete below returns the result of Delete.
        /// </summary>
        public static bool SetCredentials(string target, string username, string password, PersistanceType persistenceType)
        {
            return new Credential
            {
                Target = target,
                Username = username,
                Password = password,
                PersistanceType = persistenceType
            }.Save();
        }

        public static bool RemoveCredentials(string target)
        {
            return new Credential { Target = target }.Delete();
        }
    }

    public class UserPass
    {
        public string Username;
        public string Password;
        public UserPass(string uname, string pwd)
        {
            this.Username = uname;
            this.Password = pwd;
        }
    }
}
