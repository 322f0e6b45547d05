/*
 * Command-line parameter that forwards the raw value unchanged to a caller-supplied callback and
 * ignores the engine. Whether it is required is fixed at construction and defaults to false.
 */
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.CommandLine
{
    public class GenericStringParameter : IParameter
    {
        public delegate void FunctionMap(string value);

        private FunctionMap function;

        public string Id { get; private set; }
        public bool IsRequired { get; private set; }

        public GenericStringParameter(string Id, FunctionMap function, bool IsRequired = false)
        {
            this.Id = Id;
            this.function = function;
            this.IsRequired = IsRequired;
        }

        public void PerformMapping(IEngine engine, string value)
        {
            function.Invoke(value);
        }
    }
}
