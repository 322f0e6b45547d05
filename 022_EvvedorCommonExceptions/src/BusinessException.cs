/*
 * Abstract exception base that carries a ClcMessage and uses its numeric code, as text, as the
 * exception's Message.
 */
using System;

namespace Evvedor.Common.Exceptions
{
    [Serializable]
    public abstract class BusinessException : Exception
    {
        public ClcMessage CLCMessage;

        /// <summary>
        /// A null message fails in the base call, before the field is set.
        /// </summary>
        protected BusinessException(ClcMessage message)
            : base(message.MessageCode.ToString())
        {
            this.CLCMessage = message;
        }

    }
}
