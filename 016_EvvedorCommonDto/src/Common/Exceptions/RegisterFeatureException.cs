/*
 * Gives feature-registration failures their own BusinessException subtype; the ClcMessage goes
 * unchanged to the base.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class RegisterFeatureException : BusinessException
    {
        public RegisterFeatureException(ClcMessage message)
            : base(message)
        {
        }
    }
}
