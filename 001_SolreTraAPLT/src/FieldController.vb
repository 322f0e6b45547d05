' Holds settings, device data and work status for one field controller. A constructor seeds
' defaults, and the variant given a check-out flag also queues upload operations in Operations.
' populateDeviceData then fills device details from an application check-out XML document and
' picks the MAC address from the trunk number. The status, progress and command-state properties
' are plain holders that callers write and read. Most properties are thin wrappers over the
' private backing fields declared at the end of the class.
Imports System.Xml
Imports SolreTra.Garvevex.ObjectLinkage
Imports SolreTra.Tools.Garvevex.Constants.SystemObjects
Imports SolreTra.Tools.Garvevex.Constants
Imports SolreTra.Garvevex.BasicServices
Imports SolreTra.Garvevex.MceMessaging
Imports SolreTra.Tools.Garvevex.DeviceLoading

Public Class FieldController
#Region "Public Properties"
    ''' <summary>
    ''' network controller reference
    ''' </summary>
    ''' <value>
    ''' string containing current reference
    ''' </value>
    Public Property Reference As String
        Get
            Return _Reference
        End Get
        Set(ByVal value As String)
            _Reference = value
        End Set
    End Property

    ''' <summary>
    ''' Partial Reference without Network Engine. Excludes Reference Graphics.[@Name]
    ''' </summary>
    Public ReadOnly Property PartialReference As String
        Get
            ' Returns the second '/'-separated segment of Reference, e.g. "NET1/FC3/Graphics"
            ' gives "FC3". A Nothing Reference yields Nothing, while a reference with no '/' makes
            ' the index throw.
            Return Reference?.Split("/"c)(1)
        End Get
    End Property

    ''' <summary>
    ''' FC name property. Description in Garvevex.
    ''' </summary>
    ''' <value>
    ''' controller name. Description in Garvevex. String.
    ''' </value>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' FC MAC address
    ''' </summary>
    ''' <value>
    ''' controller MAC address
    ''' </value>
    Public Property MacAddress As UInt32
        Get
            Return _MacAddress
        End Get
        Set(ByVal value As UInt32)
            _MacAddress = value
        End Set
    End Property

    ''' <summary>
    ''' FC instance property. Same as upon in Garvevex.
    ''' </summary>
    ''' <value>
    ''' controller instance. UInt32.
    ''' </value>
    Public Property InstanceNumber As UInt32
        Get
            Return _InstanceNumber
        End Get
        Set(ByVal value As UInt32)
            _InstanceNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Controller Number property
    ''' </summary>
    ''' <value>
    ''' String containing controller number 
    ''' </value>
    Public Property ControllerNumber As String
        Get
            Return _ControllerNumber
        End Get
        Set(ByVal value As String)
            _ControllerNumber = value
        End Set
    End Property

    Public Property DHCPenabled As Boolean
        Get
            Return _DHCPenabled
        End Get
        Set(ByVal value As Boolean)
            _DHCPenabled = value
        End Set
    End Property

    Public Property IpAddress As String
        Get
            Return _IpAddress
        End Get
        Set(ByVal value As String)
            _IpAddress = value
        End Set
    End Property

    Public Property IpMask As String
        Get
            Return _IpMask
        End Get
        Set(ByVal value As String)
            _IpMask = value
        End Set
    End Property

    Public Property IpRouter As String
        Get
            Return _IpRouter
        End Get
        Set(ByVal value As String)
            _IpRouter = value
        End Set
    End Property

    Public Property ClassId As String
        Get
            Return _ClassId
        End Get
        Set(ByVal value As String)
            _ClassId = value
        End Set
    End Property

    Public Property ModelName As String
        Get
            Return _ModelName
        End Get
        Set(ByVal value As String)
            _ModelName = value
        End Set
    End Property

    Public Property ACSVersion As String
        Get
            Return _ACSVersion
        End Get
        Set(ByVal value As String)
            _ACSVersion = value
        End Set
    End Property

    Public Property DMCSVersion As String
        Get
            Return _DMCSVersion
        End Get
        Set(ByVal value As String)
            _DMCSVersion = value
        End Set
    End Property

    Public Property ResourceFileLocation As String
        Get
            Return _ResourceFileLocation
        End Get
        Set(ByVal value As String)
            _ResourceFileLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Elapsed percent property
    ''' </summary>
    Public Property Progress As UShort
        Get
            Return _Progress
        End Get
        Set(ByVal value As UShort)
            _Progress = value
        End Set
    End Property

    Public Property StatusString As String
        Get
            Return _StatusString
        End Get
        Set(ByVal value As String)
            _StatusString = value
        End Set
    End Property

    Public Property StatusMessage As String
        Get
            Return _StatusMessage
        End Get
        Set(ByVal value As String)
            _StatusMessage = value
        End Set
    End Property

    Public Property StatusEnumValue As UShort
        Get
            Return _StatusEnumValue
        End Get
        Set(ByVal value As UShort)
            _StatusEnumValue = value
        End Set
    End Property

    Public Property CommandState As CCTCOMMANDSTATE
        Get
            Return _CommandState
        End Get
        Set(ByVal value As CCTCOMMANDSTATE)
            _CommandState = value
        End Set
    End Property

    ''' <summary>
    ''' status of work done on Field Controller property
    ''' </summary>
    Public Property Completed As Boolean
        Get
            Return _Completed
        End Get
        Set(ByVal value As Boolean)
            _Completed = value
        End Set
    End Property

    ''' <summary>
    ''' status of completed work on Field Controller property
    ''' </summary>
    Public Property CompletedStatus As CCTCOMMANDSTATE
        Get
            Return _CompletedStatus
        End Get
        Set(ByVal value As CCTCOMMANDSTATE)
            _CompletedStatus = value
        End Set
    End Property

    ''' <summary>
    ''' operation list for Field Controller property
    ''' </summary>
    Public Property Operations As List(Of OperationType)
        Get
            Return _Operations
        End Get
        Set(ByVal value As List(Of OperationType))
            _Operations = value
        End Set
    End Property

    ''' <summary>
    ''' operation property
    ''' </summary>
    Public Property OperationType As OperationType
        Get
            Return _OperationType
        End Get
        Set(ByVal value As OperationType)
            _OperationType = value
        End Set
    End Property

    ''' <summary>
    ''' activate Switchover
    ''' </summary>
    Public Property SwitchoverNow As Boolean
        Get
            Return _SwitchoverNow
        End Get
        Set(ByVal value As Boolean)
            _SwitchoverNow = value
        End Set
    End Property

    ''' <summary>
    ''' logic property
    ''' </summary>
    Public Property EnableLogic As Boolean?
        Get
            Return _EnableLogic
        End Get
        Set(ByVal value As Boolean?)
            _EnableLogic = value
        End Set
    End Property

    ''' <summary>
    ''' property specifying if check-out file exists
    ''' </summary>
    ''' <returns>
    ''' if check-out file exists
    ''' </returns>
    Public Property CheckoutFileExists As Boolean
        Get
            Return _CheckoutFileExists
        End Get
        Set(ByVal value As Boolean)
            _CheckoutFileExists = value
        End Set
    End Property

    ''' <summary>
    ''' Property specifing if the FC operation list contains only Application Update
    ''' </summary>
    Public ReadOnly Property ApplicationDownloadOnly() As Boolean
        Get
            ' True exactly when Operations is empty. The primary OperationType is held separately
            ' and is not counted, so after the constructor that calls AddFilesToUpload this reads
            ' False until a caller empties the list.
            If Operations.Count = 0 Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region

#Region "Constants"
    ''' <summary>
    ''' Kept as a string, not a UInt32 like InstanceNumber, so comparing it with InstanceNumber
    ''' needs a conversion.
    ''' </summary>
    Public Const WildcardInstanceId As String = "4194303"
#End Region

#Region "Constructors"
    ''' <summary>
    ''' MAC value given to controllers without a bus address: the reference-only constructor uses
    ''' it, and so does populateDeviceData when the trunk number marks an IP controller.
    ''' </summary>
    Private Const DefaultMacAddress As UInt32 = 4

    ''' <summary>
    ''' Writes the identity fields straight to their backing fields, then sets the defaults shared
    ''' by the parameterized constructors: empty status text, DHCP on, application transfer as the
    ''' operation, an empty operation list, and switchover and logic on. It queues no uploads, so
    ''' ApplicationDownloadOnly starts True.
    ''' </summary>
    Public Sub New(ByVal reference As String, ByVal macAddress As UInt32, instanceNumber As UInt32, modelName As String, classid As String, resourceFileLocation As String)
        Me._Reference = reference
        Me._MacAddress = macAddress
        Me._InstanceNumber = instanceNumber
        Me._ModelName = modelName
        Me._ClassId = classid
        Me._ResourceFileLocation = resourceFileLocation
        StatusString = String.Empty
        StatusMessage = String.Empty
        DHCPenabled = True
        OperationType = OperationType.TransferApplicationToDevice
        Operations = New List(Of OperationType)
        SwitchoverNow = True
        EnableLogic = True
    End Sub

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Instance number and model name stay at their defaults until populateDeviceData fills them,
    ''' and the MAC address starts at DefaultMacAddress.
    ''' </summary>
    Public Sub New(ByVal reference As String, ByVal classid As String, resourceFileLocation As String)
        Me._Reference = reference
        Me._ClassId = classid
        Me._ResourceFileLocation = resourceFileLocation
        StatusString = String.Empty
        StatusMessage = String.Empty
        DHCPenabled = True
        MacAddress = DefaultMacAddress
        OperationType = OperationType.TransferApplicationToDevice
        Operations = New List(Of OperationType)
        SwitchoverNow = True
        EnableLogic = True
    End Sub

    ''' <summary>
    ''' ResourceFileLocation is cleared rather than taken from a parameter, and the operation list
    ''' is filled at once instead of being left empty.
    ''' </summary>
    Public Sub New(ByVal reference As String, ByVal macAddress As UInt32, instanceNumber As UInt32, modelName As String, classid As String, checkoutExists As Boolean)
        Me._Reference = reference
        Me._MacAddress = macAddress
        Me._InstanceNumber = instanceNumber
        Me._ModelName = modelName
        Me._ClassId = classid
        'this is only used when reference is given by user
        'check-out is used when reference is given in the tool button and we get resource file location from the reference
        Me.ResourceFileLocation = Nothing
        StatusString = String.Empty
        StatusMessage = String.Empty
        DHCPenabled = True
        OperationType = OperationType.TransferApplicationToDevice
        Operations = New List(Of OperationType)
        SwitchoverNow = True
        EnableLogic = True
        ' Must be set before AddFilesToUpload, which reads it to decide whether the check-out
        ' upload is queued. In the other order the flag would still be False there and the
        ' check-out upload would be skipped.
        Me.CheckoutFileExists = checkoutExists
        AddFilesToUpload()
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Parses Application checkout file for important device data.
    ''' </summary>
    ''' <param name="controllerReference">
    ''' network controller reference string
    ''' </param>
    ''' <param name="caf">
    ''' Application checkout file.XmlDocument.
    ''' </param>
    ''' <returns>
    ''' OK if the gathering of data succeeded,
    ''' expection thrown otherwise.Status.
    ''' </returns>
    Public Function populateDeviceData(ByVal controllerReference As String, ByVal caf As XmlDocument, trunkNumber As UInt32) As Status

        ' Walks the children of the document's first child's first child. Each one must carry a
        ' numeric id attribute that fits in a UShort, since a missing attribute or an unparsable
        ' value throws and stops the method before the MAC step.
        Dim nodeList As XmlNodeList = caf.FirstChild.FirstChild.ChildNodes
        Dim singleProperty As XmlNode
        Dim pid As ClassAttr
        For Each singleProperty In nodeList
            pid = CType(UShort.Parse(singleProperty.Attributes("id").Value), ClassAttr)
            Select Case pid
                Case ClassAttr.ACS_VERSION_ATTR
                    ACSVersion = singleProperty.InnerText
                Case ClassAttr.DMCS_VERSION_ATTR
                    DMCSVersion = singleProperty.InnerText
                Case ClassAttr.OBJECT_IDENTIFIER_ATTR ' uint
                    InstanceNumber = UInt32.Parse(singleProperty.InnerText)
                Case ClassAttr.USER_NAME_ATTR ' string
                    Name = singleProperty.InnerText
                Case ClassAttr.DHCP_ENABLED_ATTR ' bool
                    ' Only the exact texts "1" and "true" count as enabled; "True", "0" or an
                    ' empty element all give False.
                    DHCPenabled = ((singleProperty.InnerText = "1") OrElse (singleProperty.InnerText = "true"))
                Case ClassAttr.IP_ADDRESS_ATTR ' string
                    ' The three IP settings keep the whole element markup (OuterXml), tags and
                    ' attributes included, unlike the other fields, which keep only the inner
                    ' text.
                    IpAddress = singleProperty.OuterXml
                Case ClassAttr.IP_MASK_ATTR ' string
                    IpMask = singleProperty.OuterXml
                Case ClassAttr.IP_ROUTER_ADDRESS_ATTR ' string
                    IpRouter = singleProperty.OuterXml
                Case ClassAttr.CONTROLLER_NUMBER_ATTR ' string
                    ControllerNumber = singleProperty.InnerText
                Case ClassAttr.MODEL_NAME_ATTR ' string
                    ModelName = singleProperty.InnerText
                ' Unrecognized ids are ignored, and properties whose id never appears keep their
                ' previous values.
                Case Else
            End Select
        Next

        'IF IP Controller set MAC address to DefaultMacAddress
        If IsIp(trunkNumber) Then
            MacAddress = DefaultMacAddress
        Else
            Dim fcBusMacAddress As UInt32? = GetFcBusMacAddress(caf)
            If Not fcBusMacAddress.HasValue Then
                ' Returns without setting MacAddress, but the properties read in the loop above
                ' have already been updated.
                Return Status.INVALID_ATTR_NO
            End If
            MacAddress = fcBusMacAddress.Value
        End If
        Return Status.OK
    End Function

    Private Function IsIp(ByVal trunkNumber As UInt32) As Boolean
        Return (trunkNumber = 0)
    End Function

    Private Function GetFcBusMacAddress(caf As XmlDocument) As UInt32?
        ' The XPath needs a prefix bound to the namespace of the document's first child, because
        ' elements in a default namespace would not match an unprefixed name.
        Dim xnm As New XmlNamespaceManager(caf.NameTable)
        xnm.AddNamespace("jalberio", caf.FirstChild.NamespaceURI)
        ' Finds every property element with id 2858 at any depth. The loop keeps the first one
        ' whose parent matches both attributes and parses its text as the MAC, e.g. inner text
        ' "12" gives 12. A parent lacking either attribute makes the check throw.
        Dim mapPropertyNodeList As XmlNodeList = caf.SelectNodes("//jalberio:property[@id='2858']", xnm)
        Dim singleNode As XmlNode
        For Each singleNode In mapPropertyNodeList
            If singleNode.ParentNode.Attributes("classid").Value = "307" AndAlso 'Map Device Network Object
               singleNode.ParentNode.Attributes("objectid").Value = "1" Then
                Return UInt32.Parse(singleNode.InnerText)
            End If
        Next
        ' No matching node gives an empty UInt32?, which populateDeviceData reports as
        ' INVALID_ATTR_NO.
        Return Nothing
    End Function

    ''' <summary>
    ''' add all Field Controller's files to be uploaded to the Operation File
    ''' </summary>
    Friend Sub AddFilesToUpload()
        ' Appends rather than replaces, so each call adds the PSS and application uploads again.
        ' The check-out upload follows only when CheckoutFileExists is already True.
        Operations.Add(OperationType.UploadPssFiles)
        Operations.Add(OperationType.UploadApplication)
        If CheckoutFileExists Then
             Operations.Add(OperationType.UploadCheckoutFile)
        End If
    End Sub
#End Region


#Region "Underlying Data members"
    Private _Reference As String
    Private _Name As String
    Private _MacAddress As UInt32
    Private _InstanceNumber As UInt32
    Private _ControllerNumber As String
    Private _DHCPenabled As Boolean
    Private _IpAddress As String
    Private _IpMask As String
    Private _IpRouter As String
    Private _ClassId As String
    Private _ModelName As String
    Private _ACSVersion As String
    Private _DMCSVersion As String
    Private _ResourceFileLocation As String
    Private _Progress As UShort
    Private _StatusString As String
    Private _StatusMessage As String
    Private _StatusEnumValue As UShort
    Private _CommandState As CCTCOMMANDSTATE
    Private _Completed As Boolean
    Private _CompletedStatus As CCTCOMMANDSTATE
    ''' <summary>
    ''' Nothing under the parameterless constructor; every other constructor creates an empty list.
    ''' </summary>
    Private _Operations As List(Of OperationType)
    Private _OperationType As OperationType
    Private _SwitchoverNow As Boolean
    ''' <summary>
    ''' Nullable: the parameterized constructors start it at True, while the parameterless one
    ''' leaves it Nothing.
    ''' </summary>
    Private _EnableLogic As Boolean?
    Private _CheckoutFileExists As Boolean
#End Region
End Class
