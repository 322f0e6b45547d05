/*
 * Gives API connection failures their own BusinessException subtype, passing the ClcMessage to the
 * base.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class ApiConnectionException : BusinessException
    {
        public ApiConnectionException(ClcMessage message)
            : base(message)
        {
        }
    }
}
