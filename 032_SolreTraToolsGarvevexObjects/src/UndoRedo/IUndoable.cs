/*
 * Declares a described action that can be done and undone.
 */
namespace SolreTra.Tools.Garvevex.Objects.UndoRedo
{
    public interface IUndoable
    {
        string Description { get; }

        void Do();

        void Undo();
    }
}
