/*
 * Keeps a compact, serializable summary of one event: its identifier, priority, detection time,
 * acknowledgement need, category, reference, state, annotation details, per-user snooze records
 * and a forwarded flag. It can be built from an FmsEvent or from separate values. Save and Restore
 * write and read these fields to a binary stream in one fixed order, so the two must change
 * together. Acknowledge and Snooze change the state and the snooze list, and IsSnoozed also prunes
 * expired entries for the user it checks. IComparable.CompareTo and the < and > operators give two
 * separate orderings, and equality compares a set of fields.
 */
using System;
using System.Collections;
using System.Globalization;
using System.IO;

using log4net;
using SolreTra.Garvevex;

namespace SolreTra.GarvevexIII.EventManagement.Collections
{
	#region EventRepositoryIndexItem Class
	[Serializable()]
	public sealed class EventRepositoryIndexItem : IEventRepositoryIndexItem, IComparable
	{
		private string _uniqueIdentifier;
		private int _priority;
		private DateTime _detectionDateTime;
		private bool _acknowledgeRequired;
		private bool _eventThresholdNotification;

		private EnumWrapper _itemCategory;
		private FullyQualifiedReference _itemFullyQualifiedReference;

		private StateEnum _state;
		public AnnotationCountEnum _annotationCount;
		private string _annotationUser;
		private TimeStamp _annotationTimestamp;
		/// <summary>
		/// Holds DictionaryEntry items whose Key is a user name and whose Value is the UTC DateTime
		/// that user's snooze began; Restore sets it to null when the saved count is -1.
		/// </summary>
		private ArrayList _snooze;
		private bool _forwarded;

		public EventRepositoryIndexItem()
		{
		}

		#region Constructors
		/// <summary>
		/// Takes the detection time in UTC and starts unforwarded; the threshold flag is set after
		/// the chained constructor, which first resets it to false.
		/// </summary>
		public EventRepositoryIndexItem(FmsEvent anEvent)
			: this(anEvent.UniqueIdentifier, 
			anEvent.Priority, 
			anEvent.DetectionTimestamp.UtcDateTime, 
			anEvent.AcknowledgeRequired, 
			anEvent.ItemCategory,
			anEvent.ItemFullyQualifiedReference,
			false)
		{
			_eventThresholdNotification = IsEventThresholdNotification(anEvent);
		}

		public EventRepositoryIndexItem(string UniqueIdentifier, int Priority, DateTime DetectionDateTime, bool AcknowledgeRequired, EnumWrapper ItemCategory, string ItemFullyQualifiedReference, bool Forwarded)
		{
			_snooze = new ArrayList();
			_uniqueIdentifier = UniqueIdentifier;
			_priority = Priority;
			_detectionDateTime = DetectionDateTime;
			_acknowledgeRequired = AcknowledgeRequired;
			_itemCategory = ItemCategory;
			// Stores the parsed reference rather than the string it was given.
			_itemFullyQualifiedReference = FullyQualifiedReference.Parse(ItemFullyQualifiedReference,true);
			_eventThresholdNotification = false;
			_state = StateEnum.Normal;
			_forwarded = Forwarded;
		}

		/// <summary>
		/// True only when the event's description matches the dictionary string under ordinal
		/// comparison, which is case-sensitive and ignores culture.
		/// </summary>
		public static bool IsEventThresholdNotification(FmsEvent anEvent)
		{
			if (String.CompareOrdinal(anEvent.ItemDescription, Garvevex.GarvevexDictionary.Dictionary.Instance.GetDictStr(580, 136)) != 0)
				return false;
			return true;
		}
		#endregion

		#region Properties
		public string UniqueIdentifier
		{
			get { return _uniqueIdentifier; }
		}

		public int Priority
		{
			get { return _priority; }
		}

		public DateTime DetectionDateTime
		{
			get { return _detectionDateTime; }
		}

		public bool AcknowledgeRequired
		{
			get { return _acknowledgeRequired; }
		}

		public bool EventThresholdNotification
		{
			get { return _eventThresholdNotification; }
		}

