namespace SolreTra.Garvevex.BACnet
{
	using System;

	/// <summary>
	/// Marks a BACnet encoder class with the version of the encoding it writes.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class, Inherited = false)]
	public sealed class BACnetEncoderAttribute : Attribute
	{
		/// <summary>Gets or sets the version of the encoding.</summary>
		public int Version { get; set; }
	}
}
