using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView;
using SolreTra.Garvevex.NotificationAndCollection.EventManagement;
using SolreTra.GarvevexIII;
using SolreTra.GarvevexIII.EventManagement;

namespace SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView
{
    /// <summary>
    /// The class that represents EventViewListItem.
    /// </summary>
    /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/*'/>
    public class EventViewListItem : ViewListItem
    {
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/Event/*'/>
        private FmsEvent fmsEvent;

        // BACnet tag values.
        private const byte itemTag = 0;
        /// <summary>
        /// Context tags must stay distinct from each other and match Decode, which checks for this
        /// tag to tell whether an event follows.
        /// </summary>
        private const byte eventTag = 1;

        // Max size of fixed-sized elements in bytes.
        private const int maxFixedSize = 12;
        
        /// <overloads>
        /// Initializes a new instance of the EventViewListItem class.
        /// </overloads>
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/ctor/overload[1]/*'/>
        public EventViewListItem() {}

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/ctor/overload[2]/*'/>
        /// <param name="uniqueIdentifier">A string associated with the item.</param>
        public EventViewListItem(string uniqueIdentifier) : base(uniqueIdentifier) {}

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/ctor/overload[3]/*'/>
        /// <param name="uniqueIdentifier">A string associated with the item.</param>
        /// <param name="annotationCount">Indicates whether the item has annotations.</param>
        /// <param name="state">The state of the event.</param>
        /// <param name="result">The result of an event query.</param>
        /// <param name="uiState">The state of the query with respect to UI.</param>
        public EventViewListItem(string uniqueIdentifier, AnnotationCountEnum annotationCount, StateEnum state, 
                                 ResultEnum result, UIItemStateEnum uiState) :
            base(uniqueIdentifier, result, state, annotationCount)
        {
            UIItemState = uiState;
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/ctor/overload[4]/*'/>
        /// <param name="uniqueIdentifier">A string uniqueIdentifier associated with the item.</param>
        /// <param name="annotationCount">Indicates whether the item has annotations.</param>
        /// <param name="state">The state of the event.</param>
        /// <param name="result">The result of an event query.</param>
        /// <param name="uiState">The state of the query with respect to UI.</param>
        /// <param name="fmsEvent">The FMS Event the this represents.</param>
        public EventViewListItem(string uniqueIdentifier, AnnotationCountEnum annotationCount, StateEnum state, 
                                 ResultEnum result, UIItemStateEnum uiState, FmsEvent fmsEvent) :
            this(uniqueIdentifier, annotationCount, state, result, uiState) 
        {
            Event = fmsEvent;
        }

        /// <summary>
        /// An instance of an FmsEvent.
        /// </summary>
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/Event/*'/>
        public FmsEvent Event
        {
            get { return fmsEvent; }
            set { fmsEvent = value; }
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/GetPreviousState/*'/>
        /// <returns>The entry's previous state relative to State.</returns>
        public override StateEnum GetPreviousState()
        {
            // Event is dereferenced without a null check, so a Discarded item needs its Event set
            // before this is called.
            if (State == StateEnum.Discarded && Event.AcknowledgeRequired)
            {
                return StateEnum.Acknowledged;
            }
            else if (State == StateEnum.Unknown)
            {
                return StateEnum.Unknown;
            }
            else
            {
                return StateEnum.Normal;
            }
        }
        
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/CompareTo/*'/>
        /// <param name="obj">An event list item.</param>
        /// <returns>0 if both entries are equal; otherwise 1 or -1.</returns>
        public override int CompareTo(object obj)
        {
            // Any other type, including null, is rejected with an ArgumentNullException rather
            // than ordered.
            var first = obj as EventViewListItem;
            if (first == null)
            {
                throw new ArgumentNullException("Object passed in must be an instance of EventViewListItem.");
            }
            
            // Sort by acknowledge required, state, priority, detection time, and then event id.
            int retVal = 0;
            // Acknowledge required events should always come before and be sorted above other ones. That's because acknowledging those events is something user action is required.

            if (Event != null && first.Event != null)
                retVal = Event.AcknowledgeRequired.CompareTo(first.Event.AcknowledgeRequired);
            // Comparing the bools puts true after false, so the sign is flipped to list
            // acknowledge-required events first.
            if (retVal != 0)
                return -retVal; // Negative to sort these events above others.
            // If not acknowledge required, continue with further comparison below.

            retVal = State.CompareTo(first.State);
            if (retVal != 0)
                return retVal;
            // An item without an Event is ordered by state alone.
            if (Event == null || first.Event == null)
                return 0;
            retVal = Event.Priority.CompareTo(first.Event.Priority);
            if (retVal != 0)
                return retVal;
            // compare by detection time stamp, descending.
            retVal = Event.DetectionTimestamp.UtcDateTime.CompareTo(first.Event.DetectionTimestamp.UtcDateTime);
            // Negated so newer detections sort first, e.g. an event at 10:05 UTC comes before one
            // at 10:00 UTC.
            if (retVal != 0)
                return -retVal;
            // This is last comparison - no other compare info.
            var thisEvent = Event;
            FmsEvent thatEvent = first.Event;
            // If either event is null the result stays 0 and the two items count as equal.
            if (thisEvent != null && thatEvent != null)
                retVal = thisEvent.EventId.CompareTo(thatEvent.EventId);

            return retVal;
        }
        
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/Clone/*'/>
        /// <param name="shallowCopy">If true, only this instance is copied, if false, this and its associated FmsEvent instance will be copied.</param>
        /// <returns>A deep or shallow copy of this.</returns>
        public override ViewListItem Clone(bool shallowCopy)
        {
            // The shallow copy shares the same FmsEvent instance with this item.
            if (shallowCopy)
                return new EventViewListItem(UniqueIdentifier, AnnotationCount, State, Result, UIItemState, Event);

            // The deep copy gets its own clone of the FmsEvent.
            return new EventViewListItem(UniqueIdentifier, AnnotationCount, State, Result, UIItemState, Event == null ? null : Event.Clone());
        }
        
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/GetBACnetMaxSize/*'/>
        /// <returns>The maximum size, in bytes, of the BACnet encoding as determined by this Encode method.</returns>
        public override int GetBACnetMaxSize()
        {
            // Sum of upper bounds used to size the output buffer, e.g. 12 fixed plus the tagged
            // identifier plus 2 tag bytes and the event's own bound when one is present.
            int max = maxFixedSize;
            max += TaggedValue.CalculateSize(UniqueIdentifier);
            if (fmsEvent != null)
            {
                max += 1; // opening tag
                max += fmsEvent.BACnetMaxSize;
                max += 1; // closing tag
            }
            return max;
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/Encode/*'/>
        /// <seealso cref="M:SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView.ViewListItem.GetBACnetMaxSize"/>
        /// <param name="wrtr">The BACnet encoder.</param>
        public override void Encode(BACnetWriter wrtr)
        {          
            // Field order here must match Decode exactly: identifier, result, state, UI state,
            // annotation count, then the optional event.
            wrtr.WriteOpenCS(itemTag);           
            wrtr.WriteStringAP(UniqueIdentifier);           
            wrtr.WriteEnumAP(Result);           
            wrtr.WriteEnumAP(State);       
            wrtr.WriteEnumAP(UIItemState);
            wrtr.WriteEnumAP(AnnotationCount); 

            // The event is optional on the wire; leaving it out is how a null event is sent.
            if (fmsEvent != null)
            {
                wrtr.WriteOpenCS(eventTag);
                fmsEvent.Encode(wrtr);
                wrtr.WriteCloseCS(eventTag);
            }

            wrtr.WriteCloseCS(itemTag);
        }
        
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/EventManagement/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.EventManagement.RepositoryView.EventViewListItem"]/Decode/*'/>
        /// <param name="rdr">The BACnet decoder.</param>
        public override void Decode(BACnetReader rdr)
        {            
            rdr.ReadOpenTag(itemTag);            
            UniqueIdentifier = rdr.ReadStringAP();
            Result = (ResultEnum)rdr.ReadEnumAP();
            State = (StateEnum)rdr.ReadEnumAP();            
            UIItemState = (UIItemStateEnum)rdr.ReadEnumAP();
            AnnotationCount = (AnnotationCountEnum)rdr.ReadEnumAP();
            // A peeked tag equal to eventTag is the only sign an event was encoded; otherwise the
            // item close tag follows directly.
            if (rdr.PeekAtTagNumber() == eventTag)
            {
                rdr.ReadOpenTag(eventTag);
                // A fresh FmsEvent replaces any earlier one; if no event tag is present the
                // existing field is kept, not cleared.
                fmsEvent = new FmsEvent();
                fmsEvent.Decode(rdr);
                rdr.ReadCloseTag(eventTag);
            }
            rdr.ReadCloseTag(itemTag);
        } 
    }
}
