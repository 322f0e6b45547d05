namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    /// <summary>
    /// An enum representing the direction of a connection.
    /// </summary>
	public enum ConnectionType : ushort
	{
		/// <summary>
		/// A destination object's input value is defined 
		/// by the output value of the source object.
		/// Standard value propagation: destination input = source output.
		/// </summary>
		Normal = 0,
		/// <summary>
		/// The destination object's input value is defined 
		/// by the output of the source object loopback 
		/// through the destination object's logic.
		/// Destination input is defined by the destination object’s processing of 
		/// the signal at the destination object’s output.
		/// </summary>
		Feedback = 1,
		/// <summary>
		/// The destination object's input FRO value is defined by the 
		/// source object's input FRO value.
		/// Propagation of FROs from input to input: destination input FRO = source input FRO.
		/// </summary>
		Passthru = 2
	}
}
