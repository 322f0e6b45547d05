Friend Module ModPublicConst

#Region "Application specific constants"

    Friend Const APP_NAME As String = "APLT"
    Friend Const APP_DESCRIPTION As String = "Application Parameters Loading Tool"
    Friend Const APP_GUID As String = "0550BB5D-DF4F-4FC3-ACF8-434144D47042"
    Friend ReadOnly APP_DATA_FOLDER As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SolreTra", "APLT", "ProgramData")
    Friend ReadOnly CONFIGURATION_FILE As String = IO.Path.Combine(APP_DATA_FOLDER, "ApplicationConfiguration.properties")
    Friend ReadOnly APP_REFDATA_FILE As String = IO.Path.Combine(APP_DATA_FOLDER, "RefData.xml")
    Friend ReadOnly DICTIONARY_FILENAME As String = IO.Path.Combine(APP_DATA_FOLDER, "MSEADictionary", "MSEADictionary_en_US.xml")
    Friend Const ALSO_CHECK_CCT_LICENSE As Boolean = False

#Region "Startup form constants"

    Friend Const INIT_HOST_NAME As String = "Enter Host Name or IP Address"
    Friend Const INIT_BAUD_RATE_INDEX As Integer = 2 '9600bps is 2nd element inside combo
    Friend Const INIT_BT_COM_PORT As Integer = 0
    Friend Const INIT_PAN_OFFSET As Integer = 0

#End Region

#End Region

#Region "Public variables and constants"

#Region "Application startup timeline"

    ''' <summary>
    ''' Timeline of mandatory app startup steps
    ''' </summary>
    ''' <remarks>
    ''' Do not add a const for a step if it is a single one: it makes no sense
    ''' </remarks>
    Friend Const STEP_INIT_LOAD_DLLS As Integer = 0
    Friend Const STEP_START_CONNECTION As Integer = 1
    Friend Const STEP_VALIDATE_DEVICE_INFO As Integer = 2
    Friend Const STEP_START_TOOLACTION As Integer = 3
#End Region
#Region "Starting Physical Connection process timeline"
    Friend Const PROC_STEP_INITIALIZATION As Integer = 0
    Friend Const PROC_STEP_START_CONNECTION As Integer = 1
    Friend Const PROC_STEP_CONNECTED As Integer = 2
    Friend Const PROC_STEP_START_DISCOVERY As Integer = 3
    Friend Const PROC_STEP_COMPLETED_DISCOVERY As Integer = 4
    Friend Const PROC_STEP_START_VALIDATION As Integer = 5
    Friend Const PROC_STEP_COMPLETED_VALIDATION As Integer = 6
    ''' <summary>
    ''' Values 7 and 8 are not assigned, and the disconnection steps are numbered above the
    ''' validation steps.
    ''' </summary>
    Friend Const PROC_STEP_START_DISCONNECTION As Integer = 9
    Friend Const PROC_STEP_COMPLETE_DISCONNECTION As Integer = 10
#End Region
#End Region

