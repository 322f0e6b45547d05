/*
 * Gives rejected input its own BusinessException subtype, passing the ClcMessage to the base
 * unchanged.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class InvalidInputException : BusinessException
    {
        public InvalidInputException(ClcMessage message) : base(message)
        {
        }
    }
}
