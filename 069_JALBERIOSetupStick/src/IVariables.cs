/*
 * Named engine variables of one type, readable, writable and checkable for presence.
 */
namespace JALBERIO.Setup.Stick
{
    public interface IVariables<T>
    {
        T this[string name] { get; set; }
        bool Contains(string name);
    }
}