#Region "Miscellaneous constants"

    Friend Const ALPHA_BETA_LABEL As String = ""

    Friend Const JALBERIO_FOLDER_NAME As String = "SolreTra"
    Friend Const TEMPLATES_FOLDER_NAME As String = "Templates"

    'TreeView icons
    Friend Const HIERACHY_TV_ROOT_KEY As String = "Class_yellow_16x"
    Friend Const HIERACHY_TV_FOLDER_OPEN_KEY As String = "FolderOpen_16x"
    Friend Const HIERACHY_TV_FOLDER_KEY As String = "Folder_16x"
    Friend Const HIERACHY_TV_NODE_KEY As String = "Text_16x"
    Friend Const PROFILE_TV_ROOT_KEY As String = "User_16x"

    'Registry key and value
    Friend Const SW_JC_APLT_REGKEY As String = "Software\SolreTra\APLT"
    Friend Const SHOWN_RELEASE_HISTORY_REGKEYVALUE As String = "ShownReleaseHistory"

    'Validation procedure steps
    Friend Const MIN_STEP_NUMBER As Integer = 0
    Friend Const MAX_STEP_NUMBER As Integer = 4

    'DGV's default visuals
    Friend Const DGV_ROWHEADER_WIDTH_NORMAL As Integer = 25
    Friend Const DGV_ROWHEADER_WIDTH_ERROR As Integer = 50
    Friend Const DFLT_MAXLENGTH_CUSTOM_COL As Integer = 30

    'Devices discovering whitelist and blacklist constants
    Friend Const DEVICE_WHITELIST_PREFIX As String = "|MS-|M4-|FX-|F4-|C4-|JC-|LC-|"
    ''' <summary>
    ''' This list is narrower than the normal whitelist because FX- and C4- are left out.
    ''' </summary>
    Friend Const DEVICE_WHITELIST_PREFIX_WHEN_PASSTHRU As String = "|MS-|M4-|JC-|LC-|F4-|"
    ''' <summary>
    ''' Every entry begins with a whitelisted prefix, so these are narrower exceptions within the
    ''' whitelist.
    ''' </summary>
    Friend Const DEVICE_BLACKLIST_PREFIX As String = "|MS-SNC|M4-SNC|F4-SNC|"
    Friend Const DEVICE_BLACKLIST_MODELNAME As String = "|MS_INVALID_PRODUCT_ID|LC-ATC1100-0|LC-ATC1500-0|LC-VAC1000-0|LC-VAC3000-0|PK-OEM1800-0|PK-OEM3200-0|"

    'Error Message when a datagridview cell is being referred as object
    Friend Const ERR_INVALID_OBJECT As String = "<Invalid Obj>"

    'Default values for MAP MST
    Friend Const MAP_DEFAULT_IP As String = "192.168.142.1"
    ''' <summary>
    ''' &amp;HBAC0 is 47808 in decimal.
    ''' </summary>
    Friend Const MAP_DEFAULT_UDP_PORT As Integer = &HBAC0
    Friend Const MAP_DEFAULT_NETWORK_NUMBER As Integer = 65001

    Friend Const MAX_NUMB_SEC_CHK_DOWNLOAD_ACTIONS As Integer = 60
    Friend Const NOTHING_TO_DOWNLOAD_MSG As String = "NOTHING TO DONWLOAD"

    'Colors of DataGridView
    'Only the eligible to be switched off, enabled and used to margin-out non reference
    Friend COLOR_DGV_CELL_DISABLED As Color = Color.FromArgb(224, 224, 224)

    Friend GRID_BACKGROUNDCOLOR As Color = SystemColors.ControlLightLight 'White
    Friend COLOR_LIGHTLIGHTGREY As Color = Color.FromArgb(240, 240, 240)

    Friend Const NULL_DATE As DateTime = #1/1/1901#
    Friend Const COMPUTERNAME_MAX_LENGTH As Integer = 63

    Friend Const CONTROLLERNUMBER_MIN_VALUE As UInteger = 0
    ''' <summary>
    ''' This range matches that of a 16-bit unsigned value, although it is held in UInteger.
    ''' </summary>
    Friend Const CONTROLLERNUMBER_MAX_VALUE As UInteger = 65535

    Friend Const INSTANCENUMBER_MIN_VALUE As ULong = &H0UL
    ''' <summary>
    ''' &amp;H3FFFFF is 4194303 in decimal. With the minimum of 0, this bounds instance numbers held
    ''' as ULong.
    ''' </summary>
    Friend Const INSTANCENUMBER_MAX_VALUE As ULong = &H3FFFFFUL

    Friend Const MACADDRESS_MIN_VALUE As Byte = 4
    Friend Const MACADDRESS_MAX_VALUE As Byte = 255

#End Region

End Module
