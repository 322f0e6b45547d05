/*
 * Base for bulk insert commands whose result is an int; it adds no members of its own.
 */
namespace SolreTra.Garvevex.Database
{
    public abstract class MultipleBulkInsertCommand : BaseDatabaseCommand<int>
    {
    }
}
