/*
 * Exception that keeps a caf's validation failures in Failures, with either a built message or one
 * the caller supplies.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using SolreTra.Tools.Validations;

namespace SolreTra.Tools.Garvevex.LoadingConversions
{
	public class CafValidationFailedException : Exception
	{
		/// <summary>
		/// The message joins each failure's ToString with commas inside literal braces, giving for
		/// example {a, b}.
		/// </summary>
		public CafValidationFailedException(IEnumerable<Failure> failures) : base(
			$"Provided caf was invalid. Failures: {{{string.Join(", ", failures.Select(f => f.ToString()))}}}")
		{
			this.Failures = failures;
		}

		public CafValidationFailedException(IEnumerable<Failure> failures, string message) : base(message)
		{
			this.Failures = failures;
		}

		public IEnumerable<Failure> Failures { get; }
	}
}
