/*
 * Maps a command-line flag to an engine string variable: only the exact value "True" stores "True"
 * under Id, any other value leaves the variable untouched, and the flag is never required.
 */
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.CommandLine
{
    public class BooleanParameter : IParameter
    {
        public string Id { get; private set; }
        public bool IsRequired { get { return false; } }

        public BooleanParameter(string Id)
        {
            this.Id = Id;
        }

        public void PerformMapping(IEngine engine, string value)
        {
            if (value == bool.TrueString)
                engine.StringVariables[Id] = bool.TrueString;
        }
    }
}
