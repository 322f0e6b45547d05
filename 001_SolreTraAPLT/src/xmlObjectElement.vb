' Wraps one caf:object element of an XML document, together with the namespace manager that
' resolves the caf prefix, and reads or rewrites typed values stored under its
' caf:property[@id]/caf:data children. The object's path string comes from Reference. Parent, tree
' level and child lookups all work by cutting that string or by prefix-matching it against @ref
' attributes. Related objects are found by querying the whole owning document for a classid 556 or
' 555 object whose property 3399 or 3672 lists this Reference in an attrref. Getters return a
' fixed default (Nothing, -1, 0, False or Unknown) when the node is absent, and updates only
' rewrite nodes that already exist, returning False otherwise. Every exception is caught and
' passed to ErrHnd, after which the method returns its default.
Imports System.Globalization

Public Class XmlObjectElement
    ''' <summary>
    ''' Every query in the class uses the caf prefix, so this manager must define it; otherwise each
    ''' XPath call throws and the catch blocks return defaults.
    ''' </summary>
    Private mxmlNSpcMgr As System.Xml.XmlNamespaceManager
    ''' <summary>
    ''' The wrapped element. Relative queries such as "caf:property[...]" search its direct
    ''' children, while queries starting with "/" run against the root of the document it belongs
    ''' to.
    ''' </summary>
    Private mxndMe As System.Xml.XmlNode = Nothing
    Public ReadOnly Property Node() As System.Xml.XmlNode
        Get
            Return mxndMe
        End Get
    End Property
    ''' <summary>
    ''' Stores references to the caller's node and manager. Updates made through this wrapper
    ''' therefore change that same document, and wrappers built from its nodes share it.
    ''' </summary>
    Public Sub New(ByRef Node As System.Xml.XmlNode, ByRef NameSpaceMgr As System.Xml.XmlNamespaceManager)
        mxndMe = Node
        mxmlNSpcMgr = NameSpaceMgr
    End Sub
    ''' <summary>
    ''' A missing classid attribute gives GetAttribute an empty string, and CInt("") throws. The
    ''' catch reports this and the -1 default is returned. A node that is not an XmlElement fails
    ''' the same way at the DirectCast.
    ''' </summary>
    Public ReadOnly Property ClassID() As Integer
        Get
            ClassID = -1
            Try

                ClassID = CInt(DirectCast(mxndMe, System.Xml.XmlElement).GetAttribute("classid"))

            Catch ex As Exception
                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Reads the string property ItemReference. A missing property or a failure is turned into "",
    ''' so callers such as GetTreeLevel, XPathLiteral and the attrref queries never receive Nothing
    ''' from here.
    ''' </summary>
    Public ReadOnly Property Reference() As String
        Get
            Reference = ""
            Try

                Reference = GetObject_Property_StringValue(mCAF_XML.CAFObj_PropertyIDs.ItemReference)
                If Reference Is Nothing Then Reference = ""

            Catch ex As Exception
                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End Try
        End Get
    End Property
    Public ReadOnly Property ObjectID() As Integer
        Get
            ObjectID = -1
            Try

                ObjectID = CInt(DirectCast(mxndMe, System.Xml.XmlElement).GetAttribute("objectid"))

            Catch ex As Exception
                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' True when some classid 556 object anywhere in the document has a property 3399 whose array
    ''' contains an attrref equal to this Reference. Only existence is tested;
    ''' GetSensorPrimitiveObject and Get_SensorPrimitive return that object itself.
    ''' </summary>
    Public Function IsInput() As Boolean
        Dim rVal As Boolean = False
        Try

            ' The query goes through OwnerDocument, so it always searches from the document root.
            ' For a node that is itself the XmlDocument, OwnerDocument is Nothing, the call throws
            ' and the catch leaves False.
            Dim InputNode As System.Xml.XmlNode = mxndMe.OwnerDocument _
                .SelectSingleNode("/caf:objects/caf:object[@classid=556 and ./caf:property[@id=3399 and ./caf:data/caf:array/caf:attrref=" & XPathLiteral(Me.Reference) & "]]", mxmlNSpcMgr)
            rVal = Not (InputNode Is Nothing)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Same test as IsInput, but against classid 555 objects and property 3672. The local is named
    ''' InputNode here as well.
    ''' </summary>
    Public Function IsOutput() As Boolean
        Dim rVal As Boolean = False
        Try

            Dim InputNode As System.Xml.XmlNode = mxndMe.OwnerDocument _
                .SelectSingleNode("/caf:objects/caf:object[@classid=555 and ./caf:property[@id=3672 and ./caf:data/caf:array/caf:attrref=" & XPathLiteral(Me.Reference) & "]]", mxmlNSpcMgr)
            rVal = Not (InputNode Is Nothing)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Counts how many times the reference can be shortened before it becomes empty. "A.B.C" goes
    ''' to "A.B", then "A", then "", so the result is 3. "APPLICATIONS/APPLICATION.Root Folder" goes
    ''' to "APPLICATIONS/APPLICATION", then "APPLICATIONS", then "", so it is also 3. An empty
    ''' Reference gives 0.
    ''' </summary>
    Public Function GetTreeLevel() As Integer
        Dim rVal As Integer = -1
        Try

            Dim iCount As Integer = 0
            Dim strRef As String = Me.Reference
            ' The loop always ends, because every call to GetParentReference returns either a
            ' strictly shorter prefix or "". A reference with several slashes and no dot returns
            ' "" after showing an error, so it counts as one level.
            Do While Not String.IsNullOrEmpty(strRef)
                iCount += 1
                strRef = GetParentReference(strRef)
            Loop
            rVal = iCount

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    Public Function GetParentObject() As XmlObjectElement
        Dim rVal As XmlObjectElement = Nothing
        Try

            Dim ParentReference As String = GetParentReference()
            ' With an empty ParentReference the query looks for @ref='', which normally matches
            ' nothing, so a root object yields Nothing here.
            Dim ParentNode As System.Xml.XmlNode = GetObjectNode(ParentReference)
            If ParentNode Is Nothing Then Return rVal
            rVal = New XmlObjectElement(ParentNode, mxmlNSpcMgr)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Public entry point that applies the private path-cutting rule below to this object's own
    ''' Reference.
    ''' </summary>
    Public Function GetParentReference() As String
        Return GetParentReference(Me.Reference)
    End Function
    ''' <summary>
    ''' Removes the last path segment. The last dot is the separator; only when there is no dot at
    ''' all does a single slash act as one. For example, "A.B.C" gives "A.B",
    ''' "APPLICATIONS/APPLICATION" gives "APPLICATIONS", and "X" gives "".
    ''' </summary>
    Private Function GetParentReference(ByVal ParentRef As String) As String
        Dim rVal As String = ""
        Try


            ' InStrRev returns a 1-based position, or 0 when there is no dot, so Left(ParentRef,
            ' iFound - 1) keeps everything before the last dot.
            Dim iFound As Integer = InStrRev(ParentRef, ".")
            If iFound = 0 Then
                Dim iFoundSlash As Integer = InStr(ParentRef, "/")
                'so it must be a root element like "GB_OE_3941.Types"
                'If it is top level objects container, it might look like "APPLICATIONS/APPLICATION.Root Folder.Field Controllers"
                If iFoundSlash = 0 Then Return rVal
                ' When the first and the last slash are at the same position there is exactly one
                ' slash, and the text before it is taken as the parent.
                If InStrRev(ParentRef, "/") = iFoundSlash Then
                    Return Left(ParentRef, iFoundSlash - 1)
                Else
                    ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "No dot, but several slashes, so I don't know what to do for '" & ParentRef & "'")
                    Return rVal
                End If
            End If
            ' A dot always wins over slashes. "APPLICATIONS/APPLICATION.Root" cuts at the dot to
            ' "APPLICATIONS/APPLICATION", and the next call then cuts at the slash.
            Return Left(ParentRef, iFound - 1)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Returns the classid 556 object that lists this Reference in property 3399, or Nothing. If
    ''' several match, SelectSingleNode returns the first in document order.
    ''' </summary>
    Public Function GetSensorPrimitiveObject() As XmlObjectElement
        Dim rVal As XmlObjectElement = Nothing
        Try

            ' Unlike IsInput, the attrref comparison sits outside the property predicate. A
            ' node-set compared to a string is true if any attrref under any property 3399 equals
            ' the literal, so the set of matches is the same.
            Dim xPath As String = "/caf:objects/caf:object[@classid=556 and ./caf:property[@id=3399]/caf:data/caf:array/caf:attrref=" & XPathLiteral(Me.Reference) & "]"
            ' Although this is called on mxndMe, the leading "/" makes the path absolute, so the
            ' search covers the whole document rather than this node's subtree.
            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode(xPath, mxmlNSpcMgr)
            If Not Node Is Nothing Then rVal = New XmlObjectElement(Node, mxmlNSpcMgr)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Counterpart of GetSensorPrimitiveObject, using classid 555 and property 3672, with the same
    ''' first-in-document-order rule.
    ''' </summary>
    Public Function GetControlPointPrimitiveObject() As XmlObjectElement
        Dim rVal As XmlObjectElement = Nothing
        Try

            Dim xPath As String = "/caf:objects/caf:object[@classid=555 and ./caf:property[@id=3672]/caf:data/caf:array/caf:attrref=" & XPathLiteral(Me.Reference) & "]"
            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode(xPath, mxmlNSpcMgr)
            If Not Node Is Nothing Then rVal = New XmlObjectElement(Node, mxmlNSpcMgr)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' The returned list is never Nothing. It is empty when there is no owning document, when
    ''' Reference is empty, when nothing matches, or when the query throws.
    ''' </summary>
    Public Function GetChildObjects() As List(Of XmlObjectElement)
        Dim rVal As New List(Of XmlObjectElement)
        Try

            If mxndMe.OwnerDocument Is Nothing Then Return rVal
            ' Matches every object whose ref attribute begins with this Reference followed by a
            ' dot or a slash. Descendants at any depth are included. An empty Reference returns
            ' an empty list.
            If String.IsNullOrEmpty(Me.Reference) Then Return rVal
            ' Both literals include the separator, so for Reference "A" the refs "A.B", "A.B.C"
            ' and "A/X" match, but "AB" does not.
            Dim Lst As System.Xml.XmlNodeList = mxndMe.SelectNodes("/caf:objects/caf:object[starts-with(@ref, " & XPathLiteral(Me.Reference & ".") & ") or starts-with(@ref, " & XPathLiteral(Me.Reference & "/") & ")]", mxmlNSpcMgr)

            For Each objNode As System.Xml.XmlNode In Lst
                ' This object itself is never a child, so it is skipped here.
                If objNode Is mxndMe Then Continue For
                rVal.Add(New XmlObjectElement(objNode, mxmlNSpcMgr))
            Next

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function

    ''' <summary>
    ''' Tests only the direct caf:property children of this element for the given id. The property
    ''' does not need to contain any data.
    ''' </summary>
    Public Function HasProperty(ByVal PropertyID As Integer) As Boolean
        Dim rVal As Boolean = False
        Try

            ' PropertyID is an Integer concatenated as a number, so it needs no quoting through
            ' XPathLiteral.
            Dim xPropNode As System.Xml.XmlNode = mxndMe.SelectSingleNode("./caf:property[@id=" & PropertyID & "]", mxmlNSpcMgr)
            If Not xPropNode Is Nothing Then rVal = True

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' The signal is read from the classid 555 object that lists this Reference in property 3672,
    ''' not from this object. When no such object exists, Unknown is returned.
    ''' </summary>
    Friend Function GetPropertyValue_Signal_ControlPoint() As mSignals.Signals
        ' Starts as Unknown, so a missing object, a missing property 4126, unparsable text or an
        ' undefined enum value all return Unknown.
        Dim rVal As mSignals.Signals = mSignals.Signals.Unknown
        Try

            ' Get Node: /caf:objects/caf:object[@classid="555" and ./caf:property[@id="3672" and ./caf:data/caf:array/caf:attrref="` + $val + `"]]
            Dim xObjNode As System.Xml.XmlNode = mxndMe.OwnerDocument _
                .SelectSingleNode("/caf:objects/caf:object[@classid=555" &
                                  " and ./caf:property[@id=3672" & " and ./caf:data/caf:array/caf:attrref=" & XPathLiteral(Reference) & "]]", mxmlNSpcMgr)
            ' The signal value is only looked for on the matched classid 555 object, never on this
            ' element.
            If xObjNode Is Nothing Then Return rVal
            ' values are taken from here /../CTRLServ/mSignals.vb
            ' and they are the same in APOGEE
            ' Apogee.Dev.Model/Modeling/Configuration/PointConfiguration/Sensor
            ' Apogee.Dev.Model/Modeling/Configuration/PointConfiguration/OutputPoint
            Dim xSignalNode As System.Xml.XmlNode = xObjNode.SelectSingleNode("./caf:property[@id=4126]/caf:data/caf:array/caf:unsignedShort", mxmlNSpcMgr)
            ' Enum.GetName returns Nothing for a value the enum does not define, and VB compares
            ' Nothing as equal to "". An undefined number such as 9999 therefore leaves rVal as
            ' Unknown instead of being cast.
            If xSignalNode Is Nothing Then Return rVal

            'just to double-check it
            If System.Enum.GetName(GetType(mSignals.Signals), CInt(xSignalNode.InnerText)) <> "" Then _
                rVal = CType(CInt(xSignalNode.InnerText), mSignals.Signals)

        Catch ex As Exception
            ' Here the object reference is placed in the method-name argument, so the message box
            ' shows it ahead of the method name. The sensor variant below appends it to the
            ' message instead.
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, "Object: " & Me.Reference & vbCrLf & System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function GetPropertyValue_Signal_SensorPrimitive() As mSignals.Signals
        ' Same lookup as the control-point version, but against classid 556 objects and property
        ' 3399. The signal is still read from property 4126 of the matched object.
        Dim rVal As mSignals.Signals = mSignals.Signals.Unknown
        Try

            ' Get Node: /caf:objects/caf:object[@classid="556" and ./caf:property[@id="3399" and ./caf:data/caf:array/caf:attrref="` + $val + `"]]
            Dim xObjNode As System.Xml.XmlNode = mxndMe.OwnerDocument _
                .SelectSingleNode("/caf:objects/caf:object[@classid=556" &
                                  " and ./caf:property[@id=3399" & " and ./caf:data/caf:array/caf:attrref=" & XPathLiteral(Reference) & "]]", mxmlNSpcMgr)
            If xObjNode Is Nothing Then Return rVal
            ' values are taken from here /../CTRLServ/mSignals.vb
            ' and they are the same in APOGEE
            ' Apogee.Dev.Model/Modeling/Configuration/PointConfiguration/Sensor
            ' Apogee.Dev.Model/Modeling/Configuration/PointConfiguration/OutputPoint
            Dim xSignalNode As System.Xml.XmlNode = xObjNode.SelectSingleNode("./caf:property[@id=4126]/caf:data/caf:array/caf:unsignedShort", mxmlNSpcMgr)
            ' As in the control-point version, a non-numeric InnerText makes CInt throw, the catch
            ' runs, and Unknown is returned.
            If xSignalNode Is Nothing Then Return rVal

            'just to double-check it
            If System.Enum.GetName(GetType(mSignals.Signals), CInt(xSignalNode.InnerText)) <> "" Then _
                rVal = CType(CInt(xSignalNode.InnerText), mSignals.Signals)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "Object: " & Me.Reference & vbCrLf & ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function Get_ControlPointPrimitive() As XmlObjectElement
        ' Returns the same object as GetControlPointPrimitiveObject, but queries through
        ' OwnerDocument and adds the reference to error messages.
        Dim rVal As XmlObjectElement = Nothing
        Try

            ' Get Node: /caf:objects/caf:object[@classid="555" and ./caf:property[@id="3672" and ./caf:data/caf:array/caf:attrref="` + $val + `"]]
            Dim xObjNode As System.Xml.XmlNode = mxndMe.OwnerDocument _
                .SelectSingleNode("/caf:objects/caf:object[@classid=555" &
                                  " and ./caf:property[@id=3672" & " and ./caf:data/caf:array/caf:attrref=" & XPathLiteral(Reference) & "]]", mxmlNSpcMgr)
            If Not xObjNode Is Nothing Then rVal = New XmlObjectElement(xObjNode, mxmlNSpcMgr)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "Object: " & Me.Reference & vbCrLf & ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function Get_SensorPrimitive() As XmlObjectElement
        ' Returns the same object as GetSensorPrimitiveObject, but queries through OwnerDocument
        ' and adds the reference to error messages.
        Dim rVal As XmlObjectElement = Nothing
        Try

            ' Get Node: /caf:objects/caf:object[@classid="556" and ./caf:property[@id="3399" and ./caf:data/caf:array/caf:attrref="` + $val + `"]]
            Dim xObjNode As System.Xml.XmlNode = mxndMe.OwnerDocument _
                .SelectSingleNode("/caf:objects/caf:object[@classid=556" &
                                  " and ./caf:property[@id=3399" & " and ./caf:data/caf:array/caf:attrref=" & XPathLiteral(Reference) & "]]", mxmlNSpcMgr)
            If Not xObjNode Is Nothing Then rVal = New XmlObjectElement(xObjNode, mxmlNSpcMgr)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "Object: " & Me.Reference & vbCrLf & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' The loop stops at the first match, so when several objects match, the first one in
    ''' document order is returned. starts-with(@ref, …) tests the object's ref attribute and
    ''' matches only when it begins with Reference followed by a dot.
    ''' </summary>
    Friend Function Get_FirstDirectChildByClassID(ByVal ClassID As Integer) As XmlObjectElement
        ' Only the dot form is matched, so refs continuing with "/" are not found here, unlike in
        ' GetChildObjects. ClassID is an integer and is inserted without quoting.
        Dim rVal As XmlObjectElement = Nothing
        Try

            Dim xNodeSet As System.Xml.XmlNodeList = mxndMe.OwnerDocument _
                .SelectNodes("/caf:objects/caf:object[@classid=" & ClassID & " and starts-with(@ref, " & XPathLiteral(Me.Reference & ".") & ")]", mxmlNSpcMgr)
            ' SelectNodes produces the whole list first; the loop only takes its first item.
            For Each xNode As System.Xml.XmlNode In xNodeSet
                rVal = New XmlObjectElement(xNode, mxmlNSpcMgr)
                Exit For
            Next

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "Object: " & Me.Reference & vbCrLf & ex.Message)
        End Try
        Return rVal
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no BACoid node. If parsing fails, the catch also returns
    ''' Nothing.
    ''' </summary>
    Friend Function GetObject_Property_BACoidValues(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs) As XMLHandling.BACoidInfo
        ' The result stays Nothing when the property has no caf:BACoid. Otherwise the id attribute
        ' and the element text are both converted with CInt.
        Dim rVal As XMLHandling.BACoidInfo = Nothing
        Try

            ' The path has no leading "./" but is still relative, so it searches only the
            ' caf:property children of this element.
            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:BACoid", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            ' The catch resets rVal to Nothing, so a BACoid whose id is missing or whose text is
            ' not numeric never returns a half-filled BACoidInfo.
            rVal = New XMLHandling.BACoidInfo()
            With rVal
                .ID = CInt(DirectCast(Node, System.Xml.XmlElement).GetAttribute("id"))
                .Value = CInt(Node.InnerText)
            End With

        Catch ex As Exception
            rVal = Nothing
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Returns the raw caf:bits text without parsing it, or Nothing when the property or its bits
    ''' element is absent.
    ''' </summary>
    Friend Function GetObject_Property_BitsValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs) As String
        Dim rVal As String = Nothing
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:bits", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            rVal = Node.InnerText

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' A missing property and a stored false both return False, so HasProperty is the way to tell
    ''' them apart.
    ''' </summary>
    Friend Function GetObject_Property_BooleanValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs) As Boolean
        Dim rVal As Boolean = False
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:boolean", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            ' Both "0"/"1" and textual booleans are accepted. Boolean.Parse takes "true" or
            ' "false" in any case, with surrounding whitespace. Any other text throws, and False
            ' is returned after the error is reported.
            Select Case Node.InnerText
                Case "0"
                    rVal = False
                Case "1"
                    rVal = True
                Case Else
                    rVal = Boolean.Parse(Node.InnerText)
            End Select

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Returns Nothing when there is no caf:enum node. Otherwise it returns an EnumInfo holding the
    ''' set id and the numeric enum value.
    ''' </summary>
    Friend Function GetObject_Property_EnumInfo(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs, ByVal DefaultSetID As Integer) As CAF_Abstract.EnumInfo
        Dim rVal As CAF_Abstract.EnumInfo = Nothing
        Try
            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:enum", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            rVal = New CAF_Abstract.EnumInfo
            ' A missing or empty set attribute falls back to the caller's DefaultSetID.
            If String.IsNullOrEmpty(DirectCast(Node, System.Xml.XmlElement).GetAttribute("set")) Then
                rVal.SetID = DefaultSetID
            Else
                ' A set attribute that is present but not numeric makes TryParse store 0 in SetID,
                ' and no error is reported.
                Integer.TryParse(DirectCast(Node, System.Xml.XmlElement).GetAttribute("set"), rVal.SetID)
            End If
            ' If the text is not numeric this throws after rVal has been created, so the EnumInfo
            ' is still returned with SetID filled and EnumID left at its initial value.
            rVal.EnumID = CInt(Node.InnerText)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Returns -1 when the enum node is missing or its text cannot be converted, so -1 cannot be
    ''' told apart from a stored -1.
    ''' </summary>
    Friend Function GetObject_Property_EnumValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs) As Integer
        Dim rVal As Integer = -1
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:enum", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            rVal = CType(Node.InnerText, Integer)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' A missing node returns 0, which matches a stored 0.
    ''' </summary>
    Friend Function GetObject_Property_FloatValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs) As Double
        Dim rVal As Double = 0
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:float", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            ' Parsing with en-US makes "." the decimal separator whatever the machine culture. The
            ' value is then rounded to 7 decimals, so "0.123456789" reads as 0.1234568.
            rVal = Math.Round(Double.Parse(Node.InnerText, New System.Globalization.CultureInfo("en-US")), 7)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Returns the hexBinary text exactly as stored, without decoding it, or Nothing when it is
    ''' absent.
    ''' </summary>
    Friend Function GetObject_Property_HexBinary(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs) As String
        Dim rVal As String = Nothing
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:hexBinary", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            rVal = Node.InnerText

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Takes a plain Integer instead of the property-id enum, so ids outside that enum can be
    ''' queried.
    ''' </summary>
    Friend Function GetObject_Property_ObjRef(ByVal PropertyID As Integer) As String
        Dim rVal As String = Nothing
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:objref", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            rVal = Node.InnerText

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function GetObject_Property_StringValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs) As String
        Dim rVal As String = Nothing
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:string", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            rVal = Node.InnerText

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Returns -1 for a missing node. The text is converted with CInt and is not checked against a
    ''' byte range.
    ''' </summary>
    Friend Function GetObject_Property_UnsignedByteValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs) As Integer
        Dim rVal As Integer = -1
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:unsignedByte", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            rVal = CInt(Node.InnerText)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Unlike the unsigned byte getter, the default here is 0. Integer.Parse throws
    ''' OverflowException for text above 2147483647, and in that case 0 is returned as well.
    ''' </summary>
    Friend Function GetObject_Property_UnsignedLongValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs) As Integer
        Dim rVal As Integer = 0
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID & "]/caf:data/caf:unsignedLong", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            rVal = Integer.Parse(Node.InnerText, New System.Globalization.CultureInfo("en-Us"))

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CType(PropertyID, Integer) & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Reads the fixed property 748. Element 1 of the struct gives the identifier type (the BACoid
    ''' id attribute) and the index (its text). Element 4 gives DevObjID from its BACoid text. XPath
    ''' positions count from 1.
    ''' </summary>
    Friend Function GetObject_Property_PeerReference() As CAF_Abstract.PeerReference
        Dim rVal As New CAF_Abstract.PeerReference
        Try

            Dim PropertyID As Integer = 748
            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID.ToString & "]/caf:data/caf:struct/caf:structElement[1]/caf:BACoid", mxmlNSpcMgr)
            ' When either struct element is missing, the object created on declaration is dropped
            ' and Nothing is returned, so callers never see a partly filled PeerReference from
            ' this path.
            If Node Is Nothing Then rVal = Nothing : Return rVal
            ' The numeric id attribute is cast straight to CAFObj_ClassIDs. A number that is not
            ' defined in that enum is still stored, not rejected.
            rVal.ObjectIdentifierType = CType(CInt(DirectCast(Node, System.Xml.XmlElement).GetAttribute("id")), mCAF_XML.CAFObj_ClassIDs)
            rVal.ObjectIdentifierIdx = CType(Node.InnerText, Integer)

            Node = mxndMe.SelectSingleNode("caf:property[@id=" & PropertyID.ToString & "]/caf:data/caf:struct/caf:structElement[4]/caf:BACoid", mxmlNSpcMgr)
            If Node Is Nothing Then rVal = Nothing : Return rVal
            rVal.DevObjID = CType(Node.InnerText, Integer)

        Catch ex As Exception
            rVal = Nothing
            ' The message names the property with the PeerReference enum text instead of the
            ' number 748 used in the query.
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & mCAF_XML.CAFObj_PropertyIDs.PeerReference.ToString & "'; " & ex.Message)
        End Try
        Return rVal
    End Function

    ''' <summary>
    ''' Rewrites an existing caf:BACoid in place: the id attribute becomes ID and the text becomes
    ''' Value. It returns False without creating anything when the node is absent.
    ''' </summary>
    Friend Function UpdateObject_Property_BacOId(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs, ByVal ID As Integer, _
                                          ByVal Value As Integer) As Boolean
        Dim rVal As Boolean = False
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & (CInt(PropertyID)).ToString & "]/caf:data/caf:BACoid", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            With DirectCast(Node, System.Xml.XmlElement)
                .SetAttribute("id", ID.ToString)
                .InnerText = Value.ToString
            End With
            rVal = True
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CInt(PropertyID).ToString & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    ''' <summary>
    ''' Takes a plain Integer property id, and its error message leaves out the object reference,
    ''' unlike the other updates.
    ''' </summary>
    Friend Function UpdateObject_Property_BitsEnumValue(ByVal PropertyID As Integer, ByVal SetID As Integer, _
                                                        ByVal value As String) As Boolean
        Dim rVal As Boolean = False
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & (PropertyID).ToString & "]/caf:data/caf:bits", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            With DirectCast(Node, System.Xml.XmlElement)
                ' A negative SetID leaves any existing set attribute unchanged. Zero or above adds
                ' or overwrites the attribute.
                If Not SetID < 0 Then .SetAttribute("set", SetID.ToString)
                ' A value of Nothing throws at ToString; the catch reports it and False is
                ' returned.
                .InnerText = value.ToString
            End With
            rVal = True

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function UpdateObject_Property_BooleanValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs, ByVal Val As Boolean) As Boolean
        Dim rVal As Boolean = False
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & (CInt(PropertyID)).ToString & "]/caf:data/caf:boolean", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            ' Writes the lowercase words. The boolean getter reads these through Boolean.Parse and
            ' also accepts the "0"/"1" form.
            If Val Then
                Node.InnerText = "true"
            Else
                Node.InnerText = "false"
            End If
            rVal = True

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CInt(PropertyID).ToString & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function UpdateObject_Property_EnumValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs, ByVal SetID As Integer, ByVal Value As Integer) As Boolean
        Dim rVal As Boolean = False
        Try

            ' Same SetID rule as the bits update: a negative SetID leaves the set attribute alone.
            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & (CInt(PropertyID)).ToString & "]/caf:data/caf:enum", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            With DirectCast(Node, System.Xml.XmlElement)
                If Not SetID < 0 Then .SetAttribute("set", SetID.ToString)
                .InnerText = Value.ToString
            End With
            rVal = True
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CInt(PropertyID).ToString & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function UpdateObject_Property_FloatValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs, ByVal Val As Double) As Boolean
        Dim rVal As Boolean = False
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & (CInt(PropertyID)).ToString & "]/caf:data/caf:float", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            ' Written with the en-US culture to match the getter's parsing. The written text is
            ' not rounded, but reading it back rounds to 7 decimals.
            Node.InnerText = Val.ToString(mCAF_XML.pculEnUS)
            rVal = True
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CInt(PropertyID).ToString & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function UpdateObject_Property_PeerRefValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs, ByVal PeerRef As CAF_Abstract.PeerReference) As Boolean
        Dim rVal As Boolean = False
        Try

            ' A missing PeerRef is replaced with a new default PeerReference, so its default field
            ' values are written instead of failing.
            If PeerRef Is Nothing Then PeerRef = New CAF_Abstract.PeerReference
            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & (CInt(PropertyID)).ToString & "]/caf:data/caf:struct/caf:structElement[1]/caf:BACoid", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            With DirectCast(Node, System.Xml.XmlElement)
                .SetAttribute("id", (CInt(PeerRef.ObjectIdentifierType)).ToString)
                .InnerText = PeerRef.ObjectIdentifierIdx.ToString
            End With

            ' If element 4 is missing, element 1 has already been rewritten when False is
            ' returned, so the document keeps that partial change.
            Node = mxndMe.SelectSingleNode("caf:property[@id=" & (CInt(PropertyID)).ToString & "]/caf:data/caf:struct/caf:structElement[4]/caf:BACoid", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            With DirectCast(Node, System.Xml.XmlElement)
                ' Only the text of element 4 is set. Its id attribute is kept as it was.
                .InnerText = PeerRef.DevObjID.ToString
            End With
            rVal = True

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CInt(PropertyID).ToString & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function UpdateObject_Property_StringValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs, ByVal Val As String) As Boolean
        Dim rVal As Boolean = False
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & (CInt(PropertyID)).ToString & "]/caf:data/caf:string", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            ' The string replaces all existing content of the caf:string node, child nodes
            ' included.
            Node.InnerText = Val
            rVal = True
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CInt(PropertyID).ToString & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function UpdateObject_Property_UnsignedByte(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs, ByVal Val As Integer) As Boolean
        Dim rVal As Boolean = False
        Try

            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & (CInt(PropertyID)).ToString & "]/caf:data/caf:unsignedByte", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            Node.InnerText = Val.ToString
            rVal = True
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CInt(PropertyID).ToString & "'; " & ex.Message)
        End Try
        Return rVal
    End Function
    Friend Function UpdateObject_Property_UnsignedLongValue(ByVal PropertyID As mCAF_XML.CAFObj_PropertyIDs, ByVal Val As Integer) As Boolean
        Dim rVal As Boolean = False
        Try

            ' The path and the node rule match the getter, so a value written here is read back by
            ' GetObject_Property_UnsignedLongValue.
            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[@id=" & (CInt(PropertyID)).ToString & "]/caf:data/caf:unsignedLong", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            Node.InnerText = Val.ToString
            rVal = True
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "ObjRef: '" & Me.Reference & "' Property: '" & CInt(PropertyID).ToString & "'; " & ex.Message)
        End Try
        Return rVal
    End Function

    ''' <summary>
    ''' Looks only at this element's own properties and returns the id of the first one whose
    ''' caf:objref text equals ObjectReference. It returns -1 when none matches or the id attribute
    ''' is not numeric.
    ''' </summary>
    Friend Function GetPropertyID_ByObjectReference(ByVal ObjectReference As String) As Integer
        Dim rVal As Integer = -1
        Try

            ' XPathLiteral throws on a Nothing argument; the catch then reports the error and -1
            ' is returned.
            Dim Node As System.Xml.XmlNode = mxndMe.SelectSingleNode("caf:property[caf:data/caf:objref=" & XPathLiteral(ObjectReference) & "]", mxmlNSpcMgr)
            If Node Is Nothing Then Return rVal
            Dim strID As String = DirectCast(Node, System.Xml.XmlElement).GetAttribute("id")
            rVal = CInt(strID)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function
    Private Function GetObjectNode(ByVal ItemReference As String) As System.Xml.XmlNode
        Dim rVal As System.Xml.XmlNode = Nothing
        Try

            If mxndMe.OwnerDocument Is Nothing Then Return rVal
            rVal = mxndMe.SelectSingleNode("/caf:objects/caf:object[@ref=" & XPathLiteral(ItemReference) & "]", mxmlNSpcMgr)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
        End Try
        Return rVal
    End Function

    ''' <summary>
    ''' Shows a modal message box. Because every catch in the class calls this and then returns a
    ''' default, a batch of failing lookups shows one dialog per failure.
    ''' </summary>
    Private Sub ErrHnd(ByVal txt1 As String, ByVal Method As String, ByVal Message As String)
        MsgBox("Error: '" & Message & "'" & vbCrLf & "in " & txt1 & "\" & Method)
    End Sub

    ''' <summary>
    ''' Builds an XPath 1.0 string literal, which has no escape sequences. Text without an
    ''' apostrophe goes in single quotes, and text with an apostrophe but no double quote goes in
    ''' double quotes.
    ''' </summary>
    Friend Shared Function XPathLiteral(ByVal Value As String) As String
        If Not Value.Contains("'") Then Return "'" & Value & "'"
        If Not Value.Contains("""") Then Return """" & Value & """"
        ' When both quote kinds occur, each apostrophe is split out as its own double-quoted
        ' piece. For example, a'b"c becomes concat('a', "'", 'b"c').
        Return "concat('" & Value.Replace("'", "', ""'"", '") & "')"
    End Function
End Class
