/*
 * Base for bulk inserts that sets its single underlying command once, in the constructor, from the
 * factory's bulk insert command.
 */
using System.Data;

namespace SolreTra.Garvevex.Database
{
    public abstract class BulkInsertCommand : BaseDatabaseCommand<Nothing>
    {
        protected BulkInsertCommand(string tableName, string spName, string spTruncate, IDataReader reader, IDatabaseCommandFactory factory)
        {
            DatabaseCommand = factory.GetBulkInsertCommand(tableName, spName, spTruncate, reader);
        }
    }
}
