/*
 * Explicit-layout value types that reproduce a native audit record byte for byte, so an AuditInfo
 * received through the audit callback can be read field by field. PARM_DATA is a tagged union of
 * one value and its type tag. UNIQUE_PROPERTY carries the enum set, units and precision for such a
 * value. The four audit*Struct types are the per-action payloads that AuditInfo overlays at one
 * offset. Each Size and FieldOffset must keep matching the native layout, because a shifted field
 * silently reads bytes that belong to its neighbour.
 */
using System;
using System.Runtime.InteropServices;
using SolreTra.GarvevexIII;
using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Every value member starts at offset 0 and shares the same bytes, so writing one overwrites
    /// the others. dataType, at offset 8 right after the 8-byte double, says which member is
    /// meaningful, which gives Size 9.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, Size = 9)]
    [SuppressMessage("Microsoft.StyleCop.CSharp.NamingRules", "SA1306:FieldNamesMustBeginWithLowerCaseLetter", Justification = "Will be addressed in garvevex-harvester-service project.")]
    [SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes")]
    public struct PARM_DATA
    {
        [FieldOffset(0)]
        public byte tBool;      // alias, tBool & tByte
        [FieldOffset(0)]
        public uint tUlong;
        [FieldOffset(0)]
        public int tLong;
        [FieldOffset(0)]
        public float tFloat;
        [FieldOffset(0)]
        public double tDouble;
        [FieldOffset(0)]
        public IntPtr tStrPtr;
        /// <summary>
        /// The length sits at offset 4, beside the pointer at offset 0, so a string value is
        /// described by tStrPtr and tStrLen together.
        /// </summary>
        [FieldOffset(4)]
        public UInt16 tStrLen;
        [FieldOffset(0)]
        public UInt16 tEnum;    // alias, tEnum & tUnint
        [FieldOffset(0)]
        public byte tByte;      // alias, tBool & tByte
        [FieldOffset(0)]
        public Int16 tInt;      // alias, tInt & tUnint
        [FieldOffset(0)]
        public UInt16 tUnint;   // alias, tEnum & tUnint
        /// <summary>
        /// Time and date share the same leading bytes: hour, minute and second use bytes 0 to 2,
        /// while year, month, day and day of week use bytes 0 to 3.
        /// </summary>
        [FieldOffset(0)]
        public byte tTimeHour;      // alias tTimeHour & tDateYear
        [FieldOffset(1)]
        public byte tTimeMinute;
        [FieldOffset(2)]
        public byte tTimeSecond;
        [FieldOffset(0)]
        public byte tDateYear;      // alias tTimeHour & tDateYear
        [FieldOffset(1)]
        public byte tDateMonth;
        [FieldOffset(2)]
        public byte tDateDay;
        [FieldOffset(3)]
        public byte tDateDoW;

        // The dataType is equivalent to the TAG value assigned for a data value.  Further
        // information can be obtained by consulting the Tags.h file, where TAG definitions
        // are provided.
        [FieldOffset(8)]
        public byte dataType;
    };

    /// <summary>
    /// Three consecutive 2-byte fields with no gap, so Size 6 is exact and consecutive
    /// UNIQUE_PROPERTY fields can sit back to back.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, Size = 6)]
    [SuppressMessage("Microsoft.StyleCop.CSharp.NamingRules", "SA1306:FieldNamesMustBeginWithLowerCaseLetter", Justification = "Will be addressed in garvevex-harvester-service project.")]
    [SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes")]
    public struct UNIQUE_PROPERTY
    {
        [FieldOffset(0)]
        public UInt16 enumSet;
        [FieldOffset(2)]
        public UInt16 unitEnumID;
        [FieldOffset(4)]
        public UInt16 displayPrecision;
    }

    /// <summary>
    /// The offsets leave padding after each 9-byte PARM_DATA, so parameter1 to parameter5 sit 12
    /// bytes apart (48, 60, 72, 84, 96). Then five 6-byte UNIQUE_PROPERTY values run from 108 to
    /// 137, and stateEnumSet ends at 140, matching Size.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, Size = 140)]
    [SuppressMessage("Microsoft.StyleCop.CSharp.NamingRules", "SA1306:FieldNamesMustBeginWithLowerCaseLetter", Justification = "Will be addressed in garvevex-harvester-service project.")]
    [SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes")]
    public struct auditCommandStruct
    {
        [FieldOffset(0)]
        public UInt16 commandEnumId;

        [FieldOffset(2)]
        public UInt16 status;

        [FieldOffset(4)]
        public UInt16 nbrParameters;

        // The pre-value, with attendant unique properties
        [FieldOffset(8)]
        public PARM_DATA preValue;

        //This is to allow for Analogs, DataTypes, and some management properties
        [FieldOffset(20)]
        public UNIQUE_PROPERTY preValueUniqueProp;

        // The post-value, with attendant unique properties
        [FieldOffset(28)]
        public PARM_DATA postValue;

        [FieldOffset(40)]
        public UNIQUE_PROPERTY postValueUniqueProp;

        [FieldOffset(48)]
        public PARM_DATA parameter1;

        [FieldOffset(60)]
        public PARM_DATA parameter2;

        [FieldOffset(72)]
        public PARM_DATA parameter3;

        [FieldOffset(84)]
        public PARM_DATA parameter4;

        [FieldOffset(96)]
        public PARM_DATA parameter5;

        [FieldOffset(108)]
        public UNIQUE_PROPERTY uniqueProp1;

        [FieldOffset(114)]
        public UNIQUE_PROPERTY uniqueProp2;

        [FieldOffset(120)]
        public UNIQUE_PROPERTY uniqueProp3;

        [FieldOffset(126)]
        public UNIQUE_PROPERTY uniqueProp4;

        [FieldOffset(132)]
        public UNIQUE_PROPERTY uniqueProp5;

        // Enum set of the states, used to make discrete events state-driven
        [FieldOffset(138)]
        public UInt16 stateEnumSet;
    }

    /// <summary>
    /// Create and delete payloads hold only a 2-byte status, so inside AuditInfo only the first 2
    /// bytes of the shared region are defined for these actions.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, Size = 2)]
    [SuppressMessage("Microsoft.StyleCop.CSharp.NamingRules", "SA1306:FieldNamesMustBeginWithLowerCaseLetter", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public struct auditCreateStruct
    {
        [FieldOffset(0)]
        public UInt16 status;
    }

    [StructLayout(LayoutKind.Explicit, Size = 2)]
    [SuppressMessage("Microsoft.StyleCop.CSharp.NamingRules", "SA1306:FieldNamesMustBeginWithLowerCaseLetter", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public struct auditDeleteStruct
    {
        [FieldOffset(0)]
        public UInt16 status;
    }

    [StructLayout(LayoutKind.Explicit, Size = 4)]
    [SuppressMessage("Microsoft.StyleCop.CSharp.NamingRules", "SA1306:FieldNamesMustBeginWithLowerCaseLetter", Justification = "Will be addressed in garvevex-harvester-service project.")]
    public struct auditErrorStruct
    {
        [FieldOffset(0)]
        public IntPtr errorStr;
    }

    /// <summary>
    /// Ids and status take bytes 0 to 3, unit metadata takes 4 to 9, the pre-value starts at 12 and
    /// the post-value at 24. Each PARM_DATA is padded to 12 bytes, for a total of 36.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, Size = 36)]
    [SuppressMessage("Microsoft.StyleCop.CSharp.NamingRules", "SA1306:FieldNamesMustBeginWithLowerCaseLetter", Justification = "Will be addressed in garvevex-harvester-service project.")]
    [SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes")]
    public struct auditWriteStruct
    {
        [FieldOffset(0)]
        public UInt16 propertyEnumId;

        [FieldOffset(2)]
        public UInt16 status;

        //The unique property is used to describe the Analog Units
        //(enum set, unit id and display precision).
        [FieldOffset(4)]
        public UNIQUE_PROPERTY uniqueProp1;

        // The pre-value if the write-op truly writes some change
        [FieldOffset(12)]
        public PARM_DATA preValue;

        // The result-value from the write-op
        [FieldOffset(24)]
        public PARM_DATA postValue;
    }
}
