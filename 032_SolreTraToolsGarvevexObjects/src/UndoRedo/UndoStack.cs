/*
 * Fronts a root UndoableTransaction that is never closed. Every Do, Undo and Redo passes to that
 * root and from there to the innermost open nested transaction. StartTransaction opens a nested
 * transaction whose token closes it, and IgnoreSection runs work that is done but not recorded.
 */
using System;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.UndoRedo
{
    public class UndoStack
    {
        private State state;
        private UndoableTransaction baseTransaction;
        /// <summary>
        /// Nesting depth of IgnoreSection calls; while it is above zero, Do and StartTransaction
        /// run their work without adding it to history.
        /// </summary>
        private int ignore;
        public UndoStack(State state)
        {
            this.state = state;
            baseTransaction = new UndoableTransaction(state, "undoredo.transactions.base");
        }

        public void Do(IUndoable undoable)
        {
            if (ignore > 0)
            {
                undoable.Do();
            }
            else
            {
                baseTransaction.Do(undoable);
            }
        }
        public void Undo()
        {
            baseTransaction.Undo();
        }
        public void Redo()
        {
            // The root's parameterless Do replays the most recently undone entry, which is what
            // redo means here.
            baseTransaction.Do();
        }
        public string PeekUndo()
        {
            if (baseTransaction.UndoCount == 0)
                return null;
            else
                return baseTransaction.PeekUndo();
        }
        public string PeekRedo()
        {
            return baseTransaction.PeekRedo();
        }

        public bool CanUndo { get { return baseTransaction.CanUndo; } }
        public bool CanRedo { get { return baseTransaction.CanRedo; } }
        public int UndoCount { get { return baseTransaction.UndoCount; } }
        public int RedoCount { get { return baseTransaction.RedoCount; } }

        public TransactionToken StartTransaction(string description, params object[] toStringables)
        {
            UndoableTransaction ut = new UndoableTransaction(state, description, toStringables);
            if (ignore > 0)
            {
                ut.Do();
            }
            else
            {
                baseTransaction.Do(ut);
            }
            // Disposing the token marks ut closed, after which the root treats it as one entry
            // that undoes and redoes as a whole.
            return new TransactionToken(() => EndTransaction(ut));
        }
        private void EndTransaction(UndoableTransaction ut)
        {
            ut.CloseTransaction();
        }
        public void IgnoreSection(Action action)
        {
            ignore++;
            action();
            ignore--;
        }
    }
}
