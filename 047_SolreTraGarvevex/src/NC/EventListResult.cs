/*
 * Serializes a list of event identifiers as the fms_event_list root. Each EventList constructor
 * fills Items with EventListItem entries built only from an event's UniqueIdentifier. Each of
 * those entries starts with result Ok, state Normal and no annotations. The (user, itemCount)
 * constructor sizes the array but leaves every slot null for the caller to fill.
 */
using System;
using System.Collections;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.NC
{
	/// <summary>
	/// Serializable EventList that contains a collection of EventListItem messages.
	/// </summary>
	[ Serializable, XmlRootAttribute("fms_event_list", 
		 Namespace="http://solretra.com/GarvevexIII/2002/1/EventAndAudit", IsNullable=false) ]
	public class EventList
	{
		[ XmlAttribute("user")]
		public string User;

		/// <summary>
		/// NOT USED.
		/// </summary>
		[ XmlAttribute("remain")]
		public string Remain;

		[ XmlElement("fms_event_list_item")]
		public EventListItem[] Items;

		public EventList()
		{
		}

		public EventList (string user, short itemCount)
		{
			User = user;
			// Every slot stays null until assigned, and an itemCount of 0 gives an empty array.
			Items = new EventListItem[itemCount];
		}

		public EventList (string user, Event anEvent)
		{
			User = user;
			
			Items = new EventListItem[1];
			Items[0] = new EventListItem (anEvent.UniqueIdentifier);
		}

		public EventList (string user, ArrayList events)
		{
			User = user;

			Items = new EventListItem[events.Count];
			for (int i = 0; i < events.Count; i++)
			{
				// The cast throws InvalidCastException if any element is not an Event; an empty
				// list yields zero items.
				Event current = (Event) events[i];
				Items[i] = new EventListItem (current.UniqueIdentifier); 
			}
		} 
	}

	/// <summary>
	/// Serializable EventListItem that identifies an event in the list.
	/// </summary>
	[ Serializable ]
	public class EventListItem
	{
		/// <summary>
		/// A value that uniquely identifies the event
		/// </summary>
		[ XmlAttribute ("unique_identifier")]
		public string UniqueIdentifier;

		[ XmlAttribute ("result")]
		public ResultEnum Result;

		[ XmlAttribute ("state")]
		public StateEnum State;

		[ XmlAttribute ("annotation_count")]
		public AnnotationCountEnum AnnotationCount;

		/// <summary>
		/// XmlSerializer calls this constructor when reading, so these defaults hold for any
		/// attribute the XML leaves out.
		/// </summary>
		public EventListItem ()
		{
			Result = ResultEnum.Ok;
			State = StateEnum.Normal;
			AnnotationCount = AnnotationCountEnum.NoAnnotations;
		}

		public EventListItem (string uniqueIdentifier)
		{
			UniqueIdentifier = uniqueIdentifier;
			Result = ResultEnum.Ok;
			State = StateEnum.Normal;
			AnnotationCount = AnnotationCountEnum.NoAnnotations;
		}
	}

}
