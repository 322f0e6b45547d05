/*
 * Holds a login user's id and trimmed name, and throws SoapException if the id is below 1 or the
 * name is empty.
 */
using Garvevex.Components.Soap.Constants;

namespace Garvevex.Components.Soap.Components.Login
{
    public class LoginUser
    {
        public LoginUser(int id, string name)
        {
            Id = id;
            if (id < 1)
            {
                throw new SoapException(string.Format(SoapErrors.InvalidUserIdFormat, id));
            }

            Name = (name ?? string.Empty).Trim();
            // Checks the untrimmed argument, but a whitespace-only name fails here as it would if
            // trimmed.
            if (string.IsNullOrWhiteSpace(name))
            {
                throw new SoapException(SoapErrors.EmptyUserName);
            }
        }

        public int Id { get; }
        public string Name { get; }
    }
}
