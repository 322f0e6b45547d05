/*
 * Base for commands that return no rows. The factory builds a command that passes the procedure's
 * output parameters, keyed by name, to NonQueryHandler, which forms the result.
 */
using System.Collections.Generic;

namespace SolreTra.Garvevex.Database
{
    public abstract class NonQueryCommand<TResult> : BaseDatabaseCommand<TResult>
    {
        #region Protected Constructor

        protected NonQueryCommand(string spName, IDatabaseCommandFactory factory)
        {
            DatabaseCommand = factory.GetNonQueryCommand<TResult>(spName,
                NonQueryHandler);
        }

        #endregion

        protected abstract TResult NonQueryHandler(IDictionary<string, object> outputValues);
    }
}
