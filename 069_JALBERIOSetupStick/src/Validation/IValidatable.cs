/*
 * Objects that validate themselves and return the outcome as a response model.
 */
namespace JALBERIO.Setup.Stick.Validation
{
    public interface IValidatable
    {
        ResponseModelBase IsValid();
    }
}
