' Holds the application's preferences in memory and persists them to an XML file whose APLT root
' has a Preferences element with one child element per setting. Each property starts from a
' matching DFLT_ constant, and ResetToDefaults puts those values back, also centring a 1000 by 600
' window on the primary screen. Save writes every property as text in a fixed order, and Load
' reads them back, clamping some numbers and falling back when an element is missing or
' unreadable. Before reading, Load makes sure a per-user file exists by copying an all-users copy,
' which is itself seeded from the application path; the locations come from the ClsGlobalInfo
' passed to the constructor. Integer results are 0 on success and -999 after an exception reported
' through ErrHnd; Save, Load and AddXmlSettingsElement start from -99, which is kept when they
' stop early.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Xml

''' <summary>
''' Values live only in memory until Save is called, and Load overwrites every property it reads,
''' including string properties that become empty when their element is absent.
''' </summary>
Public Class ClsInitSettings

#Region "Constant Values"
  'Defaults
  Friend Const DFLT_UDP_PORT As Integer = 47808
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Friend Const DFLT_NETWORK_INTERFACE_IP As String = "0.0.0.0"
#Enable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Friend Const DFLT_IMPORT_FOLDER_PATH As String = ""
  Friend Const DFLT_EXPORT_FOLDER_PATH As String = ""
  Friend Const DFLT_UPLOAD_FOLDER_PATH As String = ""
  Friend Const DFLT_DISCOVER_AFTER_CONNECTED As Boolean = False
  ''' <summary>
  ''' Load replaces an out-of-range stored value with 2, not with this default of 3.
  ''' </summary>
  Friend Const DFLT_MAX_NUMB_PARALLEL_DOWNLOAD As UShort = 3

  Friend Const DFLT_COMUNICATION_METHOD As Byte = 1
  Friend Const DFLT_NETWORK_INTERFACE_INDEX As Integer = 0
  Friend Const DFLT_DIRECT_ETHERNET_UDP_PORT As Integer = 47808
  Friend Const DFLT_NXE_PASSTHRU_HOST_INDEX As Integer = 0
  Friend Const DFLT_NXE_PASSTHRU_USER_NAME As String = "garvevexsysagent"
  Friend Const DFLT_BACNET_ROUTER_IP As String = "0.0.0.0"
  Friend Const DFLT_BACNET_ROUTER_UDP_PORT As Integer = 47808
  Friend Const DFLT_BACNET_ROUTER_NET_NUMBER As Integer = 65001
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Friend Const DFLT_ACT_AFT_TRASNF_COL_SHOW As Boolean = False
#Enable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  ''' <summary>
  ''' This True default holds only for a new instance or after ResetToDefaults; a file without the
  ''' element loads as False.
  ''' </summary>
  Friend Const DFLT_ACT_AFT_TRASNF_COL_DEFVAL As Boolean = True
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Friend Const DFLT_ENA_LOG_WHEN_ACT_SHOW As Boolean = False
#Enable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Friend Const DFLT_ENA_LOG_WHEN_ACT_DEFVAL As Boolean = False
  Friend Const DFLT_ENABLE_MULTICAST_DOWNLOAD As Boolean = False
  Friend Const DFLT_INCLUDE_FIRMWARE As Integer = 1
  Friend Const DFLT_TRANSFER_PREFERENCE As Integer = 1
  ''' <summary>
  ''' Like the other Boolean settings, Load turns a missing DeleteTmpCafFiles element into False,
  ''' because only the exact text TRUE reads as true.
  ''' </summary>
  Friend Const DFLT_DELETE_TMP_CAF_FILES As Boolean = True
  Friend Const DFLT_MAX_NUMB_OF_ATTEMPTS As UShort = 3

  'XML
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  ''' <summary>
  ''' Name of the document element; Save writes it and Load's XPath expressions start from it, so
  ''' renaming it makes existing files fail the root check in Load, which then deletes and rebuilds
  ''' them.
  ''' </summary>
  Private Const ROOT_XML As String = "APLT"
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  ''' <summary>
  ''' Element names inside Preferences; Save and Load use the same constant for each setting, so
  ''' renaming one loses that stored value on the next Load.
  ''' </summary>
  Private Const UDP_PORT As String = "UDPPort"
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Private Const NETWORK_INTERFACE_IP As String = "NetworkInterfaceIP"
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Private Const IMPORT_FOLDER_PATH As String = "ImportFolderPath"
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Private Const EXPORT_FOLDER_PATH As String = "ExportFolderPath"
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Private Const UPLOAD_FOLDER_PATH As String = "UploadFolderPath"
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Private Const DISCOVER_AFTER_CONNECTED As String = "DiscoverAfterConnected"
#Disable Warning IDE0051 ' Rimuovi dichiarazioni membro private inutilizzate
  Private Const MAX_NUMB_PARALLEL_DOWNLOAD As String = "MaxNumbParallelDownload"
  ''' <summary>
  ''' The Last_ keys store the window geometry and the connection choices last used, under the same
  ''' Preferences element as the other settings.
  ''' </summary>
  Private Const LAST_WINDOWSTATE_KEY As String = "Last_WindowState"
  Private Const LAST_WINDOWLOCATIONX_KEY As String = "Last_WindowLocationX"
  Private Const LAST_WINDOWLOCATIONY_KEY As String = "Last_WindowLocationY"
  Private Const LAST_WINDOWWIDTH_KEY As String = "Last_WindowWidth"
  Private Const LAST_WINDOWHEIGHT_KEY As String = "Last_WindowHeight"
  Private Const LAST_COMUNICATION_METHOD As String = "Last_Comunication_Method"
  Private Const LAST_NETWORK_INTERFACE_INDEX As String = "Last_NetworkInterfaceIndex"
  Private Const LAST_DIRECT_ETHERNET_UDP_PORT As String = "Last_DirectEthernetUDPPort"
  Private Const LAST_NXE_PASSTHRU_HOST_INDEX As String = "Last_NxEPassthruHostIndex"
  Private Const LAST_NXE_PASSTHRU_USER_NAME As String = "Last_NxEPassthruUserName"
  Private Const LAST_BACNET_ROUTER_IP As String = "Last_BACnetRouterIP"
  Private Const LAST_BACNET_ROUTER_UDP_PORT As String = "Last_BACnetRouterUDPPort"
  Private Const LAST_BACNET_ROUTER_NET_NUMBER As String = "Last_BACnetRouterNetNumber"
  Private Const ACTIVATE_AFTER_TRANSFER_COL_SHOW As String = "ActivateAfterTranferColumnShow"
  Private Const ACTIVATE_AFTER_TRANSFER_COL_DEFVAL As String = "ActivateAfterTranferColumnDefValue"
  Private Const ENABLE_LOGIC_WHEN_ACTIV_COL_SHOW As String = "EnableLogicWhenActivatedColumnShow"
  Private Const ENABLE_LOGIC_WHEN_ACTIV_COL_DEFVAL As String = "EnableLogicWhenActivatedColumnDefValue"
  Private Const ENABLE_MULTICAST_DOWNLOAD As String = "EnableMulticastDownload"
  Private Const INCLUDE_FIRMWARE As String = "IncludeFirmware"
  Private Const TRANSFER_PREFERENCE As String = "TransferPreference"
  Private Const DELETE_TMP_CAF_FILES As String = "DeleteTmpCafFiles"
  Private Const MAX_NUMB_OF_ATTEMPTS As String = "MaxNumberOfAttempts"

