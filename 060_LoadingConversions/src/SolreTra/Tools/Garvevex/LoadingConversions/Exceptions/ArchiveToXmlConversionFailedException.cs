/*
 * Exception for a failed archive conversion that puts the given reason after a fixed prefix in its
 * message.
 */
using System;

namespace SolreTra.Tools.Garvevex.LoadingConversions.Exceptions
{
	public class ArchiveToXmlConversionFailedException : Exception
	{
		public ArchiveToXmlConversionFailedException(string reason) : base($"Archive conversion failed: {reason}")
		{}
	}
}
