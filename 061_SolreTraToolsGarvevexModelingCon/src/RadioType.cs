/*
 * Converts between the two radio identifier names and RadioType values in both directions,
 * throwing ArgumentException for any other name or value.
 */
using System;

namespace SolreTra.Tools.Garvevex.Modeling.Control
{
	public enum RadioType
	{
		Router = 0,
		Flag = 1
	}

	internal static class RadioTypeExtensions
	{
		public static RadioType FromIdentifierName(string name)
		{
			switch (name)
			{
				case "ZigBee Field Router":
					return RadioType.Router;
				case "ZigBee Flag":
					return RadioType.Flag;
				default:
					// Inside the DeviceFeature constructor, this exception is caught and rethrown
					// as InvalidDataException, so an unrecognized radio-type rejects the whole
					// feature.
					throw new ArgumentException("Unknown radio type");
			}
		}

		public static string ToIdentifierName(this RadioType type)
		{
			switch (type)
			{
				case RadioType.Router:
					return "ZigBee Field Router";
				case RadioType.Flag:
					return "ZigBee Flag";
				default:
					throw new ArgumentException("Unknown radio type");
			}
		}
	}
}