		public EnumWrapper ItemCategory
		{
			get { return _itemCategory; }
		}

		public FullyQualifiedReference ItemFullyQualifiedReference
		{
			get { return _itemFullyQualifiedReference; }
		}

		public StateEnum State
		{
			get { return _state; }
		}

		public AnnotationCountEnum AnnotationCount
		{
			get { return _annotationCount; }
		}

		public string AnnotationUser
		{
			get { return _annotationUser; }
		}

		public TimeStamp AnnotationTimestamp
		{
			get { return _annotationTimestamp; }
		}

		/// <summary>
		/// Writes the fields in the order Restore reads them, with dates as invariant round-trip
		/// "o" strings. A null snooze list is written as count -1 so Restore can tell null from
		/// empty; two entries write 2, then user, time, user, time.
		/// </summary>
		public void Save(BinaryWriter writer)
		{
			int snoozecount = -1;
			if (_snooze != null)
				snoozecount = _snooze.Count;

			writer.Write(UniqueIdentifier);
			writer.Write(Priority);
			writer.Write(DetectionDateTime.ToString("o", CultureInfo.InvariantCulture));
			writer.Write(AcknowledgeRequired);
			writer.Write(EventThresholdNotification);
			EnumWrapper.Save(ItemCategory, writer);
			ItemFullyQualifiedReference.Save(writer);
			writer.Write((int)State);
			writer.Write((int)AnnotationCount);
			// Timestamp and user go through StringUtility because either may be null.
			StringUtility.SaveString(AnnotationTimestamp == null ? null : AnnotationTimestamp.UtcDateTime.ToString("o", CultureInfo.InvariantCulture), writer);
			StringUtility.SaveString(AnnotationUser, writer);
			writer.Write(_forwarded);

			writer.Write(snoozecount);
			if (snoozecount != -1)
			{
				int i = 0;
				foreach (DictionaryEntry de in _snooze)
				{
					string user = (string)de.Key;
					DateTime time = (DateTime)de.Value;
					writer.Write(user);
					writer.Write(time.ToString("o", CultureInfo.InvariantCulture));
					++i;
				}
			}
		}

		/// <summary>
		/// Must read in exactly the order Save writes, since one reordered field shifts every read
		/// after it.
		/// </summary>
		public void Restore(BinaryReader reader)
		{
			int snoozecount = -1;

			_uniqueIdentifier = reader.ReadString();
			_priority = reader.ReadInt32();
			_detectionDateTime = TimeStamp.ParseSaved(reader.ReadString());
			_acknowledgeRequired = reader.ReadBoolean();
			_eventThresholdNotification = reader.ReadBoolean();
			_itemCategory = EnumWrapper.Restore(reader);
			// The reference object is created empty first and then filled from the stream.
			_itemFullyQualifiedReference = new FullyQualifiedReference();
			ItemFullyQualifiedReference.Restore(reader);
			_state = (StateEnum)reader.ReadInt32();
			_annotationCount = (AnnotationCountEnum)reader.ReadInt32();

			string annotationTimeStamp = StringUtility.RestoreString(reader);
			if (annotationTimeStamp == null)
				_annotationTimestamp = null;
			else
				_annotationTimestamp = new TimeStamp(TimeStamp.ParseSaved(annotationTimeStamp));

			_annotationUser = StringUtility.RestoreString(reader);
			_forwarded = reader.ReadBoolean();

			snoozecount = reader.ReadInt32();
			// The -1 marker brings back a null list, and the method returns because the snooze
			// entries are the last field.
			if (snoozecount == -1)
			{
				_snooze = null;
				return;
			}

			_snooze = new ArrayList();
			for (int i = 0; i < snoozecount; i++)
			{
				string user = reader.ReadString();
				DateTime time = TimeStamp.ParseSaved(reader.ReadString());
				DictionaryEntry de = new DictionaryEntry(user, time);
				_snooze.Add(de);
			}
		}

		public bool Forwarded
		{
			get { return _forwarded; }
			set { _forwarded = value; }
		}
		#endregion

		#region IComparable Members

