/*
 * Packages stored-procedure calls as typed commands: the factory creates reader, non-query and
 * bulk-insert commands, and each command takes its parameters through AddParameter. Callers shape
 * the result with delegates: a reader handler turns an IDataReader into T, and a non-query handler
 * turns output values, keyed by name, into T.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace SolreTra.Garvevex.Database
{
    [CLSCompliant(true)]
    public delegate T NonQueryHandler<T>(IDictionary<string, object> outputValues);
    [CLSCompliant(true)]
    public delegate T DataReaderHandler<T>(IDataReader reader);

    public interface IDatabaseCommandFactory
    {
        IDatabaseCommand<T> GetExecuteReaderCommand<T>(string spName, DataReaderHandler<T> readerHandler);
        IDatabaseCommand<T> GetNonQueryCommand<T>(string spName, NonQueryHandler<T> nonQueryHandler);
        /// <summary>
        /// Two bulk-insert forms: one streams rows from an IDataReader into a named table and
        /// yields Nothing; the other takes a DataSet and yields an int.
        /// </summary>
        IDatabaseCommand<Nothing> GetBulkInsertCommand(string tableName, string spName, string spTruncate, IDataReader reader);
        IDatabaseCommand<int> GetBulkInsertCommand(string spName, string spTruncate, DataSet dataset);
    }

    [CLSCompliant(true)]
    public interface IDatabaseCommand<T> : ICommand<T>
    {
        // Strongly-typed Generic version. 
        void AddParameter<PType>(string name, SqlDbType type, PType value);
        void AddParameter<PType>(string name, SqlDbType type, PType value, ParameterDirection direction);
        void AddParameter(string name, SqlDbType type);
    }

    /// <summary>
    /// Ok is zero and every error code is negative, so a less-than-zero check catches all three
    /// errors.
    /// </summary>
    public enum StoreStatusEnum
    {
        Ok = 0,
        FatalError = -1,
        RecoverableError = -2,
        DuplicateError = -3
    }
}
