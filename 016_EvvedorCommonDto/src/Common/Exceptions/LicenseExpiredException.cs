/*
 * Gives expired-license failures their own BusinessException subtype, passing the ClcMessage to
 * the base.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class LicenseExpiredException : BusinessException
    {
        public LicenseExpiredException(ClcMessage message) : base(message)
        {
        }
    }
}
