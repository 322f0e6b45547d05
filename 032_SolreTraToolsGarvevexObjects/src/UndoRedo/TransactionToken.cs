/*
 * Runs a given finish action once, on whichever of Dispose or EndTransaction comes first, so a
 * using block can end a transaction.
 */
using System;

namespace SolreTra.Tools.Garvevex.Objects.UndoRedo
{
    public class TransactionToken : IDisposable
    {
        private System.Action finishAction;
        private bool disposed;
        public TransactionToken(System.Action finishAction)
        {
            this.finishAction = finishAction;
        }
        public void EndTransaction()
        {
            Dispose();
        }
        public void Dispose()
        {
            if (!disposed)
            {
                disposed = true;
                finishAction();
            }
        }
    }
}
