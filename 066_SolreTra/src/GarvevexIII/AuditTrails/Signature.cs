using System;
using System.IO;
using System.Xml.Serialization;
using System.Web.Services.Protocols;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.AuditTrails.Collections;
using SolreTra.GarvevexIII.CoreXmlDatatypes;

namespace SolreTra.GarvevexIII.AuditTrails
{
	/// <summary>
	/// Defines an audit message header to be used by the WebService for auditing purposes.
	/// </summary>
	[ XmlRoot( "signature", Namespace = "http://bas-vendor.example/GarvevexIII/2002/1/EventAndAudit" ) ]
	public class Signature : SoapHeader
	{
		/// <summary>
		/// The full name of the signatory, must be unique
		/// </summary>
		private string name;
		/// <summary>
		/// The reason associated with the audit.
		/// </summary>
		private string reason;

		/// <summary>
		/// The full name of the signatory, must be unique
		/// </summary>
		[ XmlAttribute( "name" ) ]
		public string Name
		{
			// Use the getter and setter to enforce the length constraint
			get { return name; }
			// Values are trimmed and then cut to at most 100 characters; for example 120
			// characters after trimming keep only the first 100.
			set
			{
				if ( value == null )
				{
					name = null;
				}
				else
				{
					// Trimming comes before the length check, so surrounding spaces do not count
					// toward the limit.
					string trimmedValue = value.Trim();
					if ( trimmedValue.Length > 100 )
					{
						// The name value is too long so trim it to the longest allowed value
						name = trimmedValue.Substring( 0, 100 );
					}
					else
					{
						// The name value is of an acceptable length, use it as is
						name = trimmedValue;
					}
				}
			}
		}

		/// <summary>
		/// The reason why the user changed the data
		/// </summary>
		[ XmlAttribute( "reason" ) ]
		public string Reason
		{
			// Use the getter and setter to enforce the length constraint
			get { return reason; }
			// The same rule as Name, with a limit of 255 characters after trimming.
			set
			{
				if ( value == null )
				{
					reason = null;
				}
				else
				{
					string trimmedValue = value.Trim();
					if ( trimmedValue.Length > 255 )
					{
						// The reason value is too long so trim it to the longest allowed value
						reason = trimmedValue.Substring( 0, 255 );
					}
					else
					{
						// The reason value is of an acceptable length, use it as is
						reason = trimmedValue;
					}
				}
			}
		}
		#region --- Constructors ---

		/// <summary>
		/// Default constructor for the <see cref="Signature"/> object.
		/// </summary>
		public Signature()
		{
		}

		/// <summary>
		/// Alternate constructor for the <see cref="Signature"/> object.
		/// </summary>
		/// <param name="fullName">The name of the user taking the action that
		/// caused this signature to generate.</param>
		/// <param name="reason">The reason the user performed the task.</param>
		public Signature( string fullName, string reason )
		{
			// Assigning through the properties applies the trim and length limits to constructor
			// arguments too.
			this.Name = fullName;
			this.Reason = reason;
		}
		#endregion //--- Constructors ---
		#region --- Save and Restore methods ---

		/// <summary>
		/// Saves data data to be restored at a later time.
		/// </summary>
		internal static void Save( Signature sig, BinaryWriter writer )
		{
			if ( sig == null )
			{
				// A false flag alone marks a missing signature; Restore reads the flag before any
				// string.
				writer.Write( false );
				return;
			}

			writer.Write( true );

			// Name comes before Reason, and Restore reads them in this order.
			StringUtility.SaveString( sig.Name, writer );
			StringUtility.SaveString( sig.Reason, writer );
		}

		/// <summary>
		/// Restores data from a previously saved state.
		/// </summary>
		internal static Signature Restore( BinaryReader reader )
		{
			if ( reader.ReadBoolean() == true )
			{
				// The restored strings pass through the property setters, so they are trimmed and
				// limited again.
				return new Signature()
				{
					Name = StringUtility.RestoreString( reader ),
					Reason = StringUtility.RestoreString( reader )
				};
			}
			return null;
		}
		#endregion //--- Save and Restore methods ---
		#region --- Encode / Decode methods ---

		/// <summary>
		/// Encodes the instance to a <see cref="BACnetWriter"/> in a manner in
		/// which it can be decoded using <see cref="Decode(BACnetReader)"/>.
		/// </summary>
		/// <param name="writer">The BACnet writer to use to encode the instance.</param>
		/// <seealso cref="Decode(BACnetReader)"/>
		public void Encode( BACnetWriter writer )
		{
			// Name comes before Reason on the wire, and Decode reads them in this order.
			writer.WriteStringAP( this.Name );
			writer.WriteStringAP( this.Reason );
		}

		/// <summary>
		/// Decodes the instance from the given <paramref name="reader"/>.
		/// </summary>
		/// <param name="reader">The <see cref="BACnetReader"/> to decode this instance from.</param>
		/// <seealso cref="Encode(BACnetWriter)"/>
		public static Signature Decode( BACnetReader reader )
		{
			string fullName = reader.ReadStringAP();
			string reason = reader.ReadStringAP();
			// The decoded values go through the constructor, so the length limits also apply to
			// data from the wire.
			return new Signature( fullName, reason );
		}
		#endregion //--- Encode / Decode methods
	}
}
