/*
 * Pairs a package identifier with a feature identifier so the two can be compared as one value.
 * Equality checks each side's unique entries against the other pair's same side, so both sides
 * must match.
 */
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Packaging
{
	internal class UniqueIdentifierPair : IEquatable<UniqueIdentifierPair>
	{
		public UniqueIdentifier PackageIdentifier { get; }
		public UniqueIdentifier FeatureIdentifier { get; }

		public UniqueIdentifierPair(UniqueIdentifier packageIdentifier, UniqueIdentifier featureIdentifier){
			PackageIdentifier = packageIdentifier;
			FeatureIdentifier = featureIdentifier;
		}

		public override bool Equals(object obj)
		{
			return Equals(obj as UniqueIdentifierPair);
		}

		public bool Equals(UniqueIdentifierPair other)
		{
			// Only entries whose keys mark uniqueness are compared, so non-unique entries on
			// either identifier never affect the result, and a null other gives false.
			return other != null &&
				   PackageIdentifier.UniqueEntries.Equals(other.PackageIdentifier.UniqueEntries) &&
				   FeatureIdentifier.UniqueEntries.Equals(other.FeatureIdentifier.UniqueEntries);
		}

		public override int GetHashCode()
		{
			var hashCode = 1597086630;
			hashCode = hashCode * -1521134295 + EqualityComparer<UniqueIdentifier>.Default.GetHashCode(PackageIdentifier);
			hashCode = hashCode * -1521134295 + EqualityComparer<UniqueIdentifier>.Default.GetHashCode(FeatureIdentifier);
			return hashCode;
		}
	}
}
