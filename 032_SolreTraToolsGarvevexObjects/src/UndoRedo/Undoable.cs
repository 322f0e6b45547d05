/*
 * Pairs a do action with an undo action and a description key. The description is looked up in the
 * state's strings and formatted with the stored arguments each time it is read, not once at
 * construction.
 */
using System;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;

namespace SolreTra.Tools.Garvevex.Objects.UndoRedo
{
    public class Undoable : IUndoable
    {
        private State state;
        public string Description
        {
            get { return string.Format(state.Strings.Get(descriptionKey), toStringables); }
        }
        private System.Action doAction;
        private System.Action undoAction;
        private string descriptionKey { get; set; }
        private object[] toStringables { get; set; }
        /// <summary>
        /// The redo argument is stored as the do action, so the first Do and every later redo run
        /// the same code.
        /// </summary>
        public Undoable(State state, System.Action redo, System.Action undo, string descriptionKey, params object[] toStringables)
        {
            this.state = state;
            this.descriptionKey = descriptionKey;
            this.doAction = redo;
            this.undoAction = undo;
            this.toStringables = toStringables;
        }
        public void Do()
        {
            doAction();
        }
        public void Undo()
        {
            undoAction();
        }

        public override string ToString()
        {
            return Description;
        }
    }
}
