using System;
using System.Runtime.Serialization;

namespace SolreTra.Tools.Useful.Exceptions
{
	/// <summary>
	/// This exception is used to mark locations that should never be reached.
	/// </summary>
	[Serializable]
	public class InvalidProgramLocationException : Exception
	{
		/// <summary>Initializes a new instance of the <see cref="InvalidProgramLocationException"/> class.</summary>
		public InvalidProgramLocationException() : base(
			"This exception is used to mark locations that should never be reached.  " +
			"If this exception is thrown, it indicates that the program is in a state that is not intended to ever occur.") { }

		/// <summary>Initializes a new instance of the <see cref="InvalidProgramLocationException"/> class.</summary>
		/// <param name="message">The message.</param>
		public InvalidProgramLocationException(string message) : base(message) { }

		/// <summary>Initializes a new instance of the <see cref="InvalidProgramLocationException"/> class.</summary>
		/// <param name="message">The message.</param>
		/// <param name="inner">The inner exception.</param>
		public InvalidProgramLocationException(string message, Exception inner) : base(message, inner) { }

		/// <summary>Initializes a new instance of the <see cref="InvalidProgramLocationException"/> class.</summary>
		/// <param name="info">The serialization information.</param>
		/// <param name="context">The streaming context.</param>
		protected InvalidProgramLocationException(SerializationInfo info, StreamingContext context) :
			base(info, context)
		{ }
	}
}
