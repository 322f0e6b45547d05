using System;
using System.Xml;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.CoreXmlDatatypes
{
	#region Enumerated types

	[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://core-schema.example/GarvevexIII/2002/3/Core")]
	public enum nodeType {
		@object, 
		device, 
		integration, 
		controller, 
		point, 
		site, 
		navList, 
		@extension, 
		folder, 
		reference, 
		server,
		archive
	}

	//NOTE WELL:
	//!!! The ordering of the elements of the following propType is important for XML compatibility reasons.
	//So don't mess with the ordering if you do not know what you are doing!
	[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://core-schema.example/GarvevexIII/2002/3/Core")]
	public enum propertyListType {
		/// <summary>
		/// XmlSerializer writes these members by name, while casts and stored integers depend on
		/// their position.
		/// </summary>
		output, 
		xor, 
		ior
	}

	//NOTE WELL:
	//!!! The ordering of the elements of the following propType is important for XML compatibility reasons.
	//So don't mess with the ordering if you do not know what you are doing!
	[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://core-schema.example/GarvevexIII/2002/3/Core")]
	public enum uniquePropArrayPropType {
		none, 
		boolean, 
		unsignedLong, 
		@long, 
		@float, 
		@double, 
		hexBinary, 
		@string, 
		bits, 
		@enum, 
		date, 
		time, 
		BACoid, 
		unsignedByte, 
		@short, 
		unsignedShort, 
		oid, 
		list, 
		listof, 
		array, 
		@struct, 
		objref, 
		attrref, 
		numeric
	}


	[Serializable]
	[XmlTypeAttribute(Namespace="http://solretra.com/GarvevexIII/2002/3/Core", IncludeInSchema=false)]
	public enum ParmDataType
	{
		none,
		boolean,
		unsignedLong,
		@long,
		@float,
		@double,
		hexBinary,
		@string,
		bits,
		@enum,
		date,
		time,
		BACoid, 
		/// <summary>
		/// The numbers skip 13 to 15 and 19, so ParmDataType matches uniquePropArrayPropType by
		/// name and not by number: unsignedByte is 13 there but 16 here.
		/// </summary>
		unsignedByte = 16,
		@short,
		unsignedShort,
		oid = 20,
		list,
		listof,
		array,
		@struct,
		objref,
		attrref,
		numeric
	}

	[Flags]
	public enum DateFlags : int
	{
		/// <summary>
		/// The Display bits fill the high nibble and the matching AllowNo bits fill the low nibble
		/// in the same order.
		/// </summary>
		DisplayYear = 0x0080,
		DisplayMonth = 0x0040,
		DisplayDayMonth = 0x0020,
		DisplayDayWeek = 0x0010,
		AllowNoYear = 0x0008,
		AllowNoMonth = 0x0004,
		AllowNoDayMonth = 0x0002,
		AllowNoDayWeek = 0x0001,
		/// <summary>
		/// Default works out to 0xE1: year, month and day of month are shown, and a missing day of
		/// week is allowed.
		/// </summary>
		Default = DisplayYear | DisplayMonth | DisplayDayMonth | AllowNoDayWeek,
	}

	[Flags]
	public enum TimeFlags : int
	{
		DisplayHour = 0x0080,
		DisplayMinute = 0x0040,
		DisplaySecond = 0x0020,
		DisplayFractSecond = 0x0010,
		AllowNoHour = 0x0008,
		AllowNoMinute = 0x0004,
		AllowNoSecond = 0x0002,
		AllowNoFractSecond = 0x0001,
		/// <summary>
		/// Default works out to 0xE1: hours, minutes and seconds are shown, and missing fractional
		/// seconds are allowed.
		/// </summary>
		Default = DisplayHour | DisplayMinute | DisplaySecond | AllowNoFractSecond,
	}


	#endregion
}
