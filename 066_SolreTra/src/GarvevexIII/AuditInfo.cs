using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using SolreTra.GarvevexIII;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Fixed 144-byte layout: a 4-byte header holding the ushort action type, then a union of the
    /// per-action payloads, the largest being the 140-byte command struct.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, Size = 144)]
    [SuppressMessage("Microsoft.StyleCop.CSharp.NamingRules", "SA1306:FieldNamesMustBeginWithLowerCaseLetter", Justification = "Will be addressed in garvevex-harvester-service project.")]
    [SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes")]
    public struct AuditInfo
    {
        [FieldOffset(0)]
        public ActionTypeEnum actionType;

        // This is to match the C++ structure. However, required that the definition of
        // ActionType in C# be a ushort. If not, then the C# code will assume the enum is
        // 32-bits. 32-bits is not aligned with C++ or the actual sig.

        [FieldOffset(4)]
        public auditWriteStruct WritePropertyInfo;

        /// <summary>
        /// All payloads share offset 4, so only the member matching actionType holds meaningful
        /// data; reading another reinterprets the same bytes.
        /// </summary>
        [FieldOffset(4)]
        public auditCommandStruct CommandInfo;

        [FieldOffset(4)]
        public auditErrorStruct ErrorInfo;

        [FieldOffset(4)]
        public auditCreateStruct CreateInfo;

        [FieldOffset(4)]
        public auditDeleteStruct DeleteInfo;
    }
}
