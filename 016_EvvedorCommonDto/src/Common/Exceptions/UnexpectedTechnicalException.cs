/*
 * Derives from TechnicalException rather than BusinessException and can either wrap another
 * exception or carry plain message text.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class UnexpectedTechnicalException : TechnicalException
    {
        public UnexpectedTechnicalException(Exception wrappedException) : base(wrappedException)
        {
        }

        public UnexpectedTechnicalException(String message) : base(message)
        {
        }
    }
    
}
