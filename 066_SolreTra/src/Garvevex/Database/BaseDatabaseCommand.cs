using System;
using System.Data;

namespace SolreTra.Garvevex.Database
{
    /// <summary>
    /// This class wraps an IDatabaseCommand with methods and properties
    /// that all Garvevex database commands need.
    /// </summary>
    public abstract class BaseDatabaseCommand<TResult> : ICommand<TResult>
    {
        #region Private Fields

        /// <summary>
        /// Assigned exactly once by the derived constructor through DatabaseCommand; every public
        /// member forwards to it and fails if it was never assigned.
        /// </summary>
        private IDatabaseCommand<TResult> databaseCommand;

        #endregion

        #region Public Methods

        public IAsyncResult BeginExecute(AsyncCallback callersCallback, object callersState)
        {
            return databaseCommand.BeginExecute(callersCallback, callersState);
        }

        /// <summary>
        /// This method performs the EndExecute for this query
        /// and returns the value determined by the abstract method
        /// ReadHandler
        /// </summary>
        /// <param name="callersContext">The original IAsyncResult returned by the
        /// Begin call. 
        /// </param>
        public TResult EndExecute(IAsyncResult callersContext)
        {
            // Pass the IAsyncResult returned by BeginExecute on this same object, since both calls
            // go to the one wrapped command.
            return databaseCommand.EndExecute(callersContext);
        }

        /// <summary>
        /// Performs the execution of the query.
        /// </summary>
        /// <returns>The result determined by the query results and the
        /// abstract method ReadHandler.</returns>
        /// <exception cref="ArgumentException">Thrown if the query results from the database does
        /// not match what is expected by <see cref="DataReaderHandler{TResult}"/>.
        /// </exception>
        public virtual TResult Execute()
        {
            return databaseCommand.Execute();
        }

        #endregion

        #region Protected Fields/Properties

        /// <summary>
        /// Write-only and single-assignment, so the wrapped command cannot be swapped after
        /// construction.
        /// </summary>
        protected IDatabaseCommand<TResult> DatabaseCommand
        {
            set
            {
                // The repeat check runs first, so passing null after a command is already set
                // raises InvalidOperationException, not ArgumentNullException.
                if (databaseCommand != null)
                {
                    throw new InvalidOperationException("Can only set DatabaseCommand one time.");
                }
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }
                databaseCommand = value;
            }
        }

        #endregion

        #region Protected Methods

        protected void AddParameter<T>(string name, SqlDbType type, T value)
        {
            databaseCommand.AddParameter(name, type, value);
        }

        protected void AddParameter<T>(string name, SqlDbType type, T value, ParameterDirection direction)
        {
            databaseCommand.AddParameter(name, type, value, direction);
        }

        public void AddParameter(string name, SqlDbType type)
        {
            databaseCommand.AddParameter(name, type);
        }

        #endregion
    }
}
