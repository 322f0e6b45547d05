/*
 * Operations on a SQL Server instance, each taking a credential: connection test, admin and
 * mixed-mode checks, instance info, database lookup, connections defaulting to master, and
 * queries.
 */
using System;

namespace JALBERIO.Setup.Stick.SQL
{
    public interface ISqlServerConnector
    {
        bool TestConnection(SqlCredential credential);
        bool IsUserAdmin(SqlCredential credential);
        bool IsMixedMode(SqlCredential credential);
        SqlServerInstance GetInstanceInfo(SqlCredential credential);
        bool DatabaseExists(string databaseName, SqlCredential credential);
        System.Data.SqlClient.SqlConnection GetConnection(SqlCredential credential, string database = "master");
        Object ExecuteQuery(SqlCredential credential, string query);
    }
}
