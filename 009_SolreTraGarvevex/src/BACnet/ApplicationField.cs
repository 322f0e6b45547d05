namespace SolreTra.Garvevex.BACnet
{
	/// <summary>
	/// Implements the ApplicationField class which represents a generic
	/// ApplicationTag.
	/// </summary>
	public class ApplicationField : Field
	{
		/// <summary>
		/// The decoded application value is held as is. Tag reports its tag type and Value returns
		/// it unchanged.
		/// </summary>
		private readonly BACnetValue value;

		/// <summary>
		/// <see cref="Tag"/>
		/// </summary>
		public override string Tag
		{
			get
			{
				return value.TagType.ToString();
			}
		}

		/// <summary>
		/// <see cref="Value"/>
		/// </summary>
		public override object Value
		{
			get
			{
				return value;
			}
		}

		internal ApplicationField(BACnetValue value)
		{
			this.value = value;
		}

		/// <summary>
		/// Decode a byte array into a field.
		/// </summary>
		/// <param name="bytes">The bytes to decode.</param>
		/// <returns>An ApplicationField object.</returns>
		public static ApplicationField Decode(byte[] bytes)
		{
			// Each call starts a fresh reader over the whole array, so decoding begins at byte 0.
			return Decode(new BACnetReader(bytes));
		}

		/// <summary>
		/// Decode a byte array into a field.
		/// </summary>
		/// <param name="reader">A reader object to use.</param>
		/// <returns>An ApplicationField object.</returns>
		public static ApplicationField Decode(BACnetReader reader)
		{
			// This reads exactly one application-tagged value and leaves the reader positioned
			// after it.
			return new ApplicationField(reader.ReadAnyAP());
		}
	}
}
