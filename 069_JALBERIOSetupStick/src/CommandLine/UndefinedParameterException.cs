/*
 * Thrown when an argument matches no declared parameter; the message carries the lowercased id.
 */
using System;
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.CommandLine
{
    public class UndefinedParameterException : Exception
    {
        public UndefinedParameterException(string argument)
            : base(string.Format(Resources.UndefinedParameterException, argument))
        { }
    }
}
