/*
 * Gives license-activation failures their own BusinessException subtype; the ClcMessage goes
 * unchanged to the base.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class ActivateLicenseException : BusinessException
    {
        public ActivateLicenseException(ClcMessage message)
            : base(message)
        {
        }
    }
}