#End Region

#Region "Variable declarations"
  ''' <summary>
  ''' Set by the constructor; every path helper reads through it, so if it is Nothing the resulting
  ''' exception is caught and those helpers return String.Empty.
  ''' </summary>
  Private mobjGlobalInfo As ClsGlobalInfo = Nothing
#End Region

#Region "Properties"
  ''' <summary>
  ''' Set to True only at the end of a Load that parsed every setting; ResetToDefaults clears it,
  ''' and a Load that fails or finds no file leaves it as it was.
  ''' </summary>
  Friend Property Loaded As Boolean = False
  Friend Property UDPPort As Integer = DFLT_UDP_PORT
  Friend Property NetworkInterface_IP As String = DFLT_NETWORK_INTERFACE_IP
  Friend Property ImportFolderPath As String = DFLT_IMPORT_FOLDER_PATH
  Friend Property ExportFolderPath As String = DFLT_EXPORT_FOLDER_PATH
  Friend Property UploadFolderPath As String = DFLT_UPLOAD_FOLDER_PATH
  Friend Property DiscoverAfterConnected As Boolean = DFLT_DISCOVER_AFTER_CONNECTED
  Friend Property MaxNumbParallelDownload As UShort = DFLT_MAX_NUMB_PARALLEL_DOWNLOAD

  ''' <summary>
  ''' The four geometry values below have no initializer and stay 0 until ResetToDefaults or Load
  ''' assigns them.
  ''' </summary>
  Friend Property Last_WindowState As FormWindowState = FormWindowState.Normal
  Friend Property Last_WindowLocationX As Integer
  Friend Property Last_WindowLocationY As Integer
  Friend Property Last_WindowWidth As Integer
  Friend Property Last_WindowHeight As Integer
  Friend Property Last_ComunicationMethod As Byte = DFLT_COMUNICATION_METHOD
  Friend Property Last_NetworkInterfaceIndex As Integer = DFLT_NETWORK_INTERFACE_INDEX
  Friend Property Last_DirectEthernetUDPPort As Integer = DFLT_DIRECT_ETHERNET_UDP_PORT
  Friend Property Last_NxEPassthruHostIndex As Integer = DFLT_NXE_PASSTHRU_HOST_INDEX
  Friend Property Last_NxEPassthruUserName As String = DFLT_NXE_PASSTHRU_USER_NAME
  Friend Property Last_BACnetRouterIP As String = DFLT_BACNET_ROUTER_IP
  Friend Property Last_BACnetRouterUDPPort As Integer = DFLT_BACNET_ROUTER_UDP_PORT
  Friend Property Last_BACnetRouterNetNumber As Integer = DFLT_BACNET_ROUTER_NET_NUMBER
  Friend Property ActivateAfterTransferColumnShow As Boolean = DFLT_ACT_AFT_TRASNF_COL_SHOW
  Friend Property ActivateAfterTransferColumnDefault As Boolean = DFLT_ACT_AFT_TRASNF_COL_DEFVAL
  Friend Property EnableLogicWhenActivatedColumnShow As Boolean = DFLT_ENA_LOG_WHEN_ACT_SHOW
  Friend Property EnableLogicWhenActivatedColumnDefault As Boolean = DFLT_ENA_LOG_WHEN_ACT_DEFVAL
  Friend Property EnableMulticastDownload As Boolean = DFLT_ENABLE_MULTICAST_DOWNLOAD
  Friend Property IncludeFirmware As Integer = DFLT_INCLUDE_FIRMWARE
  Friend Property TransferPreference As Integer = DFLT_TRANSFER_PREFERENCE
  Friend Property DeleteTmpCafFiles As Boolean = DFLT_DELETE_TMP_CAF_FILES
  Friend Property MaxNumberOfAttempts As UShort = DFLT_MAX_NUMB_OF_ATTEMPTS
