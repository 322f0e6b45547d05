/*
 * Holds one signal's class, optional control point and sensor port classes, signal id, signal
 * type, coupling flag and property list, all fixed when it is built. ToString turns the signal id
 * into its display text through the Caf translations, WriteProperties copies the stored properties
 * onto a hardware point object, and DataType sorts the signal's class into analog, binary or
 * multistate.
 */
using System;
using System.Collections.Generic;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	/// <summary>
	/// Defines a class used to work with signal data structures.
	/// </summary>
	public class Signal
	{
		private Caf Caf { get; set; }
		public bool Coupling { get; private set; }
		public ClassSet ClassId { get; private set; }
		public ClassSet? ControlPointPortClass { get; private set; }
		public ClassSet? SensorPortClass { get; private set; }
		public SignalSet SignalId { get; private set; }
		public SignalTypeSet SignalType { get; private set; }
		private List<Property> properties;

		internal Signal(Caf caf, ClassSet classId, ClassSet? controlPointPortClass, ClassSet? sensorPortClass, SignalSet signalId, SignalTypeSet signalType, bool coupling, List<Property> properties)
		{
			Caf = caf;
			ClassId = classId;
			SignalId = signalId;
			ControlPointPortClass = controlPointPortClass;
			SensorPortClass = sensorPortClass;
			SignalType = signalType;
			Coupling = coupling;
			this.properties = properties;
		}

		/// <summary>
		/// Uses the signals enum set from the Caf translations, indexed by the integer value of
		/// SignalId.
		/// </summary>
		public override string ToString() { return this.Caf.Translations.GetSet((int)EnumSet.Signals).Get((int)SignalId); }

		internal void WriteProperties(Object hwPointObject)
		{
			// The constructor keeps the caller's list itself rather than a copy, so any later
			// change to that list also shows up here.
			hwPointObject.Properties.SetFromElements(properties);
		}

		/// <summary>
		/// Return the data type of the class.
		/// </summary>
		public DataType DataType
		{
			get
			{
				// Maps ClassId through the class data to its BACnet class, then groups by that
				// class, so a derived class behaves like its BACnet base.
				var bacNetClassId = this.Caf.ClassData.GetClass(ClassId).BacNetClassId.Value;

				if (bacNetClassId == ClassSet.AnalogInput || bacNetClassId == ClassSet.AnalogOutput || bacNetClassId == ClassSet.AnalogValue) return DataType.Analog;
				else if (bacNetClassId == ClassSet.BinaryInput || bacNetClassId == ClassSet.BinaryOutput || bacNetClassId == ClassSet.BinaryValue || bacNetClassId == ClassSet.Accumulator) return DataType.Binary;
				else if (bacNetClassId == ClassSet.MultistateValue) return DataType.MultiState;
				return DataType.Unknown;
			}
		}
	}
}
