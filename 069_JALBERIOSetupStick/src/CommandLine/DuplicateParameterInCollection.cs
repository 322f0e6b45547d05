/*
 * Exception for a duplicated command-line argument, its message built from a resource format
 * string and that argument.
 */
using JALBERIO.Setup.Stick.Properties;
using System;

namespace JALBERIO.Setup.Stick.CommandLine
{
    public class DuplicateParameterInCollection : Exception
    {
        public DuplicateParameterInCollection(string argument) : base(string.Format(Resources.DuplicateParameterInCollection, argument))
        {

        }
    }
}
