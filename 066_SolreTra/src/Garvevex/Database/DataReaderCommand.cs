/*
 * Base for stored-procedure reads. The constructor gets a reader command from the factory bound to
 * ReadHandler, which each subclass implements to turn the returned rows into the result.
 */
using System.Data;

namespace SolreTra.Garvevex.Database
{
    public abstract class DataReaderCommand<T> : BaseDatabaseCommand<T>
    {
        #region Protected Constructor

        protected DataReaderCommand(string spName, IDatabaseCommandFactory factory)
        {
            DatabaseCommand = factory.GetExecuteReaderCommand(spName,
                ReadHandler);
        }

        #endregion

        #region Protected Abstract Methods

        protected abstract T ReadHandler(IDataReader reader);

        #endregion
    }
}
