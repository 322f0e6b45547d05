/*
 * Thrown when a required switch is absent, or when a switch that needs a value arrives as a bare
 * flag.
 */
using System;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.CommandLine
{
    public class MissingRequiredParameterException : Exception
    {
        public MissingRequiredParameterException(string argument)
            : base(string.Format(Resources.MissingRequiredParameter, argument))
        { }
    }
}
