/*
 * Holds the reference, class number, class version, address and model of a device, either filled
 * from one database row or set through properties when read or written as a "device" XML element.
 * The DataRow constructor reads the row's Parent columns, so the same row that describes a
 * hardware point can also yield its containing device.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Net.Sockets;
using System.Xml.Serialization;

using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
	/// <summary>
	/// Device that contains a hardware point.
	/// </summary>
	[XmlRoot("device")]
	[XmlType("device")]
	[GarvevexSerializableValue(new string[] { "device" })]
	public class Device
	{
		private const string className        = "Device";
		private const string DefaultReference = null;
		private const ushort DefaultClass     = (ushort)ClassId.Unknown;

		private string reference      = DefaultReference;
		private string classVersion   = null;
		private ushort classNumber    = DefaultClass;
		private string address        = null;
        private string model          = null;

		/// <summary>
		/// No-args constructor for Device
		/// </summary>
		public Device()
		{
		}

		// Reads ParentItemId, ParentClassId, ParentMajorVersion, ParentMinorVersion, Address and
		// DeviceModel; for example major 2 and minor 1 give the class version "2.1". ParentClassId
		// is unboxed as int before narrowing to ushort, so the column must hold an int.
		internal Device(DataRow row)
		{
			this.reference    = row["ParentItemId"].ToString();
			this.classNumber  = (ushort)(int)row["ParentClassId"];
			this.classVersion = row["ParentMajorVersion"].ToString() + "." + row["ParentMinorVersion"].ToString();
			this.address      = GetDBNullable(row["Address"], null);
            this.model        = GetDBNullable(row["DeviceModel"], null);
		}

		[XmlAttribute("ref")]
        [DefaultValue(DefaultReference)]
		public string Reference
		{
			get { return this.reference; }
			set { this.reference = value; }
        }

		[XmlAttribute("classId")]
        [DefaultValue((ushort)ClassId.Unknown)]
		public ushort ClassNumber
		{
			get { return this.classNumber; }
			set { this.classNumber = value; }
        }

		[XmlAttribute("classVersion")]
		public string ClassVersion
		{
			get { return this.classVersion; }
			set { this.classVersion = value; }
        }

		[XmlAttribute("address")]
		public string Address
		{
			get { return this.address; }
			set { this.address = value; }
		}

        [XmlAttribute("model")]
        public string ModelName
        {
            get { return this.model; }
            set { this.model = value; }
        }
		// Returns valueForNull when the column holds DBNull, otherwise the value cast to string.
		private static string GetDBNullable(object obj, string valueForNull)
		{
			if (obj != System.DBNull.Value)
			{
				return (string)obj;
			}
			return valueForNull;
		}
	}
}
