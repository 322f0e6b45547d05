' Nested value types and enumerations used by the CAF loader. EnumInfo and RestoreCommandPriority
' convert between property objects and their string forms: a pipe-joined ID pair, and a
' 16-character bit string with two meaningful positions. BACOID and PeerReference carry object
' identifier data with settable properties. LoadCAFResults holds the codes that the loading steps
' write into Load_Result, UnitSets holds the unit systems, and DeviceInfoShort gathers a device's
' addresses and model in one record.
Partial Public Class CAF_Abstract

#Region "Local enumerations and constants"


#End Region 'Local enumerations and constants

#Region "Local classes"

    ''' <summary>
    ''' Pairs an enum set ID with an enum ID. GetPipedString joins them as "set|enum", so 4 and 17
    ''' give "4|17".
    ''' </summary>
    Public Class EnumInfo

#Region "Local variables"

        Private mintSetID As Integer
        Private mintEnumID As Integer

#End Region 'Local variables

#Region "Constructor"

        ''' <summary>
        ''' Leaves both IDs at 0.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(SetID As Integer, EnumID As Integer)

            mintSetID = SetID
            mintEnumID = EnumID

        End Sub

#End Region 'Constructor

#Region "Local properties"

        Property SetID As Integer
            Get
                SetID = mintSetID
            End Get
            Set(value As Integer)
                mintSetID = value
            End Set
        End Property

        Property EnumID As Integer
            Get
                EnumID = mintEnumID
            End Get
            Set(value As Integer)
                mintEnumID = value
            End Set
        End Property
#End Region 'Local properties

#Region "Local methods"

        Public Function GetPipedString() As String

            GetPipedString = mintSetID & "|" & mintEnumID

        End Function

#End Region 'Local methods

    End Class

    ''' <summary>
    ''' Holds two flags decoded from a 16-character bit string: character 8 is the operator override
    ''' flag and character 16 is the default flag. All other characters are ignored when reading and
    ''' written as 0.
    ''' </summary>
    Public Class RestoreCommandPriority

#Region "local variables"

        ''' <summary>
        ''' These defaults, override True and default False, remain when the bit string is rejected.
        ''' </summary>
        Private mbooOperatorOverride As Boolean = True
        Private mbooDefault As Boolean = False

#End Region 'local variables

