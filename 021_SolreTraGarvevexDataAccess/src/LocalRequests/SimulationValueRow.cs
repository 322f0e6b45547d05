/*
 * Holds one simulation attribute value as a GarvevexStruct of eight slots in a fixed order.
 * ParseDataRow reads named columns from a DataRow and substitutes defaults for DBNull. It wraps
 * the ids in CustomSerializableGarvevexEnum values and picks the default value's form by ClassId.
 * The properties read back the same slot positions, so slot order, constructor order and property
 * indices must stay in step.
 */
using System;
using System.Data;

using SolreTra.GarvevexIII.Constants;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
	internal class SimulationValueRow
	{

		#region Constructors
		private readonly GarvevexStruct  struc;
		/// <summary>
		/// Capacity passed to GarvevexStruct; it equals the number of Add calls in the main
		/// constructor.
		/// </summary>
		private const int NumOfColumns = 8;

		/// <summary>
		/// The row must have every column read here. Id columns must hold boxed ints or DBNull,
		/// since GetDBNullable unboxes them as int.
		/// </summary>
		internal static SimulationValueRow ParseDataRow(DataRow row, EnumSets stdNameSet)
		{
			string itemId = row["ItemId"].ToString();
			string attributeId = row["AttributeId"].ToString();

			//The user created Name of the attribute
			string name = GetDBNullable(row["Name"], string.Empty);

			//The enumMember value for the attribute
			ushort stdNameVal = GetDBNullable(row["StandardNameId"], ushort.MaxValue);
			// A null StandardNameId becomes member ushort.MaxValue of the given set rather than an
			// error.
			CustomSerializableGarvevexEnum stdName = new CustomSerializableGarvevexEnum((ushort)stdNameSet, stdNameVal);

			//The default attribute number
			ushort attrNumVal = GetDBNullable(row["AttributeNumber"], ushort.MaxValue);
			CustomSerializableGarvevexEnum attrVal = new CustomSerializableGarvevexEnum((ushort)EnumSets.AttributeNums, attrNumVal);

			//The default value, of the appropriate type
			ClassId classId =  (ClassId)GetDBNullable(row["ClassId"], ushort.MaxValue);
   			object defVal = null;
            switch (classId)
            {
                case ClassId.GarvevexFloatType:
                    case ClassId.GarvevexLongType:
                    // Both float and long classes read valueFloat, which must hold a double and is
                    // narrowed to float; 2.5d becomes 2.5f.
                    defVal = Convert.ToSingle((double)row["valueFloat"]);
                    break;

                case ClassId.GarvevexEnumType:
                    case ClassId.GarvevexEnumSetType:
                    // A missing set id falls back to the Booleans set, and a missing member id
                    // falls back to 0.
                    ushort setId = GetDBNullable(row["EnumSetId"], (ushort)EnumSets.Booleans);
                    ushort memberId = GetDBNullable(row["EnumMemberId"], (ushort)0);
                    defVal = new CustomSerializableGarvevexEnum(setId, memberId);
                    break;

                case ClassId.GarvevexBitEnumSetType:
                    case ClassId.GarvevexBitEnumType:
                    // Bit classes keep the raw column object, which may be DBNull.
                    defVal = row["valueBit"];
                    break;

                default:
                    throw new ApplicationException("Unexpected class number " + classId + " returned for what was expected to be an element for itemId of " + itemId);

            }

			//The display precision value
			ushort precisionId = GetDBNullable(row["DisplayPrecisionId"], ushort.MaxValue);
			CustomSerializableGarvevexEnum precision = new CustomSerializableGarvevexEnum((ushort)EnumSets.GarvevexDisplayPrecision, precisionId);

			//The Unit Value
			ushort unitsId = GetDBNullable(row["UnitsId"], ushort.MaxValue);
			CustomSerializableGarvevexEnum units = new CustomSerializableGarvevexEnum((ushort)EnumSets.GarvevexUnits, unitsId);

			return new SimulationValueRow(name, stdName, attrVal, defVal, precision, units, itemId, attributeId);
		}

		/// <summary>
		/// The Add order fixes the slot indices the properties use: name 0, standard name 1,
		/// attribute number 2, default value 3, precision 4, units 5, item id 6, attribute id 7.
		/// </summary>
		internal SimulationValueRow(string nameVal, CustomSerializableGarvevexEnum stdNameVal, CustomSerializableGarvevexEnum attrVal, object defVal, CustomSerializableGarvevexEnum dp, CustomSerializableGarvevexEnum units, string itemId, string attributeId)
		{
			struc = new GarvevexStruct(NumOfColumns);
			struc.Add(nameVal);
			struc.Add(stdNameVal);
			struc.Add(attrVal);
			struc.Add(defVal);
			struc.Add(dp);
			struc.Add(units);
			struc.Add(itemId);
			struc.Add(attributeId);
		}

		internal SimulationValueRow(GarvevexStruct structRow)
		{
			struc = structRow;
		}

		/// <summary>
		/// The value is unboxed as int and then narrowed, so a boxed short or long throws. In the
		/// default unchecked context, 70000 becomes 4464.
		/// </summary>
		private static ushort GetDBNullable(object obj, ushort valueForNull)
		{
			if (obj == DBNull.Value)
				return valueForNull;
			else
				return (ushort)(int)obj;
		}
		
		private static string GetDBNullable(object obj, string valueForNull)
		{
			if (obj == DBNull.Value)
				return valueForNull;
			else
				return (string)obj;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Returns the held instance itself, so changes made through it show up in the properties.
		/// </summary>
		internal GarvevexStruct StructRow
		{
			get { return struc; }
		}
		
		internal string Name
		{
			get { return (string)struc[0]; }
		}

		internal CustomSerializableGarvevexEnum StandardName
		{
			get { return (CustomSerializableGarvevexEnum)struc[1]; }
		}

		internal CustomSerializableGarvevexEnum AttributeNumber
		{
			get { return (CustomSerializableGarvevexEnum)struc[2]; }
		}

		internal object DefaultValue
		{
			get { return struc[3]; }
		}

		internal CustomSerializableGarvevexEnum DisplayPrecision
		{
			get { return (CustomSerializableGarvevexEnum)struc[4]; }
		}

		internal CustomSerializableGarvevexEnum Units
		{
			get { return (CustomSerializableGarvevexEnum)struc[5]; }
		}

		internal string ItemId
		{
			get { return (string)struc[6]; }
		}

		internal string AttributeId
		{
			get { return (string)struc[7]; }
		}

		#endregion
	}
}
