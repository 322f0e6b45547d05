' Loads a CAF file, a zip archive that must hold exactly one XML document, and exposes its header
' data and hardware tree as properties. LoadCAFFile accepts a path or a stream. Both routes go
' through LoadCAFIntoXMLDoc, which unpacks and parses the XML into mxmlDoc. They then go through
' LoadCAFFile_Common, which binds the "caf" namespace and creates the XML helper before it reads
' language, versions, unit set, system type, communication type, job data, the system name and
' finally the hardware objects. Load_Result starts as CommomError on each load and becomes OK only
' when every step, including the hardware scan, has finished. Errors are not rethrown: they are
' shown to the user in message boxes, most of them through ErrHnd.
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class CAF_Abstract

#Region "Constructor"

    ''' <summary>
    ''' Only the Definitions object is created here. The XML document, namespace manager, XML helper
    ''' and hardware dictionary stay Nothing until LoadCAFFile runs, so the properties that read
    ''' them are meaningful only after a load.
    ''' </summary>
    Public Sub New()

        Try

            mobjDefinitions = New Definitions()

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName,
                   System.Reflection.MethodBase.GetCurrentMethod.Name,
                   ex.Message)
        End Try

    End Sub

#End Region 'Constructor

#Region "local variables"

    ''' <summary>
    ''' Parsed XML of the CAF. It is replaced on every load and read by every XPath query in this
    ''' class.
    ''' </summary>
    Private mxmlDoc As Xml.XmlDocument
    ''' <summary>
    ''' Path given to LoadCAFFile(filename). It is empty after a stream load, which makes Filename
    ''' fall back to the device name.
    ''' </summary>
    Private mstrCAFFileNamePath As String = ""

    Private _cafLanguage As mCCTLocales.CCTLocales = mCCTLocales.CCTLocales.Unknown
    ''' <summary>
    ''' Version packed as Major * 1000 + Minor by GetCAFVersionMinor, so 6.2 gives 6002.
    ''' StoreHardwareDevInfos compares it with 6000 when it reads Smart_Sensor objects.
    ''' </summary>
    Private _cafVersionMinor As mCCTVersions.CCTVersions = mCCTVersions.CCTVersions.Unknown
    Private _cafVersion As Version = New Version("0.0.0.0")
    Private _cctVersion As String = String.Empty
    Private _ApplicationClassSetVersion As UInt16 = 0
    Private _DeviceModelClassSetVersion As UInt16 = 0
    Private _monitoringOnly As Boolean
    Private _cafUnitSet As UnitSets

    ''' <summary>
    ''' BACnet is only the value before any load; LoadCAFFile_Common overwrites it from the
    ''' document.
    ''' </summary>
    Private _communicationType As Definitions.CommunicationTypes = Definitions.CommunicationTypes.BACnet

    ''' <summary>
    ''' StoreJobInfos fills the four job fields from attributes of the job info node. A missing
    ''' attribute gives an empty string, and a missing node leaves the earlier values in place.
    ''' </summary>
    Private mstrJobNumber As String
    Private mstrJobName As String
    Private mstrJobOperator As String
    Private mstrJobHistory As String

    Private mstrSystemName As String

    ''' <summary>
    ''' Hardware objects keyed by item reference. Dictionary.Add throws on a duplicate key, so two
    ''' objects with the same reference end the hardware scan as failed.
    ''' </summary>
    Private mcolHardware As Dictionary(Of String, HWDevice)

    Private mobjDefinitions As Definitions

    ''' <summary>
    ''' Set to CommomError at the start of each load and to OK only at the very end of
    ''' LoadCAFFile_Common. A step that stops the load leaves either a more specific code or
    ''' CommomError.
    ''' </summary>
    Private menuLoadResult As LoadCAFResults = LoadCAFResults.OK
    Private mstrLoadResultDetails As String = ""

#End Region 'local variables

