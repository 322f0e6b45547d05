/*
 * A validation result pairing a key with its message.
 */
namespace JALBERIO.Setup.Stick.Validation
{
    public interface IResult
    {
        string Key { get; }
        string Message { get; }
    }
}
