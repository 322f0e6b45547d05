/*
 * A validating view that exposes a model of the given type.
 */
namespace JALBERIO.Setup.Stick.UI
{
    public interface IViewWithModel<ModelType> : IViewWithValidation, IView
    {
        ModelType Model { get; }
    }
}
