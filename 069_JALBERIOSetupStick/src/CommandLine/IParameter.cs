/*
 * A declared command-line switch, identified by Id, that writes its value into the engine.
 */
namespace JALBERIO.Setup.Stick.CommandLine
{
    public interface IParameter
    {
        string Id { get; }
        bool IsRequired { get; }

        void PerformMapping(IEngine engine, string value);
    }
}
