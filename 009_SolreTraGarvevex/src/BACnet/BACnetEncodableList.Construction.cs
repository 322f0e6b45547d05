namespace SolreTra.Garvevex.BACnet
{
	using System.Collections.Generic;

	public partial class BACnetEncodableList<T>
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="BACnetEncodableList{T}" /> class.
		/// </summary>
		/// <param name="list">The collection of <typeparamref name="T" />.</param>
		/// <param name="elementEncoder">The <see cref="IBACnetEncoder{T}" /> that should be used.</param>
		/// <param name="copy">Whether the list is copied rather than wrapped.</param>
		private BACnetEncodableList(IList<T> list, IBACnetEncoder<T> elementEncoder, bool copy)
			: base(copy ? new List<T>(list) : list)
		{
			this.encoder = new Encoder(elementEncoder);
		}
	}
}
