/*
 * Wraps database failures as a Garvevex exception with a status, which defaults to DatabaseError
 * unless a status is passed in. It exposes the inner exception's message and, for SQL errors, the
 * error number.
 */
using System;
using System.Data.SqlClient;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Database
{
    public class GarvevexDatabaseException : GarvevexException
    {
        public GarvevexDatabaseException(string message) : 
            base(message, Status.DatabaseError)
        {
        }

        public GarvevexDatabaseException(string message, Exception innerException) : 
            base(message, Status.DatabaseError, innerException)
        {
        }

        public GarvevexDatabaseException(string message, Status status, Exception innerException) : 
            base(message, status, innerException)
        {
        }

        /// <summary>
        /// Returns an empty string, not null, when no inner exception was given.
        /// </summary>
        public string DatabaseErrorMessage
        {
            get
            {
                if (InnerException != null)
                {
                    return InnerException.Message;
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// Null unless the inner exception is a SqlException, so a cause that is not a SQL error
        /// carries no number.
        /// </summary>
        public int? DatabaseErrorNumber
        {
            get
            {
                var sqlException = InnerException as SqlException;
                if (sqlException == null)
                {
                    return null;
                }
                return sqlException.Number;
            }
        }

        /// <summary>
        /// A settable flag that stays false unless a caller sets it.
        /// </summary>
        public bool IsRecoverable { get; set; }
    }
}
