/*
 * Builds a hardware point from one database row, with its reference, class, version, signal name
 * and a BACnet object identifier, and writes it as a "point" element with an optional nested
 * "device". When the row's slot rules allow it, the same row also yields the containing Device and
 * the label. Null columns fall back to defaults through the GetDBNullable overloads, and the
 * constructor logs a warning when key values are missing or zero.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Xml.Serialization;

using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
	[XmlRoot("point")]
	[XmlType("point")]
	[GarvevexSerializableValue(new string[] { "point" })]
	public class HardwarePoint
	{
		private const string className         = "HardwarePoint";
		private const string DefaultReference  = null;
		private const ushort DefaultClassNumber = (ushort)ClassId.Unknown;

		private string       reference    		 = DefaultReference;
		private ushort       classNumber  		 = DefaultClassNumber;
		private string       classVersion 		 = null;

		private string       label = null;//module name
		private string       signal = null;
		private GarvevexBACoid oid    = new GarvevexBACoid(ClassId.Unknown, 0);

		private Device       device       		 = null;	//Device that this point belongs to.

		/// <summary>
		/// No arg constructor for Point
		/// </summary>
		public HardwarePoint()
		{  
		}

		internal HardwarePoint(DataRow row)
		{

			// A null HardwareItemId leaves the reference null, which the check below reports.
			reference = ( row["HardwareItemId"]==System.DBNull.Value ? null : row["HardwareItemId"].ToString() );
			classNumber = GetDBNullable(row["ClassId"], (ushort)ClassId.Unknown);
			// Gives "major.minor"; if both columns are null the result is "0.0", which the check
			// below treats as missing.
			classVersion = GetDBNullable(row["MajorVersion"], (ushort)0) + "." +
						   GetDBNullable(row["MinorVersion"], (ushort)0) ;
			// This picks the uint overload, so the column is unboxed as int and converted; a null
			// column gives instance 0.
			uint instance = GetDBNullable(row["BacnetInstanceNumber"], (UInt32)0);
			// This picks the ushort overload; the result widens to int and is cast back to ushort
			// when the identifier is built.
			int temp = GetDBNullable(row["BacnetClassId"], (ushort)ClassId.Unknown);
            // Any of these conditions only logs a warning; construction goes on with the default
            // values.
            if (this.reference == null || this.ClassNumber == (ushort)ClassId.Unknown || this.ClassVersion == "0.0" || temp == (ushort)ClassId.Unknown || instance == 0)
            {
                Trace.WriteLine(
                    TraceLevel.Warning,
                    "A value in this DataRow was unexpectantly NULL: " + row.ToString(),
                    className,
                    ".ctor(DataRow row");
            }
			oid = new GarvevexBACoid((ClassId)(ushort)temp, instance);
            signal = GetDBNullable(row["SignalName"], (string)null);

			// In the database the slot value is being stored as a string. Kept this way
			// for legacy SDMI4.x support an avoiding an update conflict on the database.
			if(row["Slot"] == System.DBNull.Value)
			{
				// With no slot value, a device is attached only for these four parent class
				// numbers.
				if (627 == (ushort)(int)row["ParentClassId"] || 632 == (ushort)(int)row["ParentClassId"]
					|| 254 == (ushort)(int)row["ParentClassId"] || 910 == (ushort)(int)row["ParentClassId"])
					AddDevice(row);
			}
			else
			{
				// The slot is held as text, so it is parsed; any non-zero slot attaches a device,
				// while "0" leaves device and label null.
				string temp2 = row["Slot"].ToString();
				if(int.Parse(temp2) != 0)
					AddDevice(row);
			}
		}

		// The label is taken from DevType only when that column is not null; the Device is then
		// built from the same row's Parent columns.
		private void AddDevice(DataRow row)
		{
			if(row["DevType"]!=System.DBNull.Value)
			{
				this.label = row["DevType"].ToString();
			}
			this.device = new Device(row);
		}

		[XmlAttribute("ref")]
		[DefaultValue(DefaultReference)]
		public string Reference
		{
			get { return this.reference; }
			set { this.reference = value; }
		}

		[XmlAttribute("classId")]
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

		[XmlAttribute("label")]
		public string Label
		{
			get { return this.label; }
			set { this.label = value; }
		}

		[XmlAttribute("signal")]
		public string Signal
		{
			get { return this.signal; }
			set { this.signal = value; }
		}

		[XmlAttribute("bacOid")]
		public uint BACoid
		{
			// Reads and writes the full number of the stored identifier object instead of
			// replacing it.
			get { return this.oid.FullNumber; }
			set { this.oid.FullNumber = value; }
		}//Partial objecInstance+objectType

		[XmlElement("device")]
		public Device ContainingDevice
		{
            get { return this.device; }
            set { this.device = value; }
		}

		// The numeric overloads unbox the column as int first, so the column must hold an int.
		private static ushort GetDBNullable(object obj, ushort valueForNull)
		{
			if (obj != System.DBNull.Value)
			{
				return (ushort)(int)obj;
			}
			return valueForNull;
		}

		private static uint GetDBNullable(object obj, uint valueForNull)
		{
			if (obj != System.DBNull.Value)
			{
				return (uint)(int)obj;
			}
			return valueForNull;
		}

		private static int GetDBNullable(object obj, int valueForNull)
		{
			if (obj != System.DBNull.Value)
			{
				return (int)obj;
			}
			return valueForNull;
		}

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
