''' <summary>
''' State of a command the controller runs (the CommandState of a command status answer).
''' </summary>
Public Enum CCTCOMMANDSTATE
    CommandUnknown = 0
    CommandQueued = 1
    CommandExecuting = 2
    CommandWaiting = 3
    CommandReRouting = 4
    CommandPressurizingTrunk = 5
    CommandPressurizingDevice = 6
    CommandCompleted = 7
    CommandFailed = 8
    CommandCancelled = 9
    CommandTimedOut = 10
    CommandCancelPending = 11
End Enum

Partial Public Class DataSet_Info
    Public Enum CommandStateEnum
        CommandUnknown = CCTCOMMANDSTATE.CommandUnknown
        CommandQueued = CCTCOMMANDSTATE.CommandQueued
        CommandExecuting = CCTCOMMANDSTATE.CommandExecuting
        CommandWaiting = CCTCOMMANDSTATE.CommandWaiting
        CommandReRouting = CCTCOMMANDSTATE.CommandReRouting
        CommandPressurizingTrunk = CCTCOMMANDSTATE.CommandPressurizingTrunk
        CommandPressurizingDevice = CCTCOMMANDSTATE.CommandPressurizingDevice
        CommandCompleted = CCTCOMMANDSTATE.CommandCompleted
        CommandFailed = CCTCOMMANDSTATE.CommandFailed
        CommandCancelled = CCTCOMMANDSTATE.CommandCancelled
        CommandTimedOut = CCTCOMMANDSTATE.CommandTimedOut
        CommandCancelPending = CCTCOMMANDSTATE.CommandCancelPending
    End Enum
End Class

''' <summary>
''' Flags of kernel32 SetThreadExecutionState.
''' </summary>
<Flags>
Public Enum EXECUTION_STATE As UInteger
    ES_SYSTEM_REQUIRED = &H1UI
    ES_DISPLAY_REQUIRED = &H2UI
    ES_AWAYMODE_REQUIRED = &H40UI
    ES_CONTINUOUS = &H80000000UI
End Enum

''' <summary>
''' ProcessStatus of a device row while an action runs: planned rows wait in the queue (3), the row
''' being worked on is 4, a finished row 5 (failed rows -99).
''' </summary>
Public Enum ProcessStatus
    InQueue = 3
    Downloading = 4
End Enum

''' <summary>
''' ProcessStatus of a model group: 1 once its devices are planned, 2 while they are downloaded.
''' </summary>
Public Enum SelectedGroupStatus As Short
    Downloading = 2
End Enum

''' <summary>
''' Status_ID of a view column: error (0) until the column has been read or written.
''' </summary>
Public Enum eStatusType
    [error] = 0
End Enum

''' <summary>
''' TransferType of a device (0: application and parameters download).
''' </summary>
Public Enum EnuTransferAPLAndGPL As Byte
    Download = 0
End Enum

''' <summary>
''' TransferType of a device (1: data files only).
''' </summary>
Public Enum EnuTransferType As Byte
    TransferData = 1
End Enum

''' <summary>
''' p_ProcessStep while no process runs: an import then is a manual one.
''' </summary>
Public Enum ProcessSteps
    ManualImport = 0
End Enum

''' <summary>
''' Final command states of a download manager transfer (the CommandState of the status reply).
''' </summary>
Public Enum DownloadMgrResultCode
    Successful = CCTCOMMANDSTATE.CommandCompleted
    UnkownError = CCTCOMMANDSTATE.CommandFailed
    Aborted = CCTCOMMANDSTATE.CommandCancelled
    NoValueSuccessful = CCTCOMMANDSTATE.CommandTimedOut
End Enum

