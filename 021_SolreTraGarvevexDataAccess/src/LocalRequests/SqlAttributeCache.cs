/*
 * Keeps attribute records in one static list shared by the whole process; each constructor appends
 * the new object to it. The lookups scan the list linearly and share a static index cursor. Find
 * and Next(item, number) leave the cursor on the match. Next(item, id) returns the entry after the
 * match, with a fast path when the cursor already sits on it. Clear empties everything.
 */
using System;
using System.Collections;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
	/// <summary>
	/// A simple utility class to hold some of the useful attribute information 
	/// so that it can be used with sql queries without server roundtrips to search this notManyAttributeinformation
	/// </summary>
	public class SqlAttributeCache
	{
		/// <summary>
		/// -1 means the cursor is before the first entry. Every lookup rewrites it, so lookups
		/// interleaved with one another disturb each other's position.
		/// </summary>
		static int index = -1;
		static ArrayList list;

		readonly Guid  itemId;
		readonly Guid  attributeId;
		readonly int   attrNumber;
		readonly bool  configurable;
		readonly bool  archivable;

		public SqlAttributeCache(Guid item, Guid attrId, int attributeNumber, bool configurableFlag, bool archivableFlag)
		{
			itemId = item;
			attributeId = attrId;
			attrNumber = attributeNumber;
			configurable = configurableFlag;
			archivable = archivableFlag;

			if (list == null)
				list = new ArrayList();

			// Entries are registered even when they duplicate earlier ones, and lookups return the
			// first match.
			list.Add(this);
		}

		/// <summary>
		/// Moves the cursor forward one entry and returns null once it passes the end.
		/// </summary>
		private static SqlAttributeCache Next()
		{
			index++;

			if (index >= list.Count)
				return null;

			return (SqlAttributeCache)list[index];
		}

		public static SqlAttributeCache Find(Guid item)
		{
			for (index = 0; list != null && index != list.Count; index++)
				if (((SqlAttributeCache)list[index]).itemId == item)
					return (SqlAttributeCache)list[index];

			return null;
		}

		public static void Clear()
		{
			// The list is dropped as well, so the next constructor starts a fresh one.
			index = -1;

			if (list != null)
				list.Clear();

			list = null;
		}

		/// <summary>
		/// With the list [A, B, C], Find(A's item) puts the cursor at 0. Next(A's item, A's id)
		/// then matches at 0 and returns B, leaving the cursor at 1, so repeated calls walk
		/// forward. When no entry matches, the result is null.
		/// </summary>
		public static SqlAttributeCache Next(Guid item, Guid id)
		{
			// If the next one is what we want, return it
			if (list != null && index >= 0 && index < list.Count && (((SqlAttributeCache)list[index]).attributeId == id) &&
				(((SqlAttributeCache)list[index]).itemId == item))
				return Next();

			//Search for anything
			for (index = 0; list != null && index != list.Count; index++)
				if ((((SqlAttributeCache)list[index]).attributeId == id) &&
					(((SqlAttributeCache)list[index]).itemId == item))
					return Next();

			return null;
		}

		/// <summary>
		/// Unlike the id overload, this returns the matching entry itself.
		/// </summary>
		public static SqlAttributeCache Next(Guid item, int attrNumber)
		{
			for (index = 0; list != null && index != list.Count; index++)
				if ((((SqlAttributeCache)list[index]).itemId == item) &&
					(((SqlAttributeCache)list[index]).attrNumber == attrNumber))
					return (SqlAttributeCache)list[index];

			return null;
		}

		public Guid AttributeId
		{
			get { return attributeId; }
		}

		public int AttributeNumber
		{
			get { return attrNumber; }
		}

		public bool Configurable
		{
			get { return configurable; }
		}

		public bool Archivable
		{
			get { return archivable; }
		}

	}
}
