/*
 * Command-line parameter that hands a boolean to a caller-supplied callback: the exact,
 * case-sensitive value "True" gives true, and anything else, including "true" or null, gives
 * false. It is never required and ignores the engine.
 */
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.CommandLine
{
    public class GenericBooleanParameter : IParameter
    {
        public delegate void FunctionMap(bool value);

        private FunctionMap function;

        public string Id { get; private set; }
        public bool IsRequired { get { return false; } }

        public GenericBooleanParameter(string Id, FunctionMap function)
        {
            this.Id = Id;
            this.function = function;
        }

        public void PerformMapping(IEngine engine, string value)
        {
            function.Invoke(value == bool.TrueString);
        }
    }
}