#Region "Local properties"

    ''' <summary>
    ''' Holds the info of the loaded CAF file in an XML document object
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Friend Property XML_Doc() As Xml.XmlDocument
        Get
            XML_Doc = mxmlDoc
        End Get
        Set(ByVal value As Xml.XmlDocument)
            mxmlDoc = value
        End Set
    End Property


    ''' <summary>
    ''' Informs about the full path and name of the CAF file
    ''' </summary>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("Misc")>
    <ComponentModel.DisplayName("File Fullname")>
    <ComponentModel.Description("The full path and name of the CAF file")>
    Public ReadOnly Property FileNamePath() As String
        Get
            FileNamePath = mstrCAFFileNamePath
        End Get
    End Property

    ''' <summary>
    ''' Informs about the name of the CAF file
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public ReadOnly Property Filename() As String
        Get
            Dim filenameResult As String = ""

            Try

                ' A file load keeps the file name. A stream load leaves the path empty, and the
                ' name of the device stored under item reference 8-1 is used instead.
                If Not String.IsNullOrEmpty(mstrCAFFileNamePath) Then
                    Dim fi As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(mstrCAFFileNamePath)
                    filenameResult = fi.Name
                    ' Cuts the extension off the file name and appends a lowercase .caf, so
                    ' "Plant.CAF" becomes "Plant.caf".
                    filenameResult = Microsoft.VisualBasic.Left(filenameResult, filenameResult.Length - fi.Extension.Length) & ".caf"
                Else
                    ' mcolHardware is created during loading, so this branch needs a prior load.
                    ' Without an 8-1 entry the result stays empty.
                    If mcolHardware.ContainsKey("8-1") Then filenameResult = CType(mcolHardware("8-1").Details, HWDevice_Dev).Name & ".caf"
                End If
            Catch ex As Exception
                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName,
                       System.Reflection.MethodBase.GetCurrentMethod.Name,
                       ex.Message)
            End Try

            ' An error is only shown in a message box, so callers get an empty string rather than
            ' an exception.
            Return filenameResult
        End Get
    End Property

    ''' <summary>
    ''' Informs about the Language of the CAF file
    ''' </summary>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("CAF")>
    <ComponentModel.DisplayName("Language")>
    <ComponentModel.Description("The language of the CAF file")>
    Public Property Language() As mCCTLocales.CCTLocales
        Get
            Language = _cafLanguage
        End Get
        Set(ByVal value As mCCTLocales.CCTLocales)
            _cafLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' Informs about the subversion of the CCT version used with the CAF file
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Property Version_Minor() As mCCTVersions.CCTVersions
        Get
            Version_Minor = _cafVersionMinor
        End Get
        Set(ByVal value As mCCTVersions.CCTVersions)
            _cafVersionMinor = value
        End Set
    End Property

    ''' <summary>
    ''' Informs about the version used with the CAF file
    ''' </summary>
    ''' <remarks>
    ''' This is the version string I can find in the XML document
    ''' </remarks>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("CAF")>
    <ComponentModel.DisplayName("Version")>
    <ComponentModel.Description("The version of the CAF file")>
    Public Property Version() As Version
        Get
            Version = _cafVersion
        End Get
        Set(ByVal value As Version)
            _cafVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Informs about the version used with the CCT file
    ''' </summary>
    ''' <remarks>
    ''' This is the version cctVersion string I can find in the XML document
    ''' </remarks>
    Public ReadOnly Property CCTVersion() As String
        Get
            CCTVersion = _cctVersion
        End Get
    End Property

    ''' <summary>
    ''' Informs about the Version of the Application Classes
    ''' </summary>
    Public ReadOnly Property ApplicationClassSetVersion() As UInt16
        Get
            ApplicationClassSetVersion = _ApplicationClassSetVersion
        End Get
    End Property

    ''' <summary>
    ''' Informs about the Version of the DeviceModels
    ''' </summary>
    Public ReadOnly Property DeviceModelClassSetVersion() As UInt16
        Get
            DeviceModelClassSetVersion = _DeviceModelClassSetVersion
        End Get
    End Property

    ''' <summary>
    ''' Informs if the CAF-File is built for monitoring only or for control
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Property MonitoringOnly() As Boolean
        Get
            MonitoringOnly = _monitoringOnly
        End Get
        Set(ByVal value As Boolean)
            _monitoringOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Informs about the monitoring only status of the caf file
    ''' </summary>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("CAF")>
    <ComponentModel.DisplayName("Monitoring only")>
    <ComponentModel.Description("Indicates if a CAF is set up for monitoring only or for control")>
    Public ReadOnly Property MonitoringOnly_Localized() As String
        Get
            ' The Boolean text "True" or "False" is the lookup key handed to Transl4Displ in the
            ' CommonProperties/PropValue group.
            MonitoringOnly_Localized = Transl4Displ("CommonProperties", "PropValue", MonitoringOnly.ToString)
        End Get
    End Property

    ''' <summary>
    ''' Informs about the unit set (imperial or metric) of the CAF file
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Property UnitSet() As UnitSets
        Get
            UnitSet = _cafUnitSet
        End Get
        Set(ByVal value As UnitSets)
            _cafUnitSet = value
        End Set
    End Property

    ''' <summary>
    ''' Informs about the unit set (imperial or metric) of the CAF file
    ''' </summary>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("CAF")>
    <ComponentModel.DisplayName("Unit set")>
    <ComponentModel.Description("The unit set of the CAF file")>
    Public ReadOnly Property UnitSet_Localized() As String
        Get
            ' The enum name, "Imperial" or "Metric", is the lookup key handed to Transl4Displ.
            UnitSet_Localized = Transl4Displ("CommonProperties", "PropValue", UnitSet.ToString)
        End Get
    End Property

    ''' <summary>
    ''' Informs about type bus, BACnet or N2 (FC or SA), which is used
    ''' </summary>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("CAF")>
    <ComponentModel.DisplayName("Communication Type")>
    <ComponentModel.Description("Type type of bus communication: BACnet or N2")>
    Public Property CommunicationType() As Definitions.CommunicationTypes
        Get
            CommunicationType = _communicationType
        End Get
        Set(ByVal value As Definitions.CommunicationTypes)
            _communicationType = value
        End Set
    End Property

    ''' <summary>
    ''' Informs about the project number of the job the CAF file belongs to
    ''' </summary>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("Job Info")>
    <ComponentModel.DisplayName("Job number")>
    <ComponentModel.Description("The project number of the job the CAF file belongs to")>
    Public Property JobNumber() As String
        Get
            JobNumber = mstrJobNumber
        End Get
        Set(ByVal value As String)
            mstrJobNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Informs about the project name of the job the CAF file belongs to
    ''' </summary>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("Job Info")>
    <ComponentModel.DisplayName("Job name")>
    <ComponentModel.Description("The project name of the job the CAF file belongs to")>
    Public Property JobName() As String
        Get
            JobName = mstrJobName
        End Get
        Set(ByVal value As String)
            mstrJobName = value
        End Set
    End Property

    ''' <summary>
    ''' Informs about the operator who created the CAF file
    ''' </summary>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("Job Info")>
    <ComponentModel.DisplayName("Operator")>
    <ComponentModel.Description("The creator of the CAF file")>
    Public Property JobOperator() As String
        Get
            JobOperator = mstrJobOperator
        End Get
        Set(ByVal value As String)
            mstrJobOperator = value
        End Set
    End Property

    ''' <summary>
    ''' Informs about the history of the CAF file
    ''' </summary>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("Job Info")>
    <ComponentModel.DisplayName("History")>
    <ComponentModel.Description("The history of the CAF file")>
    Public Property JobHistory() As String
        Get
            JobHistory = mstrJobHistory
        End Get
        Set(ByVal value As String)
            mstrJobHistory = value
        End Set
    End Property

    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Category("System Name")>
    <ComponentModel.DisplayName("System Name")>
    <ComponentModel.Description("System Name")>
    Public ReadOnly Property SystemName() As String
        Get
            SystemName = mstrSystemName
        End Get
    End Property
    ''' <summary>
    ''' Collection of all hardware related objects from the CAF file
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public ReadOnly Property HardwareObjects() As Dictionary(Of String, HWDevice)
        Get
            HardwareObjects = mcolHardware
        End Get
    End Property

    ''' <summary>
    ''' CAF internal definitions for this class
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public ReadOnly Property Definitions() As Definitions
        Get
            Definitions = mobjDefinitions
        End Get
    End Property

    ''' <summary>
    ''' Returns the Result of the last call of LoadCAFFile()
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public ReadOnly Property Load_Result() As LoadCAFResults
        Get
            Load_Result = menuLoadResult
        End Get
    End Property

    ''' <summary>
    ''' Returns more details regarding the result of the last call of LoadCAFFile()
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public ReadOnly Property Load_ResultDetails() As String
        Get
            ' Holds the text collected during the last load: the missing path, the archive or XML
            ' parser message, the unexpected entry count, or the unknown-controller message.
            Load_ResultDetails = mstrLoadResultDetails
        End Get
    End Property

#End Region 'Local properties

#Region "Local methods"

    ''' <summary>
    ''' Loads the CAF file given by filename
    ''' </summary>
    ''' <param name="filename">The name of the CAF file to be loaded</param>
    Public Sub LoadCAFFile(filename As String)

        Try

            ' The path must be stored first. LoadCAFIntoXMLDoc(filename) checks the name it
            ' receives but opens the file through FileNamePath, which reads this field.
            mstrCAFFileNamePath = filename

            ' LoadCAFFile_Common runs only when the archive was unpacked and parsed; otherwise
            ' Load_Result keeps the code set during unpacking.
            If LoadCAFIntoXMLDoc(filename) Then
                LoadCAFFile_Common()
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName,
                   System.Reflection.MethodBase.GetCurrentMethod.Name,
                   ex.Message)
        End Try

    End Sub

    Public Sub LoadCAFFile(stream As Stream)

        Try

            ' An empty path makes Filename take its name from the hardware data, and load messages
            ' then report an empty path.
            mstrCAFFileNamePath = String.Empty

            If LoadCAFIntoXMLDoc(stream) Then
                LoadCAFFile_Common()
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName,
                   System.Reflection.MethodBase.GetCurrentMethod.Name,
                   ex.Message)
        End Try

    End Sub

    Private Sub LoadCAFFile_Common()

        Try

            ' Every XPath query in this class uses the caf prefix, so the prefix is bound to the
            ' document element's namespace before any value is read.
            mxmlNSpcMgr = New Xml.XmlNamespaceManager(mxmlDoc.NameTable)
            mxmlNSpcMgr.AddNamespace("caf", mxmlDoc.DocumentElement.NamespaceURI)
            mobjXMLHndl = New XMLHandling(mxmlDoc)

            _cafLanguage = mobjXMLHndl.GetCAFLanguage(mxmlDoc)

            ' The packed minor version is derived from _cafVersion, and StoreHardwareDevInfos
            ' reads it later for Smart_Sensor objects, so these two lines must stay ahead of the
            ' hardware scan.
            _cafVersion = GetCAF_Version()
            _cafVersionMinor = GetCAFVersionMinor(_cafVersion)

            _cctVersion = mobjXMLHndl.GetCCTVersion(mxmlDoc)

            _ApplicationClassSetVersion = mobjXMLHndl.GetApplicationClassSetVersion(mxmlDoc)

            _DeviceModelClassSetVersion = mobjXMLHndl.GetDeviceModelClassSetVersion(mxmlDoc)

            _cafUnitSet = mobjXMLHndl.GetCAFUnitSet(mxmlDoc)

            ' Monitoring only is True just when the system type string equals the monitor-only
            ' substring constant; any other value means control.
            _monitoringOnly = mobjXMLHndl.GetCAFSystemType(mxmlDoc) = mCCTMuPSubstrings.MuPSubstrings.CAF_Declarations_SystemType_MonitorOnly

            _communicationType = mobjXMLHndl.GetCAFCommunicationType(mxmlDoc)

            StoreJobInfos()
            StoreSystemName()

            ' A failed hardware scan leaves Load_Result at NoControllerAssigned or CommomError,
            ' because OK is set only after every hardware object was stored.
            If Not StoreHardwareDevInfos() Then Exit Sub

            menuLoadResult = LoadCAFResults.OK

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName,
                   System.Reflection.MethodBase.GetCurrentMethod.Name,
                   ex.Message)
        End Try

    End Sub

    Private Function LoadCAFIntoXMLDoc(filename As String) As Boolean

        ' Returns False unless the stream overload succeeds; whichever step stops the load sets
        ' the result code.
        LoadCAFIntoXMLDoc = False

        Try
            Dim bExit As Boolean = False

            ' Initialize load result 
            menuLoadResult = LoadCAFResults.CommomError
            mstrLoadResultDetails = ""

            ' A missing file is reported as FileNotFound, with the stored path as the detail.
            If Not My.Computer.FileSystem.FileExists(filename) Then
                menuLoadResult = LoadCAFResults.FileNotFound
                mstrLoadResultDetails &= FileNamePath
                Exit Function
            End If

            ' Opens FileNamePath, the path stored by LoadCAFFile, read-only. The Using block
            ' closes the file afterwards, since the XML has been copied into memory by then.
            Using fs As New FileStream(FileNamePath, FileMode.Open, FileAccess.Read)
                LoadCAFIntoXMLDoc = LoadCAFIntoXMLDoc(fs)
            End Using

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try

    End Function

    Private Function LoadCAFIntoXMLDoc(stream As Stream) As Boolean

        LoadCAFIntoXMLDoc = False

        Try
            Dim cafZipped As IO.Compression.ZipArchive = Nothing
            Dim bError As Boolean = False
            ' Initialize load result 
            menuLoadResult = LoadCAFResults.CommomError
            mstrLoadResultDetails = ""

            ' The hardware dictionary and namespace manager are reset before anything can fail, so
            ' a failed load never keeps hardware entries from an earlier file.
            If mcolHardware IsNot Nothing Then mcolHardware.Clear()
            mcolHardware = New Dictionary(Of String, HWDevice)

            mxmlNSpcMgr = Nothing

            ' An unreadable stream is reported as FileNotFound, with the stored path as the
            ' detail; that path is empty for a stream load.
            If Not stream.CanRead Then
                menuLoadResult = LoadCAFResults.FileNotFound
                mstrLoadResultDetails &= FileNamePath
                Exit Function
            End If

            Try
                ' The ZipArchive constructor throws on data that is not a valid zip archive, and
                ' that case is reported as CAFIsCorrupted with the exception text.
                cafZipped = New IO.Compression.ZipArchive(stream, IO.Compression.ZipArchiveMode.Read)
            Catch ex As System.Exception
                menuLoadResult = LoadCAFResults.CAFIsCorrupted
                mstrLoadResultDetails &= ex.Message & vbCrLf
                bError = True

            End Try

            If bError Then Exit Function

            ' A CAF archive must hold exactly one entry, the XML document. Zero or several entries
            ' reject the file and put the count in the details.
            If (cafZipped.Entries.Count <> 1) Then
                menuLoadResult = LoadCAFResults.CAFIsCorrupted
                mstrLoadResultDetails = "Unexpected number of entries in the CAF-File!" & vbCrLf &
                                        "Number of Entries: " & CStr(cafZipped.Entries.Count)
                cafZipped.Dispose()
                Exit Function
            End If

            ' Holt die XML Datei aus dem Container
            Using outStr = New MemoryStream
                Try
                    ' The entry is copied into memory, and the archive is disposed in Finally even
                    ' if copying fails. Disposing the archive also closes the stream it wraps,
                    ' because it was opened without leaveOpen.
                    cafZipped.Entries(0).Open.CopyTo(outStr)
                Finally
                    cafZipped.Dispose()
                End Try

                ' CopyTo leaves the position at the end of the stream, so it is rewound before
                ' XmlDocument.Load reads it.
                outStr.Position = 0
                mxmlDoc = New Xml.XmlDocument
                Try
                    ' With no resolver, the parser does not fetch external DTDs or entities that
                    ' the document refers to.
                    mxmlDoc.XmlResolver = Nothing
                    mxmlDoc.Load(outStr)

                Catch ex As Exception
                    ' Malformed XML inside the archive is reported as CAFIsCorrupted with the
                    ' parser message.
                    menuLoadResult = LoadCAFResults.CAFIsCorrupted
                    mstrLoadResultDetails &= ex.Message & vbCrLf
                    bError = True
                End Try

                outStr.Dispose()
            End Using

            If bError Then Exit Function

            ' True only after the XML has parsed. Load_Result still reads CommomError here and is
            ' set to OK later by LoadCAFFile_Common.
            LoadCAFIntoXMLDoc = True

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try

    End Function

#End Region 'Local methods

#Region "Helper functions"

    Private Sub StoreJobInfos()

        Try
            Dim jobInfoNode As Xml.XmlElement = mobjXMLHndl.GetJobInfoNode(mxmlDoc)

            ' Without a job info node, the four fields keep the values from the previous load, or
            ' Nothing on the first load.
            If Not jobInfoNode Is Nothing Then
                ' GetAttribute returns an empty string for a missing attribute, so an absent job
                ' field becomes empty rather than Nothing.
                mstrJobName = jobInfoNode.GetAttribute("jobName")
                mstrJobNumber = jobInfoNode.GetAttribute("contractNumber")
                mstrJobOperator = jobInfoNode.GetAttribute("operator")
                mstrJobHistory = jobInfoNode.GetAttribute("historyEntry")

            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName,
                   System.Reflection.MethodBase.GetCurrentMethod.Name,
                   ex.Message)
        End Try

    End Sub
    Private Sub StoreSystemName()

        Try
            Dim nodeNames As Xml.XmlNode
            Dim elemObject As Xml.XmlNode
            Dim pId_Value As String
            pId_Value = ""

            ' Looks for the object with class 575 and object ID 1. Among its children, the first
            ' one whose id attribute is "2390" supplies the system name, taken from the text of
            ' its own first child node.
            nodeNames = mxmlDoc.SelectSingleNode("/caf:objects/caf:object[@classid=575 and @objectid=1]", mxmlNSpcMgr)
            If Not nodeNames Is Nothing Then
                If nodeNames.HasChildNodes Then
                    For Each elemObject In nodeNames.ChildNodes
                        ' Each child is expected to have an id attribute. If one lacks it, reading
                        ' Value throws, the catch ends the search, and the name keeps its earlier
                        ' value.
                        pId_Value = elemObject.Attributes.ItemOf("id").Value
                        If pId_Value = "2390" Then
                            mstrSystemName = elemObject.ChildNodes(0).InnerText
                            Exit For
                        End If
                    Next
                End If
                nodeNames = Nothing
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName,
                   System.Reflection.MethodBase.GetCurrentMethod.Name,
                   ex.Message)
        End Try

    End Sub
    Private Function StoreHardwareDevInfos() As Boolean

        ' Returns True only when every object node was processed. An unknown controller model or
        ' any exception returns False, which stops LoadCAFFile_Common before it reports OK.
        Dim bRetVal As Boolean = False

        Try
            If mxmlDoc Is Nothing Then Return bRetVal

            ' Objects are handled in document order. This matters for SA_Bus objects, whose parent
            ' device must already be in mcolHardware.
            For Each xeCAFObj As Xml.XmlNode In mobjXMLHndl.GetObjectNodes(mxmlDoc)
                Dim cafObj As XmlObjectElement = New XmlObjectElement(xeCAFObj, mxmlNSpcMgr)
                Dim hwDevice As HWDevice

                ' Objects of any other class are skipped. Each handled case builds a details
                ' object, wraps it in an HWDevice carrying class, object ID, hardware type and
                ' references, and adds it under its item reference.
                Select Case cafObj.ClassID

                    Case 194

                        Dim hwDev As New HWDevice_Dev(mobjDefinitions)

                        With hwDev
                            ' For class 194, the item reference is read from the ItemReference
                            ' property; the other cases take the object's Reference instead.
                            .ItemReference = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.ItemReference)
                            .Name = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Name)
                            .Description = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Description)
                            .ModelName = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.ModelName)

                            Dim strLibraryPartID As String = cafObj.GetObject_Property_HexBinary(CAFObj_PropertyIDs.LibraryPartId)

                            ' The model is resolved by up to three lookups, each tried only while
                            ' the previous one gave Unknown: library item ID, then FC-bus library
                            ' part ID, then the model name text.
                            Dim modelNameID As Definitions.DevModelNames = Definitions.Device_GetModelNameID_ByLibraryItemID(strLibraryPartID)
                            If modelNameID = Definitions.DevModelNames.Unknown Then
                                modelNameID = Definitions.Device_GetModelNameID_ByFcBusLibraryPartID(strLibraryPartID)
                            End If
                            If modelNameID = Definitions.DevModelNames.Unknown Then
                                modelNameID = Definitions.Device_GetModelNameID_ByModelName(.ModelName)
                            End If

                            ' If no lookup succeeds, the whole load stops here. The user sees a
                            ' message box, Load_Result becomes NoControllerAssigned, and no
                            ' further objects are read.
                            If modelNameID = Definitions.DevModelNames.Unknown Then
                                Dim strErrMsg As String = "There is no controller hardware assigned!"
                                MsgBox(strErrMsg & vbCrLf & vbCrLf & "Can't import CAF-File", MsgBoxStyle.Exclamation)
                                menuLoadResult = LoadCAFResults.NoControllerAssigned
                                mstrLoadResultDetails &= strErrMsg
                                Exit Function
                            End If
                            Dim devInfo As DataSet_Definitions.DeviceInformationRow = Definitions.Device_GetInfo(modelNameID)

                            .ModelNameID = devInfo.ModelNameID
                            'we have no MAC address for devices, it's present for sub busses only
                            .MACAddress = -1

                            ' Only the device with item reference 8-1 gets its object identifier
                            ' value stored as BOId.
                            If .ItemReference = "8-1" Then
                                .BOId = cafObj.GetObject_Property_BACoidValues(CAFObj_PropertyIDs.ObjectIdentifier).Value
                            End If

                            'get parent item reference
                            .ParentItemReference = cafObj.GetParentReference()

                        End With

                        hwDevice = New HWDevice

                        With hwDevice

                            .ClassID = cafObj.ClassID
                            .HWType = HWDevice.HWTypes.Device
                            .ItemReference = hwDev.ItemReference
                            .ObjectID = cafObj.ObjectID
                            .ParentItemReference = hwDev.ParentItemReference
                            .Details = hwDev

                        End With

                        mcolHardware.Add(hwDevice.ItemReference, hwDevice)

                    Case CAFObj_ClassIDs.STE_NIO_I_NET_200_Device_Board_Model_S_NAE35_DIO_NIO_SSDIO_SAFU_SAOU_,   'BACnet
                         CAFObj_ClassIDs.NIM_Device                 'N2 Device

                        Dim hwDev As New HWDevice_Dev(mobjDefinitions)

                        Dim strLibraryPartID As String = cafObj.GetObject_Property_HexBinary(CAFObj_PropertyIDs.LibraryPartId)

                        ' For these device classes, the SA-bus library part ID is tried first and
                        ' the library item ID second, with no model-name fallback. An unknown ID
                        ' stops the load, and the message names the device.
                        Dim modelNameID As Definitions.DevModelNames = Definitions.Device_GetModelNameID_BySABusLibraryPartID(strLibraryPartID)
                        If modelNameID = Definitions.DevModelNames.Unknown Then
                            modelNameID = Definitions.Device_GetModelNameID_ByLibraryItemID(strLibraryPartID)
                        End If
                        If modelNameID = Definitions.DevModelNames.Unknown Then
                            Dim strErrMsg As String = "Unknown LibraryPartId for Device '" & cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Name) & "'!"
                            MsgBox(strErrMsg & vbCrLf & vbCrLf & "Can't import CAF-File", MsgBoxStyle.Exclamation)
                            menuLoadResult = LoadCAFResults.NoControllerAssigned
                            mstrLoadResultDetails &= strErrMsg
                            Exit Function
                        End If
                        Dim devInfo As DataSet_Definitions.DeviceInformationRow = Definitions.Device_GetInfo(modelNameID)

                        With hwDev

                            .ItemReference = cafObj.Reference
                            .Name = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Name)
                            .Description = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Description)
                            ' The model name is taken from RequestedModelName rather than
                            ' ModelName.
                            .ModelName = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.RequestedModelName)
                            .ModelNameID = devInfo.ModelNameID
                            .MACAddress = cafObj.GetObject_Property_UnsignedByteValue(CAFObj_PropertyIDs.MACAddress)

                            'get parent item reference
                            .ParentItemReference = cafObj.GetParentReference()

                        End With

                        hwDevice = New HWDevice

                        With hwDevice

                            .ClassID = cafObj.ClassID
                            .ObjectID = cafObj.ObjectID
                            .HWType = HWDevice.HWTypes.Device
                            .ItemReference = hwDev.ItemReference
                            .ParentItemReference = hwDev.ParentItemReference
                            .Details = hwDev

                        End With

                        mcolHardware.Add(hwDevice.ItemReference, hwDevice)

                    Case CAFObj_ClassIDs.SA_Bus         'N2

                        Dim hwSubBus As New HWDevice_Bus

                        With hwSubBus

                            .ItemReference = cafObj.Reference
                            .Name = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Name)
                            .Description = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Description)
                            .MACAddress = cafObj.GetObject_Property_UnsignedByteValue(CAFObj_PropertyIDs.MACAddress)
                            .ObjectIdentifier = cafObj.GetObject_Property_BACoidValues(CAFObj_PropertyIDs.ObjectIdentifier)

                            'get parent item reference
                            .ParentItemReference = cafObj.GetParentReference()

                        End With

                        hwDevice = New HWDevice

                        With hwDevice

                            .ClassID = cafObj.ClassID
                            .ObjectID = cafObj.ObjectID
                            .HWType = HWDevice.HWTypes.Bus
                            .ItemReference = hwSubBus.ItemReference
                            .ParentItemReference = hwSubBus.ParentItemReference
                            .Details = hwSubBus

                        End With

                        ' The bus is stored under its own reference, so its devices can name it as
                        ' parent.
                        mcolHardware.Add(hwDevice.ItemReference, hwDevice)

                        'The address on the sub bus (station number) is taken as the parent devices' bus address
                        If hwSubBus.ObjectIdentifier.Value = 1 Then

                            ' When the sub bus has object identifier value 1, its MAC address (the
                            ' station number) is copied to the parent device. Item throws if the
                            ' parent reference is not yet in the dictionary, which ends the scan
                            ' as failed. Only parents whose details are exactly HWDevice_Dev are
                            ' updated.
                            Dim hwParent As HWDevice = mcolHardware.Item(hwSubBus.ParentItemReference)
                            If Not hwParent Is Nothing AndAlso hwParent.Details.GetType Is GetType(HWDevice_Dev) Then
                                With DirectCast(hwParent.Details, HWDevice_Dev)
                                    .MACAddress = hwSubBus.MACAddress
                                End With
                            End If

                        End If

                    Case 640

                        ' Class 640 objects are stored as displays with HWDevice_Displ details and
                        ' no model lookup.
                        Dim hwDisp As New HWDevice_Displ(mobjDefinitions)

                        With hwDisp

                            .ItemReference = cafObj.Reference
                            .Name = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Name)
                            .Description = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Description)
                            .ModelName = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.RequestedModelName)
                            .MACAddress = cafObj.GetObject_Property_UnsignedByteValue(CAFObj_PropertyIDs.MACAddress)

                            'get parent item reference
                            .ParentItemReference = cafObj.GetParentReference()

                        End With

                        hwDevice = New HWDevice

                        With hwDevice

                            .ClassID = cafObj.ClassID
                            .ObjectID = cafObj.ObjectID
                            .HWType = HWDevice.HWTypes.Display
                            .ItemReference = hwDisp.ItemReference
                            .ParentItemReference = hwDisp.ParentItemReference
                            .Details = hwDisp

                        End With

                        mcolHardware.Add(hwDevice.ItemReference, hwDevice)

                    Case CAFObj_ClassIDs.RCM_Classic_Device,        'N2
                         CAFObj_ClassIDs.Smart_Sensor,              'N2
                         CAFObj_ClassIDs.Field_Application_Module   'N2

                        Dim hwNetDev As New HWDevice_NetDev(mobjDefinitions)

                        With hwNetDev

                            ' The application ID is the hexBinary text that
                            ' GetNetworkDeviceApplicationType finds for this reference; it is
                            ' empty when nothing matches.
                            .ApplicationId = GetNetworkDeviceApplicationType(cafObj.Reference)
                            .ItemReference = cafObj.Reference

                            ' RCM devices and field application modules get fixed model names,
                            ' while smart sensors are resolved from their library part ID.
                            Select Case cafObj.ClassID
                                Case CAFObj_ClassIDs.RCM_Classic_Device
                                    .ModelNameID = Definitions.DevModelNames.NetRCM
                                Case CAFObj_ClassIDs.Smart_Sensor
                                    Dim strLibraryPartID As String = cafObj.GetObject_Property_HexBinary(CAFObj_PropertyIDs.LibraryPartId)
                                    ' Versions up to 6.0 (packed 6000) use the SA-bus library part
                                    ' lookup, and later ones use the library item lookup; for
                                    ' example 6.1 gives 6001 and the library item lookup. Unlike
                                    ' the controller cases, an Unknown result here does not stop
                                    ' the load.
                                    If _cafVersionMinor <= 6000 Then
                                        .ModelNameID = mobjDefinitions.Device_GetModelNameID_BySABusLibraryPartID(strLibraryPartID)
                                    Else
                                        .ModelNameID = mobjDefinitions.Device_GetModelNameID_ByLibraryItemID(strLibraryPartID)
                                    End If
                                Case CAFObj_ClassIDs.Field_Application_Module
                                    .ModelNameID = Definitions.DevModelNames.NetVSD
                                Case Else
                                    ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "Don't know what to do for NetworkDevice '" & cafObj.ClassID.ToString & "'")
                                    Exit Function
                            End Select

                            .Name = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Name)
                            .Description = cafObj.GetObject_Property_StringValue(CAFObj_PropertyIDs.Description)
                            .MACAddress = cafObj.GetObject_Property_UnsignedByteValue(CAFObj_PropertyIDs.MACAddress)

                            'get parent item reference
                            .ParentItemReference = cafObj.GetParentReference()

                        End With

                        hwDevice = New HWDevice

                        With hwDevice

                            .ClassID = cafObj.ClassID
                            .ObjectID = cafObj.ObjectID
                            .HWType = HWDevice.HWTypes.NetDev
                            .ItemReference = hwNetDev.ItemReference
                            .ParentItemReference = hwNetDev.ParentItemReference
                            .Details = hwNetDev

                        End With

                        mcolHardware.Add(hwDevice.ItemReference, hwDevice)

                End Select

            Next

            bRetVal = True

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try

        Return bRetVal

    End Function
    Private Function GetNetworkDeviceApplicationType(DeviceReference As String) As String

        ' Returns an empty string whenever no match is found or any step throws. Exceptions raised
        ' below are only shown through ErrHnd.
        GetNetworkDeviceApplicationType = ""

        Try

            ' Property IDs that may hold the device's IO reference, filled from the property
            ' enumeration that belongs to the device's class.
            Dim PlausibelProperties As HashSet(Of Integer) = New HashSet(Of Integer)

            If mxmlDoc Is Nothing Then Throw New System.Exception("The XML document is NULL")
            If mxmlNSpcMgr Is Nothing Then Throw New System.Exception("The XML NamespaceManager is NULL")

            ' Finds the object with the given ref whose class is one of the three network device
            ' classes.
            Dim nodeDev As System.Xml.XmlNode = mxmlDoc.SelectSingleNode("/caf:objects/caf:object[@ref=" & XmlObjectElement.XPathLiteral(DeviceReference) & "  and (@classid=" & CStr(CAFObj_ClassIDs.RCM_Classic_Device) & " or @classid=" & CStr(CAFObj_ClassIDs.Smart_Sensor) & " or @classid=" & CStr(CAFObj_ClassIDs.Field_Application_Module) & ")]", mxmlNSpcMgr)

            If nodeDev Is Nothing Then
                Throw New System.Exception("Can't find the device node for '" & DeviceReference & "'")
            End If

            Dim elemCurrentNode As System.Xml.XmlElement = nodeDev
            Dim intClassID As Integer = 0
            Integer.TryParse(elemCurrentNode.GetAttribute("classid"), intClassID)

            ' Identifying the IDs of the expected versus the non-expected elements
            Select Case intClassID
                Case CAFObj_ClassIDs.RCM_Classic_Device
                    For Each numPropIdFromEnumeration As Integer In System.Enum.GetValues(GetType(NetRCMIO_PropIDs))
                        PlausibelProperties.Add(numPropIdFromEnumeration)
                    Next numPropIdFromEnumeration
                Case CAFObj_ClassIDs.Smart_Sensor
                    For Each numPropIdFromEnumeration As Integer In System.Enum.GetValues(GetType(NetSensIO_PropIDs))
                        PlausibelProperties.Add(numPropIdFromEnumeration)
                    Next numPropIdFromEnumeration
                Case CAFObj_ClassIDs.Field_Application_Module
                    For Each numPropIdFromEnumeration As Integer In System.Enum.GetValues(GetType(NetVSDIO_PropIDs))
                        PlausibelProperties.Add(numPropIdFromEnumeration)
                    Next numPropIdFromEnumeration
            End Select

            Dim nodeProp As System.Xml.XmlNode = Nothing

            ' In the selected node, we go through the elements of IDs from Properties list

            For Each iPropIdFromHashSet As Integer In PlausibelProperties

                ' Stops at the first listed property whose data holds an objref. The objref text
                ' is the IO reference searched for below.
                nodeProp = nodeDev.SelectSingleNode("./caf:property[@id=" & iPropIdFromHashSet & "]/caf:data/caf:objref", mxmlNSpcMgr)

                If Not nodeProp Is Nothing Then
                    Exit For
                End If

            Next iPropIdFromHashSet

            If nodeProp Is Nothing Then
                Throw New System.Exception("Can't identify any IO on the device with the reference '" & DeviceReference & "'")
            End If

            Dim strGraphicRef As String = nodeProp.InnerText
            Dim nodeGraphicParam As System.Xml.XmlNode

            'For the FC-BUS we want the Enumset alone point or variable
            nodeGraphicParam = mxmlDoc.SelectSingleNode("/caf:objects/caf:object[@classid=556 and ./caf:property[@id=3399]/caf:data/caf:array/caf:attrref[@id=85 and text()=" & XmlObjectElement.XPathLiteral(strGraphicRef) & "]]", mxmlNSpcMgr)
            ' A class 556 object whose property 3399 lists an attrref with id 85 equal to the IO
            ' reference supplies the hexBinary of its property 2330. If there is none, the class
            ' 555 search via property 3672 is tried next.
            If Not nodeGraphicParam Is Nothing Then
                Dim elemProp As System.Xml.XmlNode = nodeGraphicParam.SelectSingleNode("./caf:property[@id=2330]/caf:data/caf:hexBinary", mxmlNSpcMgr)
                If Not elemProp Is Nothing Then
                    Return elemProp.InnerText
                End If
            End If

            'For the NAE/SA-BUS we want the Binary value and this have to be multistate IO programmed
            nodeGraphicParam = mxmlDoc.SelectSingleNode("/caf:objects/caf:object[@classid=555 and ./caf:property[@id=3672]/caf:data/caf:array/caf:attrref[@id=85 and text()=" & XmlObjectElement.XPathLiteral(strGraphicRef) & "]]", mxmlNSpcMgr)
            If Not nodeGraphicParam Is Nothing Then
                Dim elemProp As System.Xml.XmlNode = nodeGraphicParam.SelectSingleNode("./caf:property[@id=2330]/caf:data/caf:hexBinary", mxmlNSpcMgr)
                If Not elemProp Is Nothing Then
                    Return elemProp.InnerText
                End If
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try

    End Function
    Friend Function GetCAFVersionMinor(CAFVer As Version) As mCCTVersions.CCTVersions
        GetCAFVersionMinor = mCCTVersions.CCTVersions.Unknown

        Try

            ' Packs major and minor into one number: version 7.3.x.x gives 7003, and build and
            ' revision are ignored.
            Dim intCAFVer As Integer = CAFVer.Major * 1000 + CAFVer.Minor
            Try

                GetCAFVersionMinor = intCAFVer

            Catch ex As Exception
            End Try

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try

    End Function
    Private Function GetCAF_Version() As Version
        GetCAF_Version = New Version("0.0.0.0")

        Try

            Const strVersionPattern As String = "(\d+\.\d+\.\d+\.\d+)\..*"
            ' Reads the string data of property 3671 on the object with ref 8-1/575_1.
            Dim nodeVersion As Xml.XmlNode = mxmlDoc.SelectSingleNode("/caf:objects/caf:object[@ref='8-1/575_1']/caf:property[@id='3671']/caf:data/caf:string", mxmlNSpcMgr)
            Dim strVersion As String

            If nodeVersion Is Nothing Then
                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "Can't identify version of CAF file")
                Exit Function
            End If

            strVersion = nodeVersion.InnerText

            If Regex.IsMatch(nodeVersion.InnerText, strVersionPattern) Then
                With Regex.Match(nodeVersion.InnerText, strVersionPattern)
                    If .Success Then strVersion = .Groups.Item(1).Value
                End With
            End If

            Return New Version(strVersion)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try

    End Function
    Private Shared Sub ErrHnd(txt1 As String, Method As String, Message As String)
        ' Shows a modal box with the message and the class's full name and method name joined by a
        ' backslash. The caller continues or exits only after the user closes it.
        MsgBox("Error: '" & Message & "'" & vbCrLf &
               "in " & txt1 & "\" & Method, MsgBoxStyle.OkOnly)
    End Sub

#End Region 'Helper functions

End Class
