namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	using System;
	using System.Linq;
	using System.Text;
	using SolreTra.Tools.Garvevex.Constants;
	using SolreTra.Tools.Garvevex.Objects;
	using SolreTra.Tools.Useful.Extensions;

	/// <summary>Helper class for dealing with Garvevex references.</summary>
	internal static class Ref
	{
		/// <summary>The types of separators to use in a device reference.</summary>
		private static readonly char[] ReferenceSegmentSeparators = { '.', '/' };

		/// <summary>The types of separators to use in a segment of a device reference.</summary>
		private static readonly char[] ReferenceSegmentPartsSeparators = { '-', '_' };

		/// <summary>Joins two references.</summary>
		/// <param name="parent">The parent reference.</param>
		/// <param name="child">The child reference.</param>
		/// <returns>The well formed reference joined from the given parent and child reference.</returns>
		public static string Join(string parent, string child)
		{
			// A null parent makes the child the root of the reference.
			if (parent == null)
			{
				return child;
			}

			// A device ref has no slash, so the first child joins with "/" and deeper children
			// join with ".".
			if (IsRootDeviceRef(parent))
			{
				return parent + "/" + child;
			}
			return parent + "." + child;
		}

		/// <summary>Generates a string reference from the given set of reference segments.</summary>
		/// <param name="refSegments">The reference segments in order from root to leaf to generate the reference from.</param>
		/// <returns>A valid reference string.</returns>
		public static string ReferenceFromSegments(params string[] refSegments)
		{
			if(refSegments.Length == 1)
			{
				return refSegments[0];
			}

			// Segment 0 is the device, followed by "/"; the remaining segments are joined with "."
			// and no leading dot.
			var refStringBuilder = new StringBuilder();
			refStringBuilder.Append(refSegments[0]);
			if (!refSegments[0].EndsWith("/"))
			{
				refStringBuilder.Append('/');
			}
			bool firstSegment = true;

			for(int c = 1; c < refSegments.Length; ++c)
			{
				if (firstSegment)
				{
					firstSegment = false;
				}
				else
				{
					refStringBuilder.Append('.');
				}
				refStringBuilder.Append(refSegments[c]);
			}

			return refStringBuilder.ToString();
		}

		/// <summary>Converts a BACoid to a reference segment string.</summary>
		/// <param name="bacoid">The BACoid to convert.</param>
		/// <returns>A reference segment string.</returns>
		public static string BACOidToRefStringSegment(BACoid bacoid)
		{
			return "{0}_{1}".FormatInvariant(bacoid.Id.AsString(), bacoid.Instance);
		}

		/// <summary>Converts a BACoid instance to a device reference string segment.</summary>
		/// <param name="bacoid">The BACoid to convert.</param>
		/// <returns>A device reference string segment.</returns>
		public static string DeviceBACOidToRefStringSegment(BACoid bacoid)
		{
			return "{0}-{1}".FormatInvariant(bacoid.Id.AsString(), bacoid.Instance);
		}

		/// <summary>Gets the parent reference string of a given reference.</summary>
		/// <param name="reference">The reference to get the parent reference string of.</param>
		/// <returns>The reference to the parent. This value is null if there is no parent.</returns>
		public static string GetParentRef(string reference)
		{
			var lastSegmentSplit = reference.LastIndexOfAny(ReferenceSegmentSeparators);
			if (lastSegmentSplit == -1)
			{
				return null;
			}

			return reference.Substring(0, lastSegmentSplit);
		}

		/// <summary>Gets the device reference from a leaf reference.</summary>
		/// <param name="reference">The leaf reference to get the device reference from.</param>
		/// <returns>A string of the device reference in the leaf reference.</returns>
		public static string GetDeviceRef(string reference)
		{
			int indexOfSlash = reference.LastIndexOfAny(new[] { '/' });
			if (indexOfSlash == -1)
			{
				return reference;
			}

			return reference.Substring(0, indexOfSlash);
		}

		/// <summary>Gets whether the reference given is a device reference.</summary>
		/// <param name="reference">The reference to check.</param>
		/// <returns>Whether the reference given is a device reference.</returns>
		public static bool IsRootDeviceRef(string reference)
		{
			return GetDeviceRef(reference) == reference;
		}

		/// <summary>Splits a well formed reference into its parts.</summary>
		/// <param name="reference">The well formed reference.</param>
		/// <returns>The split reference.</returns>
		public static string[] Split(string reference)
		{
			return reference.Split(ReferenceSegmentSeparators);
		}

		/// <summary>Reparents a reference by trimming off the old parent's segments and attaching the rest onto the new parent.</summary>
		/// <param name="oldParentReference">The old parent reference.</param>
		/// <param name="newParentReference">The new parent reference.</param>
		/// <param name="childReference">The child reference to reparent.</param>
		/// <returns>The new child reference.</returns>
		public static string Reparent(string oldParentReference, string newParentReference, string childReference)
		{
			var oldParentParts = Split(oldParentReference);
			var childParts = Split(childReference);

			var stringBuilder = new StringBuilder();
			// A root device parent gets "/", so the first moved segment follows the slash with no
			// dot.
			stringBuilder.Append(IsRootDeviceRef(newParentReference) ? newParentReference + "/" : newParentReference);
			// Assumes the child starts with all of the old parent's segments; only the count is
			// skipped, not compared.
			for (int c = oldParentParts.Length; c < childParts.Length; ++c)
			{
				if (stringBuilder[stringBuilder.Length - 1] != '/')
				{
					stringBuilder.Append('.');
				}

				stringBuilder.Append(childParts[c]);
			}

			return stringBuilder.ToString();
		}

		/// <summary>Gets the instance id of a given reference.</summary>
		/// <param name="reference">The reference to get the instance id from.</param>
		/// <returns>The instance id of the reference's leaf.</returns>
		public static int GetInstance(string reference)
		{
			// Takes the last non-empty segment and the text after its last "-" or "_". For
			// example, "8-1/2_5" gives 5.
			return reference.Split(ReferenceSegmentSeparators, StringSplitOptions.RemoveEmptyEntries).Last().Split(ReferenceSegmentPartsSeparators).Last().ToInt32();
		}

		/// <summary>Gets the class id in a given reference.</summary>
		/// <param name="reference">The reference to get the class from.</param>
		/// <returns>The class id of the reference's leaf.</returns>
		public static ClassSet GetClass(string reference)
		{
			// Uses the text before the first "-" or "_" in the last segment. For example,
			// "8-1/2_5" gives class 2.
			return (ClassSet)reference.Split(ReferenceSegmentSeparators, StringSplitOptions.RemoveEmptyEntries).Last().Split(ReferenceSegmentPartsSeparators).First().ToInt32();
		}

		/// <summary>Gets the leaf part of an object's reference.</summary>
		/// <param name="reference">The reference to get the reference for.</param>
		/// <returns>The reference for a given object.</returns>
		public static string GetObjectReferenceSegment(string reference)
		{
			// A trailing slash marks the device itself, so the device segment is returned without
			// the slash.
			if (reference.EndsWith("/"))
			{
				return reference.Substring(0, reference.Length - 1);
			}

			var index = reference.LastIndexOfAny(ReferenceSegmentSeparators);
			if (index == -1)
			{
				return reference;
			}

			return reference.Substring(index + 1);
		}
	}
}
