using System;
using System.Xml.Serialization;
using SolreTra.GarvevexIII.AuditTrails.Collections;

namespace SolreTra.GarvevexIII.AuditTrails
{
	/// <summary>
	/// Defines one entry in an audit message.
	/// </summary>
	[Serializable]
	public class AuditMsgItem: Object
	{
		#region --- Public Fields ---
		/// <summary>
		/// An attribute indicating the unique identifier of the event.
		/// </summary>
		[XmlAttribute("unique_identifier")] public string UniqueIdentifier;
		/// <summary>
		/// An attribute indicating the result of the audit.
		/// </summary>
		[XmlAttribute("result")] public ResultEnum Result;
		/// <summary>
		/// An attribute indicating the state of the audit.
		/// </summary>
		[XmlAttribute("state")] public StateEnum State;
		/// <summary>
		/// An attribute indicating the number of annotations for this audit.
		/// </summary>
		[XmlAttribute("annotation_count")] public AnnotationCountEnum AnnotationCount;
		#endregion
		
		/// <summary>
		/// The default constructor for the AuditMsgItem class.
		/// </summary>
		public AuditMsgItem()
		{
			// These defaults match the other constructors, so an item built without a source reads
			// as Ok, Normal and unannotated.
			Result = ResultEnum.Ok;
			State = StateEnum.Normal;
			AnnotationCount = AnnotationCountEnum.NoAnnotations;
		}
		
		/// <summary>
		/// Creates an <see cref="AuditMsgItem"/> instance based on the specified <paramref name="uniqueIdentifier"/>.
		/// </summary>
		/// <param name="uniqueIdentifier">The value to be applied to the <see cref="UniqueIdentifier"/> property of this instance.</param>
		public AuditMsgItem(string uniqueIdentifier)
		{
			UniqueIdentifier = uniqueIdentifier;
			Result = ResultEnum.Ok;
			State = StateEnum.Normal;
			AnnotationCount = AnnotationCountEnum.NoAnnotations;
		}
		
		/// <summary>
		/// Creates an <see cref="AuditMsgItem"/> instance based on the specified <paramref name="index"/>.
		/// </summary>
		/// <param name="index">
		/// The <see cref="AuditIndexItem"/> instance whose property values are used to assign the
		/// properties of this instance.
		/// </param>
		public AuditMsgItem(AuditIndexItem index)
		{
			// Copies all four values from the index entry, so the item reflects stored state
			// rather than the defaults.
			UniqueIdentifier = index.UniqueIdentifier;
			Result = index.Result;
			State = index.State;
			AnnotationCount = index.AnnotationCount;
		}
		
		/// <summary>
		/// Creates an <see cref="AuditMsgItem"/> instance based on the specified <paramref name="guid"/>.
		/// </summary>
		/// <param name="guid">
		/// The <see cref="Guid"/> whose string representation will be used to assign this
		/// instances <see cref="UniqueIdentifier"/>.
		/// </param>
		public AuditMsgItem(Guid guid)
		{
			// Guid.ToString gives the default 36-character hyphenated form.
			UniqueIdentifier = guid.ToString();
			Result = ResultEnum.Ok;
			State = StateEnum.Normal;
			AnnotationCount = AnnotationCountEnum.NoAnnotations;
		}
	}
}
