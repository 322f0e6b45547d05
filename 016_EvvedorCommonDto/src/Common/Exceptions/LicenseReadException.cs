/*
 * Gives license-read failures their own BusinessException subtype, passing the ClcMessage to the
 * base.
 */
using System;
using Evvedor.Common.Exceptions;

namespace Evvedor.Common.Dto.Common.Exceptions
{
    [Serializable]
    public class LicenseReadException : BusinessException
    {
        public LicenseReadException(ClcMessage message) : base(message)
        {
        }
    }
}