		/// <summary>
		/// Items needing acknowledgement come first; among those, unacknowledged ones come before
		/// acknowledged ones. Next a lower priority number comes first, then the later detection.
		/// For example, two items that need no acknowledgement with priorities 2 and 5 put the 2
		/// first.
		/// </summary>
		int IComparable.CompareTo(object obj)
		{
			EventRepositoryIndexItem rhs = obj as EventRepositoryIndexItem;

			if (AcknowledgeRequired == false)
			{
				if (rhs.AcknowledgeRequired == false)
				{
					// Neither require acknowledgement; sort by priority and then by date.
					if (this.Priority > rhs.Priority)
						return 1;
					else
						if (this.Priority < rhs.Priority)
							return -1;
						else
							if (this.DetectionDateTime > rhs.DetectionDateTime)
								return -1;
							else
								return 1;
				}
				else
				{
					// Sort events requiring acknowledgement in front of those that don't.
					return 1;
				}
			}
			else
			{
				if (rhs.AcknowledgeRequired == false)
				{
					// This item needs acknowledgement and rhs does not, so this one sorts ahead.
					return -1;
				}
				else
				{
					if ((this.IsAcknowledged == true) && (rhs.IsAcknowledged == false))
						return 1;
					else
						if ((this.IsAcknowledged == false) && (rhs.IsAcknowledged == true))
							return -1;
						else
							if (this.Priority > rhs.Priority)
								return 1;
							else
								if (this.Priority < rhs.Priority)
									return -1;
								else
									if (this.DetectionDateTime > rhs.DetectionDateTime)
										return -1;
									else
										return 1;
				}
			}
		}

		#endregion

		#region Event Actions
		/// <summary>
		/// Returns false and changes nothing if the item is already acknowledged or needs no
		/// acknowledgement. Otherwise it moves the annotation count from none to one, or from any
		/// other value to many, and records the user with the current UTC time.
		/// </summary>
		public bool Acknowledge(string user)
		{
			if (IsAcknowledged == true)
				return false;

			if (AcknowledgeRequired == false)
				return false;

			_state = StateEnum.Acknowledged;

			if (AnnotationCount == AnnotationCountEnum.NoAnnotations)
				_annotationCount = AnnotationCountEnum.OneAnnotation;
			else
				_annotationCount = AnnotationCountEnum.ManyAnnotations;

			_annotationUser = user;
			_annotationTimestamp = new TimeStamp(TimeStamp.DateTimeUtcNow);

			return true;
		}

		/// <summary>
		/// Adds an entry stamped with the current UTC time only while the item is unacknowledged
		/// and the user has no running snooze. The IsSnoozed call also drops that user's expired
		/// entries, and true means an entry was added.
		/// </summary>
		public bool Snooze(string user, TimeSpan snoozeTime)
		{
			if (IsAcknowledged == false)
			{
				if (IsSnoozed(user, snoozeTime) == false)
				{
					DictionaryEntry de = new DictionaryEntry(user, TimeStamp.DateTimeUtcNow);
					_snooze.Add(de);
					return true;
				}
			}
			return false;
		}

		public bool IsAcknowledged
		{
			get
			{
				if (State == StateEnum.Acknowledged)
					return true;
				return false;
			}
		}

		/// <summary>
		/// Matches users case-insensitively through ToLower. An entry is active while start plus
		/// snoozeTime is later than now: a 15-minute snooze begun at 10:00 gives true at 10:10, and
		/// at 10:20 it is marked for removal.
		/// </summary>
		public bool IsSnoozed(string user, TimeSpan snoozeTime)
		{
			ArrayList remove = new ArrayList();

			foreach (DictionaryEntry de in _snooze)
			{
				if (((string)de.Key).ToLower() == user.ToLower())
				{
					if(((DateTime)de.Value + snoozeTime) > TimeStamp.DateTimeUtcNow)
						return true;
					remove.Add(de);
				}
			}

			// Removal waits until the loop ends because changing an ArrayList during foreach
			// throws InvalidOperationException.
			foreach (object de in remove)
				_snooze.Remove(de);

			return false;
		}
		#endregion

