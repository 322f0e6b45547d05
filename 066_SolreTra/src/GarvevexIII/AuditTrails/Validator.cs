using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace SolreTra.GarvevexIII.AuditTrails
{
	/// <summary>
	/// Base for XML validators; Validate in a subclass is expected to fill doc and set valid.
	/// </summary>
	public abstract class Validator
	{
		/// <summary>
		/// This is the string containing the XML to be validated
		/// </summary>
		protected string xml;
		/// <summary>
		/// This will be the created XmlDocument
		/// </summary>
		protected XmlDocument doc;

		/// <summary>
		/// This method performs the validation of the instanced XML
		/// </summary>
		/// <returns>True if validation is successful</returns>
		public abstract bool Validate();
		/// <summary>
		/// Gets the created XmlDocument
		/// </summary>
		public XmlDocument XmlDocument
		{
			// Stays null until a subclass assigns doc.
			get{return doc;}
		}
		/// <summary>
		/// This field is used to indicate the validation status
		/// </summary>
		protected bool valid = true;
		/// <summary>
		/// This is the constructor for the class with the XML as a string
		/// </summary>
		public Validator(string xml)
		{
			this.xml = xml;
		}
	}
}