#Region "Constructor"

        Sub New(BitString As String)

            Try

                ' Input that is not 16 characters from the allowed set shows an error box and
                ' keeps the defaults; no exception reaches the caller.
                If Not System.Text.RegularExpressions.Regex.IsMatch(BitString, "^[0|1]{16}$") Then
                    MsgBox("Error occured!" & vbCrLf &
                           "Class: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & vbCrLf &
                           "Method: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf &
                           "Error message: The given string '" & BitString & "' is not valid!", MsgBoxStyle.Critical)
                    Exit Sub
                End If

                ' Mid is 1-based, so "0000000100000000" sets operator override True and default
                ' False.
                Select Case Mid(BitString, 8, 1)
                    Case "0"
                        mbooOperatorOverride = False
                    Case "1"
                        mbooOperatorOverride = True
                End Select

                Select Case Mid(BitString, 16, 1)
                    Case "0"
                        mbooDefault = False
                    Case "1"
                        mbooDefault = True
                End Select

            Catch ex As Exception
                MsgBox("Error occured!" & vbCrLf &
                           "Class: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & vbCrLf &
                           "Method: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf &
                           "Error message: " & ex.Message, MsgBoxStyle.Critical)
            End Try

        End Sub

        ''' <summary>
        ''' Takes the two flags directly, in the order default and then operator override.
        ''' </summary>
        Sub New(RCP_Default As Boolean, RCP_OperatorOverride As Boolean)

            Try
                mbooDefault = RCP_Default
                mbooOperatorOverride = RCP_OperatorOverride

            Catch ex As Exception
                MsgBox("Error occured!" & vbCrLf &
                           "Class: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & vbCrLf &
                           "Method: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf &
                           "Error message: " & ex.Message, MsgBoxStyle.Critical)
            End Try

        End Sub

#End Region 'Constructor

#Region "Local properties"

        Property RCP_OperatorOverride As Boolean
            Get
                RCP_OperatorOverride = mbooOperatorOverride
            End Get
            Set(value As Boolean)
                mbooOperatorOverride = value
            End Set
        End Property

        Property RCP_Default As Boolean
            Get
                RCP_Default = mbooDefault
            End Get
            Set(value As Boolean)
                mbooDefault = value
            End Set
        End Property
#End Region 'Local properties

#Region "Local methods"

        Public Function GetBitString() As String

            GetBitString = "0000000000000000"
            Try

                ' Builds seven zeros, the override bit, seven zeros and the default bit. With both
                ' flags True the result is "0000000100000001", the same layout the string
                ' constructor reads back.
                GetBitString = "0000000"
                If mbooOperatorOverride Then
                    GetBitString &= "1"
                Else
                    GetBitString &= "0"
                End If
                GetBitString &= "0000000"
                If mbooDefault Then
                    GetBitString &= "1"
                Else
                    GetBitString &= "0"
                End If

            Catch ex As Exception
                MsgBox("Error occured!" & vbCrLf &
                           "Class: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & vbCrLf &
                           "Method: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf &
                           "Error message: " & ex.Message, MsgBoxStyle.Critical)
            End Try

        End Function

#End Region 'Local methods

    End Class

    ''' <summary>
    ''' Holds a class ID and object ID pair. The parameterless constructor leaves both at their zero
    ''' values.
    ''' </summary>
    Public Class BACOID

#Region "Local variables"

        Private menuClassID As mCAF_XML.CAFObj_ClassIDs
        Private mintObjectID As Integer

#End Region 'Local variables

#Region "Constructor"

        Public Sub New()

        End Sub

        Public Sub New(Class_ID As mCAF_XML.CAFObj_ClassIDs, Object_ID As Integer)

            menuClassID = Class_ID
            mintObjectID = Object_ID

        End Sub

#End Region 'Constructor

#Region "Local properties"

        Property ClassID As mCAF_XML.CAFObj_ClassIDs
            Get
                ClassID = menuClassID
            End Get
            Set(value As mCAF_XML.CAFObj_ClassIDs)
                menuClassID = value
            End Set
        End Property

        Property ObjectID As Integer
            Get
                ObjectID = mintObjectID
            End Get
            Set(value As Integer)
                mintObjectID = value
            End Set
        End Property

#End Region 'Local properties

    End Class

    Public Class PeerReference
        Private mintDevObjID As Integer
        Private mobjObjId_Type As mCAF_XML.CAFObj_ClassIDs = mCAF_XML.CAFObj_ClassIDs.Unknown
        Private mintObjId_Idx As Integer

        ''' <summary>
        ''' Needed for resolving the peer reference list data type used in
        ''' lDopPeerRefSrc() for example
        ''' </summary>
        Public Sub New()

            ' The parameterless form starts as device object 1, identifier type
            ' Peer_to_Peer_Disabled and index 1.
            mintDevObjID = 1
            mobjObjId_Type = mCAF_XML.CAFObj_ClassIDs.Peer_to_Peer_Disabled
            mintObjId_Idx = 1

        End Sub

        ''' <summary>
        ''' Needed for resolving the peer reference list data type used in
        ''' lDopPeerRefSrc() for example
        ''' </summary>
        Public Sub New(Device_ObjID As Integer, Object_IdentifierType As mCAF_XML.CAFObj_ClassIDs, Object_IdentifierIdx As Integer)

            mintDevObjID = Device_ObjID
            mobjObjId_Type = Object_IdentifierType
            mintObjId_Idx = Object_IdentifierIdx

        End Sub

        Public Property DevObjID As Integer
            Get
                DevObjID = mintDevObjID
            End Get
            Set(value As Integer)
                mintDevObjID = value
            End Set
        End Property

        Public Property ObjectIdentifierType As mCAF_XML.CAFObj_ClassIDs
            Get
                ObjectIdentifierType = mobjObjId_Type
            End Get
            Set(value As mCAF_XML.CAFObj_ClassIDs)
                mobjObjId_Type = value
            End Set
        End Property

        Public Property ObjectIdentifierIdx As Integer
            Get
                ObjectIdentifierIdx = mintObjId_Idx
            End Get
            Set(value As Integer)
                mintObjId_Idx = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Codes stored in Load_Result. CommomError is the starting value of each load; FileNotFound,
    ''' CAFIsCorrupted and NoControllerAssigned are set by the loading steps; OK is set only after a
    ''' complete load.
    ''' </summary>
    Public Enum LoadCAFResults
        OK = 0
        CommomError = 1
        FileNotFound = 2
        CAFIsCorrupted = 3
        CCTDictionaryIsMissing = 4
        NoControllerAssigned = 5
    End Enum

    ''' <summary>
    ''' Unit systems a CAF can be set up with, read into the UnitSet property during loading.
    ''' </summary>
    Public Enum UnitSets
        Imperial = 0
        Metric = 1
    End Enum
#End Region 'Local classes

#Region "Local types"

    ''' <summary>
    ''' Short per-device record with the object ID, the FC-bus and SA-bus addresses, the hardware
    ''' type, the model, an SA-bus flag, the class ID, the name and a project database device ID.
    ''' </summary>
    Public Structure DeviceInfoShort
        Dim BOId As Integer
        Dim FCBusAddr As Integer
        Dim SABusAddr As Integer
        Dim DevType As HWDevice.HWTypes
        Dim ModelName As Definitions.DevModelNames
        Dim HasSABus As Boolean
        Dim ClassID As Integer
        Dim Name As String
        Dim PrjDB_DeviceId As Integer

    End Structure

#End Region 'Local types


End Class
