/*
 * Thrown when a command-line switch is repeated; the offending argument is formatted into the
 * resource message.
 */
using System;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.CommandLine
{
    public class DuplicateParameterException : Exception
    {
        public DuplicateParameterException(string argument)
            : base(string.Format(Resources.DuplicateParameterException, argument))
        { }
    }
}
