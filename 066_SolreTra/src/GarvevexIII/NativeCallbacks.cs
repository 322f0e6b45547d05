/*
 * Delegate signatures for calls made from native code into managed code; instances are handed to
 * the Register methods of ISupportsCallbacks, IRegistryCallback and IFirewallSetRuleCallBack. Each
 * IntPtr argument is an address in native memory that the handler must marshal itself. A delegate
 * given to native code has to stay referenced on the managed side while it is registered, or the
 * garbage collector may reclaim it.
 */
using System;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// pAi arrives by value as a 144-byte AuditInfo, and its actionType decides which overlaid
    /// payload at offset 4 holds valid data.
    /// </summary>
    public delegate void pAuditFunction(IntPtr pItemReference, IntPtr pItemName, IntPtr pUser, IntPtr pFullName, IntPtr pReason, IntPtr pAnnotationText, ushort auditClassId, ushort originApp, AuditInfo pAi);

    /// <summary>
    /// Takes the same leading parameters as pEventFunction, with four BACnet device, point and
    /// timestamp values appended at the end.
    /// </summary>
    public delegate void pBacnetEventFunction(IntPtr UtcDetectionDateTime, IntPtr ItemName, IntPtr ItemFullyQualifiedReference, int ItemTypeEnumSet, int ItemTypeEnumId, IntPtr ItemDescription, int ItemCategoryEnumSet, int ItemCategoryEnumId, IntPtr GraphicFullyQualifiedReference, int Priority, bool AcknowledgeRequired, bool SendCommandNotification, IntPtr SendCommandReference, IntPtr SendCommandIdentifier, int CurrentStatusEnumSet, int CurrentStatusEnumId, int PreviousStatusEnumSet, int PreviousStatusEnumId, int ValueEnumSet, int ValueEnumId, IntPtr ValueString, int UnitsEnumSet, int UnitsEnumId, IntPtr Message, IntPtr GraphicAliasString, uint bacnetDevice, uint bacnetPoint, uint bacnetTimestampType, uint bacnetTimestamp);

    public delegate void pChangeNotification(int nbrProperties, IntPtr pPropertyArray, IntPtr reference);

    public delegate bool pDeleteRegistry(IntPtr path, IntPtr key, int registryKey);

    public delegate void pEventAckFunction(IntPtr pUtcDetectionDateTime, IntPtr pItemFullyQualifiedReference, int Priority, int CurrentStatusEnumSet, int CurrentStatusEnumId, IntPtr pUserName);

    public delegate void pEventFunction(IntPtr pUtcDetectionDateTime, IntPtr pItemName, IntPtr pItemFullyQualifiedReference, int ItemTypeEnumSet, int ItemTypeEnumId, IntPtr pItemDescription, int ItemCategoryEnumSet, int ItemCategoryEnumId, IntPtr pGraphicFullyQualifiedReference, int Priority, bool AcknowledgeRequired, bool SendCommandNotification, IntPtr pSendCommandReference, IntPtr pSendCommandIdentifier, int CurrentStatusEnumSet, int CurrentStatusEnumId, int PreviousStatusEnumSet, int PreviousStatusEnumId, int ValueEnumSet, int ValueEnumId, IntPtr pValueString, int UnitsEnumSet, int UnitsEnumId, IntPtr pMessage, IntPtr pGraphicAliasString);

    public delegate void pPersistAudits();

    public delegate void pPersistEvents();

    /// <summary>
    /// Returns the value it reads directly as a string, unlike the write and delete callbacks,
    /// which report only success as a bool.
    /// </summary>
    public delegate string pReadRegistry(IntPtr path, IntPtr key, int registryKey);

    public delegate void pTransSamplesFunction(IntPtr pItemReference);

    public delegate bool pWindowsFirewallSetRule(IntPtr name, IntPtr description, int profile, int protocol, IntPtr portNumber);

    public delegate bool pWriteRegistry(IntPtr path, IntPtr value, IntPtr key, int registryKey);
}
