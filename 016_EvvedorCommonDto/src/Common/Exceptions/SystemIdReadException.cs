/*
 * Gives system-id read failures their own BusinessException subtype, passing the ClcMessage to the
 * base.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class SystemIdReadException : BusinessException
    {
        public SystemIdReadException(ClcMessage message) : base(message)
        {
        }
    }
}
