/*
 * Records a history of undoable items in two linked lists whose Last nodes are the newest undo and
 * redo entries; items can themselves be transactions, nested to any depth. While the newest undo
 * entry is an open transaction, Do, Undo, CanUndo, CanRedo, PeekUndo and PeekRedo pass straight to
 * it, so work lands in the innermost open transaction. An open transaction steps one item at a
 * time. Once CloseTransaction runs, it undoes or replays all its items as one step.
 */
using System.Collections.Generic;
using System.ComponentModel;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.UndoRedo
{
    public class UndoableTransaction : IUndoable
    {
        private State state;
        public string Description
        {
            get { return string.Format(state.Strings.Get(DescriptionKey), ToStringables); }
        }
        /// <summary>
        /// Starts open and only CloseTransaction changes it; nothing sets it back to open.
        /// </summary>
        public bool IsOpen { get; private set; } = true;
        public bool CanUndo
        {
            get
            {
                // With an open child last, the answer is the child's, so a just-started empty
                // transaction reports false even though it is itself an undo entry.
                if (UndoTransactionList.Count > 0 && UndoTransactionList.Last.Value is UndoableTransaction && (UndoTransactionList.Last.Value as UndoableTransaction).IsOpen)
                    return (UndoTransactionList.Last.Value as UndoableTransaction).CanUndo;
                else
                    return UndoTransactionList.Count > 0;
            }
        }
        public bool CanRedo
        {
            get
            {
                if (UndoTransactionList.Count > 0 && UndoTransactionList.Last.Value is UndoableTransaction && (UndoTransactionList.Last.Value as UndoableTransaction).IsOpen)
                    return (UndoTransactionList.Last.Value as UndoableTransaction).CanRedo;
                else
                    return RedoTransactionList.Count > 0;
            }
        }
        public int UndoCount
        {
            get
            {
                return UndoTransactionList.Count;
            }
        }
        public int RedoCount
        {
            get
            {
                return RedoTransactionList.Count;
            }
        }

        public UndoableTransaction(State state, string descriptionKey, params object[] toStringables)
        {
            this.state = state;
            this.DescriptionKey = descriptionKey;
            this.ToStringables = toStringables;
        }
        /// <summary>
        /// A closed transaction replays its redo list from Last. If A, B and C were undone as a
        /// whole, they were added to the redo list as C, B, A, so Last is A and the loop runs A, B,
        /// C in their first order.
        /// </summary>
        public void Do()
        {
            if (UndoTransactionList.Count > 0 && UndoTransactionList.Last.Value is UndoableTransaction && (UndoTransactionList.Last.Value as UndoableTransaction).IsOpen)
            {
                UndoTransactionList.Last.Value.Do();
            }
            else if (RedoTransactionList.Count > 0 && IsOpen)
            {
                IUndoable item = RedoTransactionList.Last.Value;
                // The item moves to the undo list before it runs, so the next Undo finds it on
                // top.
                UndoTransactionList.AddLast(item);
                RedoTransactionList.RemoveLast();
                item.Do();
            }
            else
            {
                while (RedoTransactionList.Count > 0)
                {
                    IUndoable item = RedoTransactionList.Last.Value;
                    UndoTransactionList.AddLast(item);
                    item.Do();
                    RedoTransactionList.RemoveLast();
                }
            }
        }
        public void Do(IUndoable undoable)
        {
            if (UndoTransactionList.Count > 0 && UndoTransactionList.Last.Value is UndoableTransaction && (UndoTransactionList.Last.Value as UndoableTransaction).IsOpen)
            {
                (UndoTransactionList.Last.Value as UndoableTransaction).Do(undoable);
                return;
            }
            else if (IsOpen)
            {
                UndoTransactionList.AddLast(undoable);
                // A new item makes the redo history stale, so that history is dropped before the
                // item runs. A closed transaction neither records nor runs the item.
                RedoTransactionList.Clear();
                undoable.Do();
            }
        }
        public void Undo()
        {
            if (UndoTransactionList.Count > 0 && UndoTransactionList.Last.Value is UndoableTransaction && (UndoTransactionList.Last.Value as UndoableTransaction).IsOpen)
            {
                (UndoTransactionList.Last.Value as UndoableTransaction).Undo();
            }
            else if (UndoTransactionList.Count > 0 && IsOpen)
            {
                IUndoable item = UndoTransactionList.Last.Value;
                RedoTransactionList.AddLast(item);
                UndoTransactionList.RemoveLast();
                item.Undo();
            }
            else
            {
                // When closed, every item is undone newest first and appended to the redo list,
                // which leaves the oldest at Last for the replay in Do.
                while (UndoTransactionList.Count > 0)
                {
                    IUndoable item = UndoTransactionList.Last.Value;
                    RedoTransactionList.AddLast(item);
                    UndoTransactionList.RemoveLast();
                    item.Undo();
                }
            }
        }

        public void CloseTransaction()
        {
            IsOpen = false;
        }
        public string PeekUndo()
        {
            string description = "";

            // Returns null for an empty list. Through an open child it returns the child's result,
            // which is null while the child is still empty.
            if (UndoTransactionList.Count == 0)
                return null;
            else if (UndoTransactionList.Last.Value is UndoableTransaction && (UndoTransactionList.Last.Value as UndoableTransaction).IsOpen)
            {
                description = (UndoTransactionList.Last.Value as UndoableTransaction).PeekUndo();
            }
            else
            {
                description = UndoTransactionList.Last.Value.Description;
            }
            return description;
        }
        public string PeekRedo()
        {
            string description = null;

            if (UndoTransactionList.Count > 0 && UndoTransactionList.Last.Value is UndoableTransaction && (UndoTransactionList.Last.Value as UndoableTransaction).IsOpen)
            {
                description = (UndoTransactionList.Last.Value as UndoableTransaction).PeekRedo();
            }
            else if (RedoTransactionList.Count > 0)
            {
                // Without an open child, the newest redo entry names what the next Redo will run.
                description = RedoTransactionList.Last.Value.Description;
            }
            return description;

        }

        public LinkedList<IUndoable> UndoTransactionList = new LinkedList<IUndoable>();
        public LinkedList<IUndoable> RedoTransactionList = new LinkedList<IUndoable>();

        string DescriptionKey { get; set; }
        object[] ToStringables { get; set; }
    }
}
