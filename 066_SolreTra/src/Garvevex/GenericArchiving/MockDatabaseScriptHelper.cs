/*
 * Stub script helper whose generate and execute calls do nothing and report success; Archiver's
 * shorter constructor supplies it.
 */
namespace SolreTra.Garvevex.GenericArchiving
{
    internal class MockDatabaseScriptHelper : IDatabaseScriptHelper
    {
        #region IDatabaseScriptHelper Members

        public bool GenerateAndZipScriptFiles(string databaseName, string scriptDirectoryRoot)
        {
            return true;
        }

        public bool ExtractAndExecuteScriptFiles(string databaseName, string scriptDirectoryRoot)
        {
            return true;
        }

        #endregion
    }
}
