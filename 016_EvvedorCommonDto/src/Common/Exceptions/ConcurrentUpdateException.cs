/*
 * Gives concurrent-update conflicts their own BusinessException subtype, passing the ClcMessage to
 * the base.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class ConcurrentUpdateException : BusinessException
    {
        public ConcurrentUpdateException(ClcMessage message) : base(message)
        {
        }
    }
}