#End Region

#Region "Constructors (New and Finalize)"
  '-- Constructor -----------------------------------------------------------
  '--------------------------------------------------------------------------
  Friend Sub New(ByRef globalInfo As ClsGlobalInfo)
    ' Only the reference is stored; no file is read here, so the properties keep their initial
    ' values until Load or ResetToDefaults runs.
    Try
      Me.mobjGlobalInfo = globalInfo
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try
  End Sub
#End Region

#Region "Subs"
  ''' <summary>
  ''' Works only in memory: nothing is written to disk, so Save must follow for the reset to
  ''' persist, and Loaded becomes False.
  ''' </summary>
  Friend Function ResetToDefaults() As Integer
    Dim functionReturnValue As Integer

    Try
      Me.Loaded = False
      Me.UDPPort = DFLT_UDP_PORT
      Me.NetworkInterface_IP = DFLT_NETWORK_INTERFACE_IP
      Me.ImportFolderPath = DFLT_IMPORT_FOLDER_PATH
      Me.ExportFolderPath = DFLT_EXPORT_FOLDER_PATH
      Me.UploadFolderPath = DFLT_UPLOAD_FOLDER_PATH
      Me.DiscoverAfterConnected = DFLT_DISCOVER_AFTER_CONNECTED
      Me.MaxNumbParallelDownload = DFLT_MAX_NUMB_PARALLEL_DOWNLOAD

      Me.Last_WindowState = System.Windows.Forms.FormWindowState.Normal
      ' The reset window size is fixed here rather than taken from a DFLT_ constant, and it sits
      ' above the 750 by 350 minimum that Load enforces.
      Me.Last_WindowWidth = 1000
      Me.Last_WindowHeight = 600
      ' Centres the window on the primary screen: on 1920 by 1080, X = (1920 - 1000) / 2 = 460 and
      ' Y = (1080 - 600) / 2 = 240. CInt rounds halves to even, so a width of 1365 gives 182.5 and
      ' then 182, and a screen narrower than 1000 gives a negative X.
      Me.Last_WindowLocationX = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Last_WindowWidth) / 2)
      Me.Last_WindowLocationY = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Last_WindowHeight) / 2)
      Me.Last_ComunicationMethod = DFLT_COMUNICATION_METHOD
      Me.Last_NetworkInterfaceIndex = DFLT_NETWORK_INTERFACE_INDEX
      Me.Last_DirectEthernetUDPPort = DFLT_DIRECT_ETHERNET_UDP_PORT
      Me.Last_NxEPassthruHostIndex = DFLT_NXE_PASSTHRU_HOST_INDEX
      Me.Last_NxEPassthruUserName = DFLT_NXE_PASSTHRU_USER_NAME
      Me.Last_BACnetRouterIP = DFLT_BACNET_ROUTER_IP
      Me.Last_BACnetRouterUDPPort = DFLT_BACNET_ROUTER_UDP_PORT
      Me.Last_BACnetRouterNetNumber = DFLT_BACNET_ROUTER_NET_NUMBER
      Me.ActivateAfterTransferColumnShow = DFLT_ACT_AFT_TRASNF_COL_SHOW
      Me.ActivateAfterTransferColumnDefault = DFLT_ACT_AFT_TRASNF_COL_DEFVAL
      Me.EnableLogicWhenActivatedColumnShow = DFLT_ENA_LOG_WHEN_ACT_SHOW
      Me.EnableLogicWhenActivatedColumnDefault = DFLT_ENA_LOG_WHEN_ACT_DEFVAL
      Me.EnableMulticastDownload = DFLT_ENABLE_MULTICAST_DOWNLOAD
      Me.IncludeFirmware = DFLT_INCLUDE_FIRMWARE
      Me.TransferPreference = DFLT_TRANSFER_PREFERENCE
      Me.DeleteTmpCafFiles = DFLT_DELETE_TMP_CAF_FILES
      Me.MaxNumberOfAttempts = DFLT_MAX_NUMB_OF_ATTEMPTS

      functionReturnValue = 0
    Catch ex As Exception
      functionReturnValue = -999
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return functionReturnValue
  End Function

  ''' <summary>
  ''' Each path getter asks ClsGlobalInfo again on every call, so it reflects any later change
  ''' there.
  ''' </summary>
  Friend Function GetCurrentUsersAppFolder() As String
    Dim functionReturnValue As String

    Try
      functionReturnValue = mobjGlobalInfo.CurrentUsersAppPath
    Catch ex As Exception
      functionReturnValue = String.Empty
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return functionReturnValue
  End Function

  Friend Function GetAllUsersAppFolder() As String
    Dim functionReturnValue As String

    Try
      functionReturnValue = mobjGlobalInfo.AllUsersAppPath
    Catch ex As Exception
      functionReturnValue = String.Empty
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return functionReturnValue
  End Function

  ''' <summary>
  ''' Load tries the CurrentUserAppPath, AllUsersAppFolder and ApplicationPath names in that order,
  ''' while Save uses the current-user name when it is given none.
  ''' </summary>
  Friend Function GetXmlFilename(Optional ByVal pathType As EnuPathType = EnuPathType.CurrentUserAppPath) As String
    Dim functionReturnValue As String

    Try
      functionReturnValue = mobjGlobalInfo.IniXMLFilename(pathType)
    Catch ex As Exception
      functionReturnValue = String.Empty
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return functionReturnValue
  End Function

  Friend Function GetTemplatePath() As String
    Dim functionReturnValue As String

    Try
      functionReturnValue = mobjGlobalInfo.TemplatePath
    Catch ex As Exception
      functionReturnValue = String.Empty
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return functionReturnValue
  End Function

  Friend Function GetTempFilenamePath() As String
    Dim functionReturnValue As String

    Try
      ' Appends \Temp to the current-user path, so C:\Data becomes C:\Data\Temp; the folder itself
      ' is not created here.
      functionReturnValue = mobjGlobalInfo.CurrentUsersAppPath & "\Temp"
    Catch ex As Exception
      functionReturnValue = String.Empty
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return functionReturnValue
  End Function

  ''' <summary>
  ''' Builds a new document from the properties instead of editing the existing file, so any element
  ''' not written below is dropped on the next save.
  ''' </summary>
  Friend Function Save(Optional ByVal filename As String = "") As Integer
    Dim functionReturnValue As Integer = -99
    Dim retValue As Integer
    Dim xmlDoc As XmlDocument
    Dim xmlPreferences As XmlElement
    Dim xmlRoot As XmlElement

    Try
      ' An empty or Nothing name means the per-user file, the same first choice that Load makes.
      If String.IsNullOrEmpty(filename) Then filename = GetXmlFilename(EnuPathType.CurrentUserAppPath)

      xmlDoc = New XmlDocument
      If xmlDoc IsNot Nothing Then
        ' With no resolver, the document does not fetch external resources such as referenced
        ' DTDs.
        xmlDoc.XmlResolver = Nothing
        xmlRoot = xmlDoc.CreateElement(ROOT_XML)
        If xmlRoot IsNot Nothing Then
          xmlPreferences = Nothing
          If xmlRoot.HasChildNodes Then
            xmlPreferences = CType(xmlDoc.SelectSingleNode("/" & ROOT_XML & "/Preferences"), XmlElement)
            If xmlPreferences IsNot Nothing Then
              xmlRoot.RemoveChild(xmlPreferences)
              xmlPreferences = Nothing
            End If
          End If
          If xmlPreferences Is Nothing Then
            xmlPreferences = xmlDoc.CreateElement("Preferences")
          End If
          If xmlPreferences IsNot Nothing Then
            ' retValue gates the chain: each AddXmlSettingsElement runs only while every earlier
            ' call returned 0, so the first failure skips all later settings.
            retValue = 0

            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, UDP_PORT,
                                                                  Me.UDPPort.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, NETWORK_INTERFACE_IP,
                                                                  Me.NetworkInterface_IP)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, IMPORT_FOLDER_PATH,
                                                                  Me.ImportFolderPath)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, EXPORT_FOLDER_PATH,
                                                                  Me.ExportFolderPath)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, UPLOAD_FOLDER_PATH,
                                                                  Me.UploadFolderPath)
            ' Booleans are written as the literal text TRUE or FALSE because Load treats only the
            ' exact text TRUE as true.
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, DISCOVER_AFTER_CONNECTED,
                                                                  If(Me.DiscoverAfterConnected, "TRUE", "FALSE").ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, MAX_NUMB_PARALLEL_DOWNLOAD,
                                                                  Me.MaxNumbParallelDownload.ToString)

            ' FormWindowState.ToString writes the member name, such as Maximized, which Load
            ' compares against the same three names.
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_WINDOWSTATE_KEY,
                                                                  Me.Last_WindowState.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_WINDOWLOCATIONX_KEY,
                                                                  Me.Last_WindowLocationX.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_WINDOWLOCATIONY_KEY,
                                                                  Me.Last_WindowLocationY.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_WINDOWWIDTH_KEY,
                                                                  Me.Last_WindowWidth.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_WINDOWHEIGHT_KEY,
                                                                  Me.Last_WindowHeight.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_COMUNICATION_METHOD,
                                                                  Me.Last_ComunicationMethod.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_NETWORK_INTERFACE_INDEX,
                                                                  Me.Last_NetworkInterfaceIndex.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_DIRECT_ETHERNET_UDP_PORT,
                                                                  Me.Last_DirectEthernetUDPPort.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_NXE_PASSTHRU_HOST_INDEX,
                                                                  Me.Last_NxEPassthruHostIndex.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_NXE_PASSTHRU_USER_NAME,
                                                                  Me.Last_NxEPassthruUserName)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_BACNET_ROUTER_IP,
                                                                  Me.Last_BACnetRouterIP)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_BACNET_ROUTER_UDP_PORT,
                                                                  Me.Last_BACnetRouterUDPPort.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, LAST_BACNET_ROUTER_NET_NUMBER,
                                                                  Me.Last_BACnetRouterNetNumber.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, ACTIVATE_AFTER_TRANSFER_COL_SHOW,
                                                                  If(Me.ActivateAfterTransferColumnShow, "TRUE", "FALSE").ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, ACTIVATE_AFTER_TRANSFER_COL_DEFVAL,
                                                                  If(Me.ActivateAfterTransferColumnDefault, "TRUE", "FALSE").ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, ENABLE_LOGIC_WHEN_ACTIV_COL_SHOW,
                                                                  If(Me.EnableLogicWhenActivatedColumnShow, "TRUE", "FALSE").ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, ENABLE_LOGIC_WHEN_ACTIV_COL_DEFVAL,
                                                                  If(Me.EnableLogicWhenActivatedColumnDefault, "TRUE", "FALSE").ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, ENABLE_MULTICAST_DOWNLOAD,
                                                                  If(Me.EnableMulticastDownload, "TRUE", "FALSE").ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, INCLUDE_FIRMWARE,
                                                                  Me.IncludeFirmware.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, TRANSFER_PREFERENCE,
                                                                  Me.TransferPreference.ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, DELETE_TMP_CAF_FILES,
                                                                  If(Me.DeleteTmpCafFiles, "TRUE", "FALSE").ToString)
            If retValue = 0 Then retValue = AddXmlSettingsElement(xmlDoc, xmlPreferences, MAX_NUMB_OF_ATTEMPTS,
                                                                  Me.MaxNumberOfAttempts.ToString)

            ' On a failed element the Try block is left before the file is touched, so the
            ' existing file stays and the result stays -99.
            If retValue <> 0 Then Exit Try

            xmlRoot.AppendChild(xmlPreferences)
            xmlPreferences = Nothing
          End If

          ' Preferences is attached to the root first and the root to the document here, so the
          ' file holds a single APLT element.
          xmlDoc.AppendChild(xmlRoot)
          xmlRoot = Nothing
        End If

        ' The old file is deleted before writing, so if xmlDoc.Save then throws, the per-user file
        ' is gone and the next Load falls back to the all-users copy.
        If File.Exists(filename) Then Kill(filename)

        xmlDoc.Save(filename)

        ' 0 is set only after xmlDoc.Save returns; an exception from Kill or xmlDoc.Save gives
        ' -999 instead.
        functionReturnValue = 0
      End If
    Catch ex As Exception
      functionReturnValue = -999
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return functionReturnValue
  End Function

  ''' <summary>
  ''' Returns 0 only when a document with child nodes was parsed and every setting was read, -99
  ''' when no file could be found or copied, and -999 on exceptions such as malformed XML.
  ''' isSecondAttempt controls the rebuild of a file that lacks the root.
  ''' </summary>
  Friend Function Load(Optional ByVal filename As String = "",
                       Optional ByVal isSecondAttempt As Boolean = False) As Integer
    Dim functionReturnValue As Integer = -99
    Dim filenameCopy As String
    Dim filenameOrig As String
    Dim xmlDoc As XmlDocument
    Dim xmlRootElement As XmlElement
    Dim xmlSettingsValue As String

    Try
      If String.IsNullOrEmpty(filename) Then filename = GetXmlFilename(EnuPathType.CurrentUserAppPath)

      ' Copy chain for a missing per-user file: the all-users copy is used, and if that is missing
      ' too it is first seeded from the application-path file. On a first run with only the
      ' application-path file, two copies happen: application path to all-users, then all-users to
      ' per-user.
      If Not File.Exists(filename) Then
        filenameCopy = GetXmlFilename(EnuPathType.AllUsersAppFolder)
        If Not File.Exists(filenameCopy) Then
          filenameOrig = GetXmlFilename(EnuPathType.ApplicationPath)
          If File.Exists(filenameOrig) Then FileCopy(filenameOrig, filenameCopy)
        End If

        If File.Exists(filenameCopy) Then FileCopy(filenameCopy, filename)
      End If

      ' If no copy could be made the method falls through with -99, leaving the properties and
      ' Loaded unchanged.
      If File.Exists(filename) Then
        xmlDoc = New XmlDocument
        If xmlDoc IsNot Nothing Then
          xmlDoc.XmlResolver = Nothing
          ' A malformed file throws here and ends in -999 without any property being changed.
          xmlDoc.Load(filename)
          If xmlDoc.HasChildNodes Then
            xmlRootElement = CType(xmlDoc.SelectSingleNode("/" & ROOT_XML), XmlElement)
            ' A file without the APLT root is deleted and Load is called again with
            ' isSecondAttempt True; that call copies the all-users file again, and if it also
            ' lacks the root it is deleted, the current property values are saved to this name,
            ' and a third call reads them back.
            If xmlRootElement Is Nothing Then
              Kill(filename)
              If isSecondAttempt Then Save(filename)
              Return Load(filename, True)
            End If

            ' The value is not range-checked after parsing, unlike the parallel-download and
            ' attempt counts below.
            Me.UDPPort = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, UDP_PORT), 0, 0)
            ' Strings are taken verbatim, so a missing element becomes an empty string rather than
            ' DFLT_NETWORK_INTERFACE_IP.
            Me.NetworkInterface_IP = GetXmlSettingsNodeInnerText(xmlDoc, NETWORK_INTERFACE_IP)
            Me.ImportFolderPath = GetXmlSettingsNodeInnerText(xmlDoc, IMPORT_FOLDER_PATH)
            Me.ExportFolderPath = GetXmlSettingsNodeInnerText(xmlDoc, EXPORT_FOLDER_PATH)
            Me.UploadFolderPath = GetXmlSettingsNodeInnerText(xmlDoc, UPLOAD_FOLDER_PATH)
            ' Only an exact TRUE gives True; true, 1 or a missing element all give False, whatever
            ' the DFLT_ constant says.
            Me.DiscoverAfterConnected = (GetXmlSettingsNodeInnerText(xmlDoc, DISCOVER_AFTER_CONNECTED) = "TRUE")
            Me.MaxNumbParallelDownload = GetUSht(GetXmlSettingsNodeInnerText(xmlDoc, MAX_NUMB_PARALLEL_DOWNLOAD), 0, 0)
            ' Keeps the value between 2 and 32: a stored 0 or 1 becomes 2, 33 becomes 2, and 8 is
            ' kept.
            If Me.MaxNumbParallelDownload <= 1 Or Me.MaxNumbParallelDownload > 32 Then Me.MaxNumbParallelDownload = 2

            xmlSettingsValue = GetXmlSettingsNodeInnerText(xmlDoc, LAST_WINDOWSTATE_KEY)
            ' Preset to Maximized, so empty text or any name other than the three exact member
            ' names (for example a lowercase maximized) leaves the window maximized.
            Me.Last_WindowState = FormWindowState.Maximized
            If xmlSettingsValue.Length > 0 Then
              Select Case xmlSettingsValue
                Case FormWindowState.Normal.ToString
                  Me.Last_WindowState = FormWindowState.Normal

                Case FormWindowState.Minimized.ToString
                  Me.Last_WindowState = FormWindowState.Minimized

                Case FormWindowState.Maximized.ToString
                  Me.Last_WindowState = FormWindowState.Maximized
              End Select
            End If
            ' The position is taken without checking it against any screen's bounds.
            Me.Last_WindowLocationX = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, LAST_WINDOWLOCATIONX_KEY), 0, 0)
            Me.Last_WindowLocationY = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, LAST_WINDOWLOCATIONY_KEY), 0, 0)
            Me.Last_WindowWidth = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, LAST_WINDOWWIDTH_KEY), 0, 0)
            ' Minimum size 750 by 350: a stored width of 600 becomes 750 while 1200 is kept, and a
            ' height of 200 becomes 350.
            If Me.Last_WindowWidth < 750 Then Me.Last_WindowWidth = 750
            Me.Last_WindowHeight = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, LAST_WINDOWHEIGHT_KEY), 0, 0)
            If Me.Last_WindowHeight < 350 Then Me.Last_WindowHeight = 350
            ' The connection reads below pass their DFLT_ constants to the parsers, whereas the
            ' earlier numeric reads pass 0.
            Me.Last_ComunicationMethod = GetByte(GetXmlSettingsNodeInnerText(xmlDoc, LAST_COMUNICATION_METHOD), DFLT_COMUNICATION_METHOD, DFLT_COMUNICATION_METHOD)
            Me.Last_NetworkInterfaceIndex = GetByte(GetXmlSettingsNodeInnerText(xmlDoc, LAST_NETWORK_INTERFACE_INDEX), DFLT_NETWORK_INTERFACE_INDEX, DFLT_NETWORK_INTERFACE_INDEX)
            Me.Last_DirectEthernetUDPPort = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, LAST_DIRECT_ETHERNET_UDP_PORT), DFLT_DIRECT_ETHERNET_UDP_PORT, DFLT_DIRECT_ETHERNET_UDP_PORT)
            Me.Last_NxEPassthruHostIndex = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, LAST_NXE_PASSTHRU_HOST_INDEX), DFLT_NXE_PASSTHRU_HOST_INDEX, DFLT_NXE_PASSTHRU_HOST_INDEX)
            ' User name and router IP are read verbatim, so a missing element gives an empty
            ' string rather than the DFLT_ value.
            Me.Last_NxEPassthruUserName = GetXmlSettingsNodeInnerText(xmlDoc, LAST_NXE_PASSTHRU_USER_NAME)
            Me.Last_BACnetRouterIP = GetXmlSettingsNodeInnerText(xmlDoc, LAST_BACNET_ROUTER_IP)
            Me.Last_BACnetRouterUDPPort = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, LAST_BACNET_ROUTER_UDP_PORT), DFLT_BACNET_ROUTER_UDP_PORT, DFLT_BACNET_ROUTER_UDP_PORT)
            Me.Last_BACnetRouterNetNumber = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, LAST_BACNET_ROUTER_NET_NUMBER), DFLT_BACNET_ROUTER_NET_NUMBER, DFLT_BACNET_ROUTER_NET_NUMBER)
            Me.ActivateAfterTransferColumnShow = (GetXmlSettingsNodeInnerText(xmlDoc, ACTIVATE_AFTER_TRANSFER_COL_SHOW) = "TRUE")
            Me.ActivateAfterTransferColumnDefault = (GetXmlSettingsNodeInnerText(xmlDoc, ACTIVATE_AFTER_TRANSFER_COL_DEFVAL) = "TRUE")
            Me.EnableLogicWhenActivatedColumnShow = (GetXmlSettingsNodeInnerText(xmlDoc, ENABLE_LOGIC_WHEN_ACTIV_COL_SHOW) = "TRUE")
            Me.EnableLogicWhenActivatedColumnDefault = (GetXmlSettingsNodeInnerText(xmlDoc, ENABLE_LOGIC_WHEN_ACTIV_COL_DEFVAL) = "TRUE")
            Me.EnableMulticastDownload = (GetXmlSettingsNodeInnerText(xmlDoc, ENABLE_MULTICAST_DOWNLOAD) = "TRUE")
            Me.IncludeFirmware = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, INCLUDE_FIRMWARE), DFLT_INCLUDE_FIRMWARE, DFLT_INCLUDE_FIRMWARE)
            Me.TransferPreference = GetInt(GetXmlSettingsNodeInnerText(xmlDoc, TRANSFER_PREFERENCE), DFLT_TRANSFER_PREFERENCE, DFLT_TRANSFER_PREFERENCE)
            Me.DeleteTmpCafFiles = (GetXmlSettingsNodeInnerText(xmlDoc, DELETE_TMP_CAF_FILES) = "TRUE")
            ' Keeps the attempt count between 1 and 10: 0 or 11 becomes DFLT_MAX_NUMB_OF_ATTEMPTS
            ' (3), while 5 is kept.
            Me.MaxNumberOfAttempts = GetUSht(GetXmlSettingsNodeInnerText(xmlDoc, MAX_NUMB_OF_ATTEMPTS), 0, 0)
            If Me.MaxNumberOfAttempts < 1 Or Me.MaxNumberOfAttempts > 10 Then Me.MaxNumberOfAttempts = DFLT_MAX_NUMB_OF_ATTEMPTS

            ' Reached only when every read above finished; an exception part-way leaves some
            ' properties updated and Loaded unchanged.
            Me.Loaded = True
            functionReturnValue = 0
          End If
        End If
      End If
    Catch ex As Exception
      functionReturnValue = -999
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return functionReturnValue
  End Function
#End Region

#Region "Functions"
  ''' <summary>
  ''' Adds one child element with the given name and text under xmlSettings and returns 0; it
  ''' returns -99 without adding anything when either reference is Nothing, and -999 when
  ''' CreateElement rejects the name.
  ''' </summary>
  Private Function AddXmlSettingsElement(ByRef xmlDoc As XmlDocument,
                                         ByRef xmlSettings As XmlElement,
                                         ByVal elemName As String,
                                         ByVal elemInnerText As String) As Integer
    Dim functionReturnValue As Integer = -99
    Dim xmlNewElement As XmlElement

    Try
      If xmlDoc IsNot Nothing And xmlSettings IsNot Nothing Then
        xmlNewElement = xmlDoc.CreateElement(elemName)
        If xmlNewElement IsNot Nothing Then
          ' Setting InnerText escapes markup characters when the document is saved, so a path such
          ' as A&B is stored as A&amp;B and read back by Load as A&B.
          xmlNewElement.InnerText = elemInnerText
          xmlSettings.AppendChild(xmlNewElement)
          xmlNewElement = Nothing

          functionReturnValue = 0
        End If
      End If
    Catch ex As Exception
      functionReturnValue = -999
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return functionReturnValue
  End Function

  ''' <summary>
  ''' Uses a relative XPath from the document node, such as APLT/Preferences/UDPPort, so only
  ''' children of the root's Preferences element are found; with duplicate elements the first one
  ''' wins.
  ''' </summary>
  Private Function GetXmlSettingsNodeInnerText(ByRef xmlDoc As XmlDocument, ByVal elemName As String) As String
    Dim functionReturnValue As String = String.Empty
    Dim xmlFoundNode As XmlNode

    Try
      If xmlDoc IsNot Nothing Then
        If ROOT_XML.Length > 0 Then
          xmlFoundNode = xmlDoc.SelectSingleNode(ROOT_XML & "/Preferences/" & elemName)
          ' A missing node leaves String.Empty, which the parsing, range checks and TRUE
          ' comparisons in Load then handle.
          If xmlFoundNode IsNot Nothing Then functionReturnValue = xmlFoundNode.InnerText
        End If
      End If
    Catch ex As Exception
      functionReturnValue = String.Empty
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return functionReturnValue
  End Function
#End Region

End Class
