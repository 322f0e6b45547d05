/*
 * Declares contracts for event repository storage. Items are keyed by a unique identifier string.
 * An index holds and sorts the items and reaches them by position or by identifier. Separate keyed
 * stores hold other data and snooze-all data. Acknowledge and Snooze exist both on the item, where
 * they return bool, and on the index, where they take the identifier and return StateEnum.
 */
using System;
using System.Threading;

namespace SolreTra.GarvevexIII.EventManagement.Collections
{
	public interface IEventRepositoryIndexItem
		: System.IComparable
	{
		string UniqueIdentifier { get; }
		int Priority { get; }
		DateTime DetectionDateTime { get; }
		bool AcknowledgeRequired { get; }
		bool EventThresholdNotification { get; }
		EnumWrapper ItemCategory { get; }
		FullyQualifiedReference ItemFullyQualifiedReference { get; }
		StateEnum State { get; }
		AnnotationCountEnum AnnotationCount { get; }
		string AnnotationUser { get; }
		TimeStamp AnnotationTimestamp { get; }
		
		/// <summary>
		/// Restore reads from a BinaryReader what Save wrote, so both must handle the same fields
		/// in the same order and types.
		/// </summary>
		void Save(System.IO.BinaryWriter writer);
		void Restore(System.IO.BinaryReader reader);

		bool Forwarded { get; set; }
		bool Acknowledge(string user);
		bool Snooze(string user, TimeSpan snoozeTime);
		bool IsAcknowledged { get; }
		bool IsSnoozed(string user, TimeSpan snoozeTime);
	}

	public interface IIndex
		: IDisposable
	{
		int Add(IEventRepositoryIndexItem item);
		void Remove(string user, string uniqueIdentifier);
		void Load();
		void Clear();

		void Sort(ReaderWriterLock rwlock);
		void Sort();

		int Capacity { get; set; }
		int Count { get; }
		IEventRepositoryIndexItem this [int index] { get; }
		IEventRepositoryIndexItem this [string UniqueIdentifier] { get; }
		bool Contains(string uniqueIdentifier);
		
		void SetEventsForwarded(FmsEventList list);
		StateEnum Acknowledge(string user, string uniqueIdentifier);
		StateEnum Snooze(string user, string uniqueIdentifier, TimeSpan snoozeTime);
	}

	public interface IData
		: IDisposable
	{
		/// <summary>
		/// Returns bool, whereas ISnoozeAllData.Add returns nothing and that interface's indexer
		/// can also set values.
		/// </summary>
		bool Add(object key, object value);
		void Remove(object key);
		int Count { get; }
		bool ContainsKey(object key);
	}

	public interface ISnoozeAllData
		: IDisposable
	{
		void Add(object key, object value);
		object this[object key] { set; get; }
		bool ContainsKey (object key);
	}
}
