''' <summary>
''' Holds the details of a device-type hardware entry; it is the record that HWDevice casts its
''' Details to when tagged Device. System.ComponentModel attributes shape how a property grid shows
''' it: Browsable(False) hides the reference, model-ID and BOId members, and ReadOnly(True) shows
''' the rest without allowing edits. The Definitions object passed to the constructor is kept and
''' used only to translate between the model-name enum and its display text. It must therefore be
''' non-Nothing before ModelNameDisplay is read or written.
''' </summary>
Public Class HWDevice_Dev
    ''' <summary>
    ''' Read only by ModelNameDisplay, in both directions.
    ''' </summary>
    Private mobjDefs As Definitions
    Private mstrItemReference As String = ""                    ' 8-1/1234_0
    Private mstrParentItemReference As String = ""              ' 8-1/1234
    ''' <summary>
    ''' The enum ID and the free-text ModelName below are separate fields; setting one does not
    ''' update the other.
    ''' </summary>
    Private menuModelName As Definitions.DevModelNames = Definitions.DevModelNames.Unknown
    Private m_ModelName As String = ""
    Private mintMACAddress As Integer = 0
    Private mintBOId As Integer = 0
    Private mstrName As String = ""
    Private mstrDescription As String = ""

    Public Sub New(ByRef EasyCaf_Definitions As Definitions)
        Try
            ' Only stores the reference; a Nothing argument is accepted here and fails later, when
            ' ModelNameDisplay dereferences it outside any Try.
            mobjDefs = EasyCaf_Definitions

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try
    End Sub

#Region "Properties"

    <System.ComponentModel.Browsable(False)>
    Public Property ItemReference() As String
        Get
            Return Me.mstrItemReference
        End Get
        Set(value As String)
            mstrItemReference = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property ParentItemReference() As String
        Get
            Return Me.mstrParentItemReference
        End Get
        Set(value As String)
            mstrParentItemReference = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property ModelNameID() As Definitions.DevModelNames
        Get
            Return Me.menuModelName
        End Get
        Set(value As Definitions.DevModelNames)
            menuModelName = value
        End Set
    End Property

    <System.ComponentModel.ReadOnly(True)>
    <System.ComponentModel.Category("Misc")>
    <System.ComponentModel.DisplayName("Model name (display)")>
    <System.ComponentModel.Description("The model name (display) of the device")>
    Public Property ModelNameDisplay() As String
        Get
            ' Computed on every read from the stored enum ID, so it follows ModelNameID rather
            ' than keeping text of its own.
            Return mobjDefs.Device_GetModelName_Display(Me.menuModelName)
        End Get
        Set(value As String)
            ' Writing text replaces the stored enum ID with whatever
            ' Device_GetModelNameID_ByModelName returns for that text; ModelName is left
            ' untouched.
            menuModelName = mobjDefs.Device_GetModelNameID_ByModelName(value)
        End Set
    End Property

    <System.ComponentModel.ReadOnly(True)>
    <System.ComponentModel.Category("Misc")>
    <System.ComponentModel.DisplayName("Model name")>
    <System.ComponentModel.Description("The model name of the device")>
    Public Property ModelName() As String
        Get
            Return Me.m_ModelName
        End Get
        Set(value As String)
            Me.m_ModelName = value
        End Set
    End Property

    <System.ComponentModel.ReadOnly(True)>
    <System.ComponentModel.Category("Misc")>
    <System.ComponentModel.DisplayName("MAC Address")>
    <System.ComponentModel.Description("The bus address of the device")>
    Public Property MACAddress() As Integer
        Get
            ' HWDevice reads this value as the MAC address and, except for the record with
            ' reference "8-1", as the bus address.
            Return Me.mintMACAddress
        End Get
        Set(value As Integer)
            mintMACAddress = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property BOId() As Integer
        Get
            Return Me.mintBOId
        End Get
        Set(value As Integer)
            mintBOId = value
        End Set
    End Property

    <System.ComponentModel.ReadOnly(True)>
    <System.ComponentModel.Category("Misc")>
    <System.ComponentModel.DisplayName("BACnet Object Id")>
    <System.ComponentModel.Description("The Bacnet object ID of the device (only for the Master device))")>
    Public ReadOnly Property BACnetObjectId() As String
        Get
            ' The default shown for every record other than the one with reference "8-1".
            Dim retVal As String = "---"

            Try
                If mstrItemReference = "8-1" Then
                    ' Example: ItemReference "8-1" with BOId 42 shows "42"; "8-1/575_1" with the
                    ' same BOId shows "---".
                    retVal = CStr(Me.mintBOId)
                End If

            Catch ex As Exception
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
            End Try

            Return retVal
        End Get
    End Property

    <System.ComponentModel.ReadOnly(True)>
    <System.ComponentModel.Category("Misc")>
    <System.ComponentModel.DisplayName("Name")>
    <System.ComponentModel.Description("The name of the device")>
    Public Property Name() As String
        Get
            Return Me.mstrName
        End Get
        Set(value As String)
            Me.mstrName = value
        End Set
    End Property

    <System.ComponentModel.ReadOnly(True)>
    <System.ComponentModel.Category("Misc")>
    <System.ComponentModel.DisplayName("Description")>
    <System.ComponentModel.Description("The description of the bus")>
    Public Property Description() As String
        Get
            Return Me.mstrDescription
        End Get
        Set(value As String)
            Me.mstrDescription = value
        End Set
    End Property

#End Region


#Region "Local error handling"
    Private Sub ErrHnd(ByVal txt1 As String, ByVal Method As String, ByVal Message As String)
        ' Shows "Error: 'message'" and, on the next line, "in Class\Method" in a plain modal box;
        ' execution then continues after the Catch that called it.
        MsgBox("Error: '" & Message & "'" & vbCrLf & "in " & txt1 & "\" & Method)
    End Sub
#End Region

End Class
