/*
 * Abstract exception base that either wraps another exception, reusing its message and keeping it
 * as the inner exception, or takes plain text.
 */
using System;

namespace Evvedor.Common.Exceptions
{
    [Serializable]
    public abstract class TechnicalException : Exception
    {
        protected TechnicalException(Exception wrappedException) : base(wrappedException.Message, wrappedException)
        {
        }

        protected TechnicalException(string message) : base(message)
        {
        }
    }
}