''' <summary>
''' Answer of the licence service for a feature (1: licensed, as 016's LicensedStatus).
''' </summary>
Public Enum EnuLicenseStatus
    Unlicensed = 0
    Licensed = Evvedor.Common.Dto.Services.DataContracts.LicensedStatus.Licensed
End Enum

''' <summary>
''' A tool mode beyond EnuToolMode: every row stays selectable while the list is being cleared.
''' </summary>
Public Enum eToolMode As Byte
    ClearDeviceList = 4
End Enum

''' <summary>
''' Return code of a Garvevex request (0: success).
''' </summary>
Public Enum EnuJALBERIOReturnCodes
    Success = 0
End Enum

''' <summary>
''' The structure a STRUCT column holds, by its property id.
''' </summary>
Public Enum APSStructEnums
    PeerReference = mCAF_XML.CAFObj_PropertyIDs.PeerReference
End Enum

''' <summary>
''' How a download is carried: directly by the tool (legacy) or in the background.
''' </summary>
Public Enum TransferMethod As Byte
    Indirect = ModMain.EnuDownloadTransferMethod.BackGroundTransfer
    Direct = ModMain.EnuDownloadTransferMethod.LegacyTransfer
End Enum

Namespace ComTypes
    ''' <summary>
    ''' The wizard step where the action buttons are offered.
    ''' </summary>
    Public Enum enuSteps
        actionStep = 2
    End Enum
End Namespace

''' <summary>
''' CAF classes of the blocks whose option property a CSV sets.
''' </summary>
Public Enum EnuClassID
    ANALOG_INPUT_REAL = mCAF_XML.CAFObj_ClassIDs.Input_Float_Block
    ANALOG_OUTPUT_REAL = mCAF_XML.CAFObj_ClassIDs.Output_Float_Block
    ANALOG_VALUE_ENUM = mCAF_XML.CAFObj_ClassIDs.Input_Enumeration_Block
    ANALOG_VALUE_REAL = mCAF_XML.CAFObj_ClassIDs.Output_Enumeration_Block
    BINARY_INPUT = mCAF_XML.CAFObj_ClassIDs.Input_Boolean_Block
    BINARY_OUTPUT = mCAF_XML.CAFObj_ClassIDs.Output_Boolean_Block
End Enum

''' <summary>
''' CAF properties a CSV sets. The composite ones (struct, array, listof) have no id in the CAF
''' property list; their negative values match no property, so they take the simple path.
''' </summary>
Public Enum EnuPropertyID
    MULTI_STATE_INPUT_OPTION = mCAF_XML.CAFObj_PropertyIDs.DefaultValue
    MULTI_STATE_INPUT_ENUMERATION = mCAF_XML.CAFObj_PropertyIDs.StatesText
    CSV_CAF_CONFIG_FILE_ASSOCIATIONS = -2
    WEIGHT_IN_STAGE_GROUP = -3
    VALUE_IN_STAGE_GROUP = -4
    LIMITS_IN_CUSTOM_LIMITS_GROUP = -5
End Enum

''' <summary>
''' Attributes of a controller object in its CAF: BACnet ids where BACnet has them (object
''' identifier, name, model, the network port's IP address, mask, gateway and DHCP), 011's for the
''' versions, and the controller number as 054 reads it.
''' </summary>
Public Enum ClassAttr As UShort
    MODEL_NAME_ATTR = 70
    OBJECT_IDENTIFIER_ATTR = 75
    USER_NAME_ATTR = 77
    IP_ADDRESS_ATTR = 400
    IP_ROUTER_ADDRESS_ATTR = 401
    DHCP_ENABLED_ATTR = 402
    IP_MASK_ATTR = 411
    CONTROLLER_NUMBER_ATTR = 6056
    ACS_VERSION_ATTR = SolreTra.Tools.Garvevex.Constants.AttributeSet.AcsVersion
    DMCS_VERSION_ATTR = SolreTra.Tools.Garvevex.Constants.AttributeSet.DmcsVersion
End Enum

''' <summary>
''' Values of the CAF SystemType property (3900).
''' </summary>
Public Module mCCTMuPSubstrings
    Public Enum MuPSubstrings
        CAF_Declarations_SystemType_MonitorOnly = 1
    End Enum
End Module
