/*
 * Gives tampered-license failures their own BusinessException subtype; the ClcMessage goes
 * unchanged to the base.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class LicenseTamperedException : BusinessException
    {
        public LicenseTamperedException(ClcMessage message)
            : base(message)
        {
        }
    }
}
