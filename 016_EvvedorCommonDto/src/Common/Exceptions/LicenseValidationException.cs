/*
 * Gives license-validation failures their own BusinessException subtype; the ClcMessage goes
 * unchanged to the base.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class LicenseValidationException : BusinessException
    {
        public LicenseValidationException(ClcMessage message)
            : base(message)
        {
        }
    }
}
