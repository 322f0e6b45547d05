using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII;
using System;
using System.Data.SqlTypes;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView
{
//--------------------------------------------------------------------------------
// ViewListItem
//--------------------------------------------------------------------------------
    /// <summary>
    /// The class that represents ViewListItem.
    /// </summary>
    /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewListItem"]/*'/>
    public abstract class ViewListItem : IComparable   
    {
        /// <summary>
        /// Only these four fields go into XML; the fields marked XmlIgnore below are runtime-only.
        /// </summary>
        [XmlAttribute("unique_identifier")]
        public string UniqueIdentifier;
        [XmlAttribute("result")]
        public ResultEnum Result;
        [XmlAttribute("state")]
        public StateEnum State;
        [XmlAttribute("annotation_count")]
        public AnnotationCountEnum AnnotationCount;
        [XmlIgnore]
        public string User;
        [XmlIgnore]
        public UIItemStateEnum UIItemState;
        [XmlIgnore]
        public DateTime DiagInfoCreationDate;

        /// <overloads>
        /// Initializes a new instance of the ViewListItem class.
        /// </overloads>
        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewListItem"]/ctor/overload[1]/*'/>
        public ViewListItem() 
        {
            // Defaults for an unpopulated item; this constructor leaves DiagInfoCreationDate at
            // DateTime.MinValue.
            Result = ResultEnum.UnsupportedOperation;
            State = StateEnum.Unknown;
            AnnotationCount = AnnotationCountEnum.NoAnnotations;
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewListItem"]/ctor/overload[2]/*'/>
        /// <param name="uniqueIdentifier"></param>
        /// <param name="result"></param>
        /// <param name="state"></param>
        /// <param name="annotationCount"></param>
        public ViewListItem(string uniqueIdentifier, ResultEnum result, StateEnum state, AnnotationCountEnum annotationCount)
        {
            UniqueIdentifier = uniqueIdentifier;
            Result = result;
            State = state;
            AnnotationCount = annotationCount;
            // Records local creation time, used only as diagnostic information.
            DiagInfoCreationDate = DateTime.Now;
        }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewListItem"]/ctor/overload[3]/*'/>
        /// <param name="uniqueIdentifier"></param>
        public ViewListItem(string uniqueIdentifier) : this(uniqueIdentifier, ResultEnum.Ok, StateEnum.Normal, AnnotationCountEnum.NoAnnotations) { }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewListItem"]/Clone/*'/>
        /// <param name="shallowCopy">If true, a shallow copy is made, i.e. the this.object reference of the original and clone objects point to the same object.  If false, a deep copy is made, i.e. the object for this.object is also cloned.</param>
        /// <returns>A deep or shallow copy of this.</returns>
        public abstract ViewListItem Clone(bool shallowCopy);

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewListItem"]/GetPreviousState/*'/>
        /// <returns>The entry's previous state relative to State.</returns>
        public abstract StateEnum GetPreviousState();

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewListItem"]/CompareTo/*'/>
        /// <seealso cref="StateEnum"/>
        /// <param name="second">A ViewListResult.</param>
        /// <returns>0 if both entries are equal; otherwise 1 or -1.</returns>
        public abstract int CompareTo(object second);

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewListItem"]/GetBACnetMaxSize/*'/>
        /// <returns>The maximum size, in bytes, of the BACnet encoding as determined by this class' Encode method.</returns>
        public virtual int GetBACnetMaxSize() { return 0; }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewListItem"]/Encode/*'/>
        /// <seealso cref="M:SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView.ViewListItem.GetBACnetMaxSize"/>
        /// <param name="writer">The BACnet encoder.</param>
        public virtual void Encode(BACnetWriter writer) { }

        /// <include file='Framework.xml' path='Framework/NotificationAndCollection/Common/RepositoryView/objects[@type="SolreTra.Garvevex.NotificationAndCollection.Common.ViewListItem"]/Decode/*'/>
        /// <seealso cref="M:SolreTra.Garvevex.NotificationAndCollection.Common.RepositoryView.ViewListItem.Encode(SolreTra.Garvevex.BACnet.BACnetWriter)"/> 
        /// <param name="reader">The BACnet decoder.</param>
        public virtual void Decode(BACnetReader reader) { }
    }
}
