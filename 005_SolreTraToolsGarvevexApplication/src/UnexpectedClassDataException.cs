/*
 * Exception for class data the application cannot handle. The constructor with no arguments gives
 * a fixed message.
 */
using System;
using System.Runtime.Serialization;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	[Serializable]
	public class UnexpectedClassDataException : Exception
	{
		public UnexpectedClassDataException() : base(@"This exception is used to identify when the application has encountered unexpected Class Data and doesn't know how to proceed. This typically indicates a case that wasn't known or thought about with respect to the data type of a property handler, or unique data of a property handler.")
		{ }

		public UnexpectedClassDataException(string message) : base(message)
		{ }

		public UnexpectedClassDataException(string message, Exception inner) : base(message, inner)
		{ }

		/// <summary>
		/// Runs when the exception is deserialized. It only passes the data to the base class.
		/// </summary>
		protected UnexpectedClassDataException(
		  SerializationInfo info,
		  StreamingContext context) : base(info, context)
		{ }

		/// <summary>
		/// Adds no fields of its own and only writes the base exception data.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}
	}
}