		/// <summary>
		/// Uses only the identifier, which Equals also requires to match, so equal items hash
		/// alike.
		/// </summary>
		public override int GetHashCode()
		{
			return UniqueIdentifier.GetHashCode();
		}

		/// <summary>
		/// Needs the same runtime type and matching identifier, acknowledgement need, detection
		/// time, threshold flag, priority, state and annotation count. Category, reference,
		/// annotation user and time, snoozes and the forwarded flag are not compared.
		/// </summary>
		public override bool Equals(object o)
		{
			if (o == null)
			{
				return false;
			}
			if (this.GetType() != o.GetType())
			{
				return false;
			}
			EventRepositoryIndexItem rhs = (EventRepositoryIndexItem)o;
			if (!this.UniqueIdentifier.Equals(rhs.UniqueIdentifier))
			{
				return false;
			}
			if (!this.AcknowledgeRequired.Equals(rhs.AcknowledgeRequired))
			{
				return false;
			}
			if (!this.DetectionDateTime.Equals(rhs.DetectionDateTime))
			{
				return false;
			}
			if (!this.EventThresholdNotification.Equals(rhs.EventThresholdNotification))
			{
				return false;
			}
			if (!this.Priority.Equals(rhs.Priority))
			{
				return false;
			}
			if (!this.State.Equals(rhs.State))
			{
				return false;
			}
			if (!this.AnnotationCount.Equals(rhs.AnnotationCount))
			{
				return false;
			}
			return true;
		}

		public static bool operator ==(EventRepositoryIndexItem lhs, EventRepositoryIndexItem rhs)
		{
			// object.Equals handles null on either side before calling Equals, so two nulls count
			// as equal.
			return object.Equals(lhs, rhs);
		}

		public static bool operator !=(EventRepositoryIndexItem lhs, EventRepositoryIndexItem rhs)
		{
			return !(lhs == rhs);
		}

		/// <summary>
		/// Checks the forwarded flag first, and a forwarded lhs is less than an unforwarded one.
		/// Next, not needing acknowledgement is less than needing it. Then the higher priority
		/// number is less, so 5 &lt; 2 is true, and with equal priorities the earlier detection is
		/// less.
		/// </summary>
		public static bool operator <(EventRepositoryIndexItem lhs, EventRepositoryIndexItem rhs)
		{
			if (lhs.Forwarded == false && rhs.Forwarded == true)
				return false;
			if (lhs.Forwarded == true && rhs.Forwarded == false)
				return true;
			if (lhs.AcknowledgeRequired == true && rhs.AcknowledgeRequired == false)
				return false;
			if (lhs.AcknowledgeRequired == false && rhs.AcknowledgeRequired == true)
				return true;
			if (lhs.Priority > rhs.Priority)
				return true;
			if (lhs.Priority == rhs.Priority && lhs.DetectionDateTime < rhs.DetectionDateTime)
				return true;
			return false;
		}

		public static bool operator >(EventRepositoryIndexItem lhs, EventRepositoryIndexItem rhs)
		{
			// Defined as the negation of <, so whenever < is false, as for two items with the same
			// fields, > is true.
			return !(lhs < rhs);
		}

		/// <summary>
		/// Same ordering against a raw FmsEvent, except that any forwarded lhs is less whatever the
		/// event is. The event's detection timestamp is compared in UTC.
		/// </summary>
		public static bool operator <(EventRepositoryIndexItem lhs, FmsEvent rhs)
		{
			if (lhs.Forwarded == true)
				return true;
			if (lhs.AcknowledgeRequired == true && rhs.AcknowledgeRequired == false)
				return false;
			if (lhs.AcknowledgeRequired == false && rhs.AcknowledgeRequired == true)
				return true;
			if (lhs.Priority > rhs.Priority)
				return true;
			if (lhs.Priority == rhs.Priority && lhs.DetectionDateTime < rhs.DetectionTimestamp.UtcDateTime)
				return true;
			return false;
		}

		public static bool operator >(EventRepositoryIndexItem lhs, FmsEvent rhs)
		{
			// The negation of the FmsEvent form of <.
			return !(lhs < rhs);
		}
	}
	#endregion
}
