''' <summary>
''' Holds one object property's identity and its read, write and command results, turning XML
''' response strings into a display value and status text. Assigning Read_Response, Write_Response
''' or Command_Response runs the matching parser at once, and that parser writes PropertyValue and
''' the matching status property. PropertyDataType and PropertyEnumSet_ID must therefore be set
''' before a read response is assigned. ObjectType_ID, ObjectType and ObjectInstance are filled
''' lazily by splitting AttributeName at the colon whenever their backing fields still hold unset
''' values, and Reference joins the type id and instance into a colon-prefixed key. Exceptions from
''' the parsers are caught and passed to ErrHnd rather than thrown.
''' </summary>
Public Class ClsObjectInfo
    ''' <summary>
    ''' Separates the object type from the instance in AttributeName, and joins the parts of
    ''' Reference and of decoded STRUCT values.
    ''' </summary>
    Private Const _DELIMITER As String = ":"

    ''' <summary>
    ''' Every string starts empty, so the parsers' ToUpper and Length calls never meet Nothing.
    ''' ObjectType_ID keeps its field initializer of -1, so its first read parses AttributeName.
    ''' </summary>
    Sub New()

        Me.ObjectReference = String.Empty
        Me.ObjectName = String.Empty
        Me.ObjectDescription = String.Empty
        Me.AttributeName = String.Empty
        Me.PropertyID = 0
        Me.PropertyDataType = String.Empty
        Me.PropertyValue = String.Empty
        Me.PropertyDisplayName = String.Empty
        Me.PropertyEnumSet_ID = 0
        Me.IsReady = False
        Me.Read_StatusResult = String.Empty
        Me.Write_StatusResult = String.Empty
        Me.Command_StatusResult = String.Empty
        Me.ClassId = 0
    End Sub

    Public Property ObjectReference As String
    Public Property ObjectName As String
    Public Property ObjectDescription As String
    Public Property AttributeName As String
    Public Property PropertyID As Integer
    Public Property PropertyDataType As String
    Public Property PropertyValue As String
    Public Property PropertyDisplayName As String
    ''' <summary>
    ''' This is the expected enum set for ENUM reads. A read from a different set overwrites it with
    ''' the device's set id.
    ''' </summary>
    Public Property PropertyEnumSet_ID As Integer
    Public Property IsReady As Boolean
    Public Property Read_StatusResult As String
    Public Property Write_StatusResult As String
    Public Property Command_StatusResult As String
    Public Property ClassId As Integer
    Public Property ObjectType_ID As Integer
        Get
            ' A negative backing value means the value is not yet parsed. If AttributeName has no
            ' colon, the value stays -1 and the split is retried on every get.
            If _ObjectType_ID < 0 Then
                _ObjectType_ID = -1
                Me.GetValuesFromAttributeName()
            End If
            Return _ObjectType_ID
        End Get
        Set(value As Integer)
            _ObjectType_ID = value
        End Set
    End Property
    Public Property ObjectType As String
        Get
            If String.IsNullOrEmpty(_ObjectType) Then
                ' An empty type name triggers a parse. The type id is reset as well, so both
                ' values come from the same split.
                _ObjectType_ID = -1
                Me.GetValuesFromAttributeName()
            End If
            Return _ObjectType
        End Get
        Set(value As String)
            _ObjectType = value
        End Set
    End Property
    Public Property ObjectInstance As Integer
        Get
            ' Instance numbers start at 1, so any lower value counts as unparsed and triggers the
            ' split again.
            If _ObjectInstance < 1 Then
                _ObjectInstance = 0
                Me.GetValuesFromAttributeName()
            End If
            Return _ObjectInstance
        End Get
        Set(value As Integer)
            _ObjectInstance = value
        End Set
    End Property

    ''' <summary>
    ''' These initial values of -1, empty and 0 are the "not yet parsed" markers that the getters
    ''' above test.
    ''' </summary>
    Private _ObjectType_ID As Integer = -1
    Private _ObjectType As String = ""
    Private _ObjectInstance As Integer = 0
    Private _Read_Response As String = String.Empty
    Public Property Read_Response As String
        Get
            Return _Read_Response
        End Get
        Set(value As String)
            _Read_Response = value
            ' Parsing happens in the setter, so assigning the same string again parses it again
            ' and resets PropertyValue.
            Me.GetPropertyValueFromReadResponse()
        End Set
    End Property
    Private _Write_Response As String = String.Empty
    Public Property Write_Response As String
        Get
            Return _Write_Response
        End Get
        Set(value As String)
            _Write_Response = value
            Me.GetStatusResultFromWriteResponse()
        End Set
    End Property
    Private _Command_Response As String = String.Empty
    Public Property Command_Response As String
        Get
            Return _Command_Response
        End Get
        Set(value As String)
            _Command_Response = value
            Me.GetStatusResultFromCommandResponse()
        End Set
    End Property
    Private _Reference As String = String.Empty
    Public ReadOnly Property Reference As String
        Get
            _Reference = String.Empty
            ' Both parts must be valid; for example, type id 2 and instance 3 give ":2:3", and
            ' otherwise the result is empty. Reading either part can itself trigger the lazy
            ' AttributeName parse.
            If Me.ObjectType_ID >= 0 And Me.ObjectInstance > 0 Then
                _Reference = _DELIMITER + Me.ObjectType_ID.ToString() + _DELIMITER + Me.ObjectInstance.ToString()
            End If
            Return _Reference
        End Get
    End Property

    Private Sub GetPropertyValueFromReadResponse()
        Try
            If Not String.IsNullOrEmpty(_Read_Response) Then
                Dim ReadResponse As New Xml.XmlDocument
                ' With no resolver, LoadXml does not fetch external DTDs or entities named in the
                ' response text.
                ReadResponse.XmlResolver = Nothing
                ReadResponse.LoadXml(_Read_Response)
                ' A StatusResult element marks an error-style reply. Only the Name
                ' EXCEPTION_DETECTED changes state here; any other Name leaves PropertyValue and
                ' Read_StatusResult as they were.
                Dim ReadResponseNode As Xml.XmlNode = ReadResponse.SelectSingleNode("/Response/StatusResult")
                If ReadResponseNode IsNot Nothing Then
                    Dim Attr As Xml.XmlAttribute = ReadResponseNode.Attributes("Name")
                    If Attr IsNot Nothing AndAlso Attr.InnerText.ToUpper = "EXCEPTION_DETECTED" Then
                        Dim ErrAttr As Xml.XmlAttribute = ReadResponseNode.Attributes("Code")
                        If ErrAttr IsNot Nothing Then
                            Me.PropertyValue = "<Read Error>"
                            Me.Read_StatusResult = "ERROR " & ErrAttr.InnerText
                        Else
                            Me.PropertyValue = "<Read Error>"
                            Me.Read_StatusResult = "ERROR"
                        End If
                    End If
                Else
                    ' Otherwise the value lies under the first item's object element, and each of
                    ' its child nodes adds one piece.
                    Dim ValueNode As Xml.XmlNode = ReadResponse.SelectSingleNode("/Response/items/item/object")
                    If ValueNode IsNot Nothing Then
                        If ValueNode.HasChildNodes Then
                            Dim Value As String = ""
                            For Each childNode As Xml.XmlNode In ValueNode.ChildNodes
                                ' Pieces are joined with ", ", so two BOOLEAN children "true" and
                                ' "false" give "1, 0".
                                If Not String.IsNullOrEmpty(Value) Then
                                    Value += ", "
                                End If
                                Select Case Me.PropertyDataType.ToUpper
                                    Case "ENUM"
                                        Value += childNode.InnerText
                                        ' The set attribute sits on the first child of this
                                        ' child's first child. On a mismatch, a message is stored
                                        ' and the device's set id is adopted, so a later read from
                                        ' the same set reports OK.
                                        If childNode.HasChildNodes Then
                                            If Not childNode.FirstChild Is Nothing Then
                                                Dim enumNode As Xml.XmlNode = childNode.FirstChild
                                                If enumNode.HasChildNodes Then
                                                    Dim Attr As Xml.XmlAttribute = enumNode.FirstChild.Attributes("set")
                                                    If Attr IsNot Nothing Then
                                                        If Me.PropertyEnumSet_ID = GetInt(Attr.Value, 0, 0) Then
                                                            Me.Read_StatusResult = "OK"
                                                        Else
                                                            Me.Read_StatusResult = "<EnumSet form Device do not match the one of the Custom View Column>"
                                                            Me.PropertyEnumSet_ID = GetInt(Attr.Value, 0, 0)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Case "BOOLEAN"
                                        ' Any text other than TRUE, in any case, becomes 0.
                                        If childNode.InnerText.ToUpper = "TRUE" Then
                                            Value += "1"
                                        Else
                                            Value += "0"
                                        End If
                                        Me.Read_StatusResult = "OK"
                                    Case "STRUCT"
                                        ' Only an object whose first child carries the id compared
                                        ' here is decoded. Other STRUCT values add nothing beyond
                                        ' a possible separator.
                                        If ValueNode.FirstChild.Attributes("id").InnerText = "748" Then
                                            Dim listNode As Xml.XmlNode = ReadResponse.SelectSingleNode("/Response/items/item/object/property/data/list")
                                            If listNode IsNot Nothing AndAlso listNode.HasChildNodes Then
                                                ' The device number comes from the last list entry.
                                                ' The token comes from the first entry's first
                                                ' child: its id is looked up through
                                                ' ClsEnum.GetEnumText with 508, and its text must be
                                                ' numeric. For example, device 4, token text T and
                                                ' enable 1 give "Device:4|T:1". OK is set only when
                                                ' the whole chain succeeds.
                                                Dim deviceValue As String = listNode.LastChild.FirstChild.InnerText
                                                If IsNumeric(deviceValue) Then
                                                    Value += "Device" + _DELIMITER + deviceValue
                                                    Dim peerToPeerTokenValue As String = listNode.FirstChild.FirstChild.Attributes("id").InnerText
                                                    If (IsNumeric(peerToPeerTokenValue)) Then
                                                        Dim peerToPeerTokenText As String = ClsEnum.GetEnumText(508, Integer.Parse(peerToPeerTokenValue))
                                                        Dim peerToPeerEnableText As String = listNode.FirstChild.FirstChild.InnerText
                                                        If peerToPeerTokenText.Length > 0 AndAlso IsNumeric(peerToPeerEnableText) Then
                                                            Value += "|" + peerToPeerTokenText + _DELIMITER + peerToPeerEnableText
                                                            Me.Read_StatusResult = "OK"
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' An absent or empty list replaces the whole value,
                                                ' including any earlier pieces, with a fixed
                                                ' default.
                                                Value = "Device:1|Peer to Peer Disabled:1"
                                                Me.Read_StatusResult = "OK"
                                            End If
                                        End If
                                    Case Else
                                        Value += childNode.InnerText
                                        Me.Read_StatusResult = "OK"
                                End Select
                                ' This is assigned inside the loop, so PropertyValue holds the
                                ' pieces joined so far and ends with the full list.
                                Me.PropertyValue = Value
                            Next
                        End If
                    Else
                        ' A reply with neither a StatusResult nor an object element is treated as
                        ' a read error.
                        Me.PropertyValue = "<Read Error>"
                        Me.Read_StatusResult = "ERROR"
                    End If
                End If
            End If
        Catch ex As Exception
            ' Malformed XML, or a missing node or attribute dereferenced above, ends up here. The
            ' error is reported with the class and method names, and the properties keep whatever
            ' was set before the failure.
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' For example, "AV:3" gives the type "AV", the type id from GetObjectType_ID("AV") and the
    ''' instance from GetInt("3", 0, 0). Any parts after the second are ignored, and without a colon
    ''' nothing changes.
    ''' </summary>
    Private Sub GetValuesFromAttributeName()
        If Me.AttributeName.Length > 0 Then
            If InStr(Me.AttributeName, _DELIMITER, CompareMethod.Text) > 0 Then
                Dim attributeArray As String() = Split(Me.AttributeName, _DELIMITER)
                If attributeArray.GetUpperBound(0) > 0 Then
                    Me._ObjectType_ID = GetObjectType_ID(attributeArray(0))
                    Me._ObjectType = attributeArray(0)
                    Me._ObjectInstance = GetInt(attributeArray(1), 0, 0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A Name of OK, in any case, marks success and leaves PropertyValue alone. Any other Name, or
    ''' no StatusResult element, sets the write-error marker and appends the Code attribute when
    ''' present, as in "ERROR 5".
    ''' </summary>
    Private Sub GetStatusResultFromWriteResponse()
        Try
            If Not String.IsNullOrEmpty(_Write_Response) Then
                Dim WriteResponse As New Xml.XmlDocument
                WriteResponse.XmlResolver = Nothing
                WriteResponse.LoadXml(_Write_Response)
                Dim StatusResultNode As Xml.XmlNode = WriteResponse.SelectSingleNode("/Response/StatusResult")
                If StatusResultNode IsNot Nothing Then
                    Dim CodeAttr As Xml.XmlAttribute = StatusResultNode.Attributes("Name")
                    If CodeAttr IsNot Nothing AndAlso CodeAttr.InnerText.ToUpper = "OK" Then
                        Me.Write_StatusResult = "OK"
                    Else
                        Dim ErrorCodeAttr As Xml.XmlAttribute = StatusResultNode.Attributes("Code")
                        If ErrorCodeAttr IsNot Nothing Then
                            Me.PropertyValue = "<Write Error>"
                            Me.Write_StatusResult = "ERROR " & ErrorCodeAttr.InnerText
                        Else
                            Me.PropertyValue = "<Write Error>"
                            Me.Write_StatusResult = "ERROR"
                        End If
                    End If
                Else
                    Me.PropertyValue = "<Write Error>"
                    Me.Write_StatusResult = "ERROR"
                End If
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Success requires the command element's userId attribute to equal the literal compared below.
    ''' Otherwise the same error pattern as for writes applies, with Code appended when present.
    ''' </summary>
    Private Sub GetStatusResultFromCommandResponse()
        Try
            If Not String.IsNullOrEmpty(_Command_Response) Then
                Dim CommandResponse As New Xml.XmlDocument
                CommandResponse.XmlResolver = Nothing
                CommandResponse.LoadXml(_Command_Response)
                Dim StatusResultNode As Xml.XmlNode = CommandResponse.SelectSingleNode("/Response/command")
                If StatusResultNode IsNot Nothing Then
                    Dim CodeAttr As Xml.XmlAttribute = StatusResultNode.Attributes("userId")
                    If CodeAttr IsNot Nothing AndAlso CodeAttr.InnerText.ToUpper = "5651" Then
                        Me.Command_StatusResult = "OK"
                    Else
                        Dim ErrorCodeAttr As Xml.XmlAttribute = StatusResultNode.Attributes("Code")
                        If ErrorCodeAttr IsNot Nothing Then
                            Me.PropertyValue = "<Command Error>"
                            Me.Command_StatusResult = "ERROR " & ErrorCodeAttr.InnerText
                        Else
                            Me.PropertyValue = "<Command Error>"
                            Me.Command_StatusResult = "ERROR"
                        End If
                    End If
                Else
                    Me.PropertyValue = "<Command Error>"
                    Me.Command_StatusResult = "ERROR"
                End If
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

End Class
