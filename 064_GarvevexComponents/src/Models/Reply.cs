namespace Garvevex.Components.Models
{
    /// <summary>
    /// Represents a web reply.
    /// </summary>
    public class Reply
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Reply"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public Reply(string message)
        {
            // Null becomes an empty message, so a failure reply without an error still carries a
            // string message.
            Message = (message ?? string.Empty).Trim();
        }

        /// <summary>
        /// Gets the message.
        /// </summary>
        public string Message { get; }
    }
}
