/*
 * Describes a warning on one attribute of an object class, optionally one instance, tagged with
 * combinable warning flags.
 */
namespace SolreTra.GarvevexIII.MoiConversions
{
	using System;

	public class AttributeWarning
	{
		[Flags]
		public enum WarningType
		{
			None             = 0b0000,
			AutoConvertType  = 0b0001,
		}

		public int    ObjectClass    { get; set; } 
		public uint?   ObjectInstance { get; set; }
		public uint   Attribute      { get; set; }
		public WarningType Type         { get; set; }    
	}
}
