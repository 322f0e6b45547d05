/*
 * Sealed BusinessException subtype for machine-tag failures; unlike its siblings it cannot be
 * subclassed.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public sealed class MachineTagException : BusinessException
    {
        public MachineTagException(ClcMessage message) : base(message)
        {
        }
    }
}
