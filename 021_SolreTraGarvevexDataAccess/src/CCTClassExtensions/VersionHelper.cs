/*
 * Parses dotted version strings into System.Version and compares versions on a chosen number of
 * leading parts. Parse keeps at most count parts via EnumerableHelper.Take, converts each with
 * int.Parse, then picks the Version constructor by how many parts remain.
 */
using System;

namespace SolreTra.Garvevex.DataAccess.CCTClassExtensions
{
	public static class VersionHelper
	{
		public static Version Parse(string version)
		{
			return Parse(version, 4);
		}

		public static Version Parse(string version, int count)
		{
			if (count < 2 || count > 4)
			{
				throw new ArgumentOutOfRangeException("count must be no less than 2 and no greater than 4");
			}

			// Parts beyond count are dropped, so "1.2.3.4.5" with count 2 gives 1.2, while
			// "10.1.5" with count 4 keeps three parts and leaves Revision at -1.
			int[] verArray = EnumerableHelper.Select(EnumerableHelper.Take(version.Split('.'), count), int.Parse);
			if (verArray.Length < 2)
			{
				throw new ArgumentException("version must have at least two components");
			}

			return verArray.Length >= 4
				? new Version(verArray[0], verArray[1], verArray[2], verArray[3])
				: verArray.Length == 3
					? new Version(verArray[0], verArray[1], verArray[2])
					: new Version(verArray[0], verArray[1]);
		}

		/// <summary>
		/// Major is always compared, Minor only when count exceeds 1, Build above 2, Revision above
		/// 3; with count 2, 1.2.3 equals 1.2.9.
		/// </summary>
		public static bool Equals(this Version v1, Version v2, int count)
		{
			if (count < 1 || count > 4)
			{
				throw new ArgumentOutOfRangeException("count must be no less than 1 and no greater than 4");
			}

			if (v1.Major != v2.Major)
			{
				return false;
			}
			if (count > 1 && v1.Minor != v2.Minor)
			{
				return false;
			}
			if (count > 2 && v1.Build != v2.Build)
			{
				return false;
			}
			if (count > 3 && v1.Revision != v2.Revision)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// On equal versions v1 is returned, here and in Max.
		/// </summary>
		public static Version Min(Version v1, Version v2)
		{
			return v1 <= v2 ? v1 : v2;
		}

		public static Version Max(Version v1, Version v2)
		{
			return v1 >= v2 ? v1 : v2;
		}
	}
}
