' Loads a zip archive holding exactly one XML document into an XmlDocument, lets callers read and
' change typed property values of its object elements, and writes the document back as a
' single-entry zip. LoadCAFIntoXMLDoc has to run first: it creates both the document and the
' namespace manager that binds the "caf" prefix to the root element's namespace, and every XPath
' query here uses that prefix. Values are changed either one at a time through
' SetObjectDefaultValue or row by row through SetObjectDefaultValueByOption. Both find an object
' element by its ref attribute and then either overwrite the text of an existing typed value node
' or build a new property/data/value chain. The methods catch their own exceptions, pass the
' message to ErrHnd, and return sentinel values such as "", Nothing, False or negative codes.
Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Xml

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

''' <summary>
''' An instance holds one loaded document at a time. Dispose only clears the document and namespace
''' manager references, so a new LoadCAFIntoXMLDoc call is needed before anything else is queried.
''' </summary>
Public Class CAF_Explorer

    ''' <summary>
    ''' Stays Nothing until a document has loaded successfully. Any query using the caf prefix
    ''' before then throws, and the calling method's Catch turns that into its sentinel return
    ''' value.
    ''' </summary>
    Private mxmlNSpcMgr As XmlNamespaceManager
    Private mxmlDoc As XmlDocument
    Private ReadOnly mstrCAFFileNamePath As String = ""

    Private mverCAFVersion As New Version("0.0.0.0")
    Private mstrCAFLanguage As String = ""

    Private mobjDictionary As ClsEnum = Nothing

    ''' <summary>
    ''' Starts as OK before any load. LoadCAFIntoXMLDoc switches it to CommomError as soon as the
    ''' file exists, so an exception that only the outer Catch handles leaves CommomError here.
    ''' </summary>
    Private menuLoadResult As LoadCAFResults = LoadCAFResults.OK
    ''' <summary>
    ''' The file-not-found path appends to this text before the reset at the start of the open, so
    ''' any text left from an earlier call stays in front. The entry-count check replaces the text,
    ''' and the other failures append to it.
    ''' </summary>
    Private mstrLoadResultDetails As String = ""

    <Browsable(False)>
    Public Property XML_Doc As XmlDocument
        Get
            Return Me.mxmlDoc
        End Get
        Set(value As XmlDocument)
            ' Only the document is replaced. mxmlNSpcMgr is left as it was, so caf-prefixed
            ' queries still resolve to the namespace of the root of the last document loaded
            ' through LoadCAFIntoXMLDoc.
            Me.mxmlDoc = value
        End Set
    End Property

    <Browsable(True), [ReadOnly](True)>
    Public ReadOnly Property FileNamePath As String
        Get
            Return Me.mstrCAFFileNamePath
        End Get
    End Property

    <Browsable(True), [ReadOnly](True)>
    Public Property Version As Version
        Get
            Return Me.mverCAFVersion
        End Get
        Set(value As Version)
            Me.mverCAFVersion = value
        End Set
    End Property

    <Browsable(True), [ReadOnly](True)>
    Public Property Language As String
        Get
            Return mstrCAFLanguage
        End Get
        Set(value As String)
            mstrCAFLanguage = value
        End Set
    End Property

    Friend Property [Dictionary] As ClsEnum
        Get
            Return mobjDictionary
        End Get
        Set(value As ClsEnum)
            mobjDictionary = value
        End Set
    End Property

    ''' <summary>
    ''' What's the status of the loading of the CAF File (Errors?)
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Load_Result As LoadCAFResults
        Get
            Return Me.menuLoadResult
        End Get
    End Property

    ''' <summary>
    ''' Used to store additional information about an error when loading a CAF file.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Load_ResultDetails As String
        Get
            Return Me.mstrLoadResultDetails
        End Get
    End Property


    Public Enum EnuPropertyType
        BACoid = 1
    End Enum

    ''' <summary>
    ''' Finds the object whose ref attribute equals objectRef and returns the text of the string
    ''' value element of the given property. It returns "" when the object is missing, when
    ''' propertyID is zero or negative, when the property is missing, or when the property holds
    ''' another type, such as a float, because Object_GetProperty_String looks only for
    ''' caf:data/caf:string.
    ''' </summary>
    Public Function GetObjectDefaultStringValue(ByVal objectRef As String, ByVal propertyID As Integer) As String

        Dim oResult As String = ""
        Try

            ' Only direct children of the root are searched.
            Dim objects As XmlElement = Me.mxmlDoc.DocumentElement.SelectSingleNode("./caf:object[@ref=" & XmlObjectElement.XPathLiteral(objectRef) & "]", mxmlNSpcMgr)
            If objects IsNot Nothing Then

                ' Property IDs of zero or less count as "no property", and no query is run for
                ' them.
                If propertyID > 0 Then
                    If Me.Object_HasProperty(objects, propertyID) = True Then

                        oResult = Me.Object_GetProperty_String(objects, propertyID)

                    End If
                End If

            End If

        Catch ex As Exception
            oResult = ""
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Unlike GetObjectDefaultStringValue, this returns the InnerText of the whole property
    ''' element, whatever its value type. Composite values run together: an array with unsignedByte
    ''' children 1, 2, 3 and 4 gives "1234", because InnerText joins descendant text without
    ''' separators.
    ''' </summary>
    Public Function GetObjectPropertyInnerText(ByVal ObjectRef As String, ByVal PropertyID As Integer) As String

        Dim oResult As String = ""
        Try

            Dim objects As XmlElement = Me.mxmlDoc.DocumentElement.SelectSingleNode("./caf:object[@ref=" & XmlObjectElement.XPathLiteral(ObjectRef) & "]", mxmlNSpcMgr)
            If objects IsNot Nothing Then
                If PropertyID > 0 Then
                    If Me.Object_HasProperty(objects, PropertyID) = True Then
                        Dim oPropertyNode As XmlNode = objects.SelectSingleNode("./caf:property[@id=" & PropertyID.ToString & "]", mxmlNSpcMgr)
                        If oPropertyNode IsNot Nothing Then
                            oResult = oPropertyNode.InnerText
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            oResult = ""
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    Private Function GetxPathFilter(ByVal ObjectType As String, ByVal ObjectID As Integer, ByVal Optional withoutDot As Boolean = False) As String

        Dim oString As String = ""
        Try

            ' The code is trimmed and upper-cased, so " ai " works like "AI". A code with no case
            ' below leaves oString empty.
            Select Case ObjectType.ToUpper.Trim
                Case "AI"
                    oString = "contains(@ref,'.0_"
                Case "AO"
                    oString = "contains(@ref,'.1_"
                Case "BI"
                    oString = "contains(@ref,'.3_"
                Case "BO"
                    oString = "contains(@ref,'.4_"
                Case "AV"
                    oString = "contains(@ref,'.2_"
                Case "BV"
                    oString = "contains(@ref,'.5_"
                Case "MV"
                    oString = "contains(@ref,'.19_"
                Case "CI"

            End Select

            ' Replace removes every dot in the fragment, which here is only the leading one:
            ' ".19_" becomes "19_".
            If withoutDot = True Then
                oString = Replace(oString, ".", "")
            End If

            ' The predicate is closed with the ID, the quote and the parenthesis only when there
            ' is a prefix and a positive ID. Otherwise the whole filter becomes "", which callers
            ' must treat as "no match possible".
            If String.IsNullOrEmpty(oString) = False And ObjectID > 0 Then
                oString = oString & ObjectID.ToString & "')"
            Else
                oString = ""
            End If

        Catch ex As Exception
            oString = ""
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oString

    End Function

    Private Function GetElement(ByVal AttributeName As String) As XmlElement

        Dim oResult As XmlElement = Nothing
        Try

            AttributeName = AttributeName.ToUpper.Trim

            If InStr(AttributeName, ":", CompareMethod.Text) > 0 Then

                Dim oSplitResult() As String = Split(AttributeName, ":")
                ' Exactly one colon is accepted. "BO:7:1" splits into three parts and is ignored.
                If oSplitResult.GetUpperBound(0) = 1 Then

                    ' InStr checks the code as a substring of the pipe-delimited list. A partial
                    ' code such as "A" therefore passes here, and GetxPathFilter then returns an
                    ' empty filter for it.
                    If InStr("|AI|AO|BI|BO|AV|BV|MV|CI|", oSplitResult(0), CompareMethod.Text) > 0 Then

                        If IsNumeric(oSplitResult(1)) = True Then

                            Dim oxpathfilter As String = Me.GetxPathFilter(oSplitResult(0), GetInt(oSplitResult(1), 0, 0))

                            ' The path is absolute and needs the root to be caf:objects. The ref
                            ' lookups elsewhere accept any root element. With an empty filter the
                            ' expression becomes caf:object[], which XPath rejects; the exception
                            ' is caught below and Nothing is returned.
                            Dim onode As XmlNode = Me.mxmlDoc.SelectSingleNode("/caf:objects/caf:object[" & oxpathfilter & "]", Me.mxmlNSpcMgr)
                            ' Refs that carry the type number without a leading dot are found only
                            ' by this second query.
                            If onode Is Nothing Then
                                oxpathfilter = Me.GetxPathFilter(oSplitResult(0), GetInt(oSplitResult(1), 0, 0), True)
                                onode = Me.mxmlDoc.SelectSingleNode("/caf:objects/caf:object[" & oxpathfilter & "]", Me.mxmlNSpcMgr)
                            End If
                            If onode IsNot Nothing Then

                                oResult = onode

                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            oResult = Nothing
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Sets one property value on an object chosen by a "TYPE:ID" name, or by its ref when the name
    ''' finds nothing. It returns 0 on success. It returns -99 when the inputs are incomplete, when
    ''' no typed node was found to update, or when no value element could be built. It returns -1111
    ''' when no object was found and -999 on an exception.
    ''' </summary>
    Public Function SetObjectDefaultValue(ByVal AttributeName As String, ByVal ObjectRef As String, ByVal PropertyID As Integer, ByVal PropertyType As String, ByVal ObjectValue As String, ByVal Optional SetObjectIDAttribute As Boolean = False) As Integer
        ' -99   Unknown/die Wahrheit liegt dort draußen
        ' 9999  Ein Wert, um Fehler abzufangen

        Dim nReturn As Integer = -99
        Try
            Dim objects As XmlElement = Nothing

            ' AttributeName must not be Nothing, because ToUpper would throw and the method would
            ' return -999. Pass "" to select the object by ObjectRef alone.
            AttributeName = AttributeName.ToUpper.Trim

            ' Either identifier is enough. When both are given, the name is tried first and the
            ' ref is used only as a fallback.
            If String.IsNullOrEmpty(AttributeName) = False Or String.IsNullOrEmpty(ObjectRef) = False Then

                If PropertyID > 0 And String.IsNullOrEmpty(PropertyType) = False And String.IsNullOrEmpty(ObjectValue) = False Then

                    If String.IsNullOrEmpty(AttributeName) = False Then

                        objects = GetElement(AttributeName)

                    End If

                    ' The ref lookup searches only direct children of the root, whatever that root
                    ' is called.
                    If objects Is Nothing And String.IsNullOrEmpty(ObjectRef) = False Then
                        objects = Me.mxmlDoc.DocumentElement.SelectSingleNode("./caf:object[@ref=" & XmlObjectElement.XPathLiteral(ObjectRef) & "]", mxmlNSpcMgr)

                        ' Only on the ref path, ObjectValue is also copied into the objectid
                        ' attribute. The object must exist and already have that attribute;
                        ' otherwise the access throws and the method returns -999.
                        If SetObjectIDAttribute = True Then
                            objects.Attributes.ItemOf("objectid").Value = ObjectValue
                        End If

                    End If

                    If objects IsNot Nothing Then

                        If PropertyID > 0 Then

                            ' For these type and ID pairs the old property is removed first, so
                            ' that it is rebuilt below as a whole new composite element.
                            ' Object_SetProperty_InnerText has no path for struct, array or listof
                            ' values and would return -99 for them.
                            If (PropertyType.ToUpper = "STRUCT" And PropertyID = EnuPropertyID.CSV_CAF_CONFIG_FILE_ASSOCIATIONS) _
                            Or (PropertyType.ToUpper = "ARRAY" And PropertyID = EnuPropertyID.WEIGHT_IN_STAGE_GROUP) _
                            Or (PropertyType.ToUpper = "ARRAY" And PropertyID = EnuPropertyID.VALUE_IN_STAGE_GROUP) _
                            Or (PropertyType.ToUpper = "LISTOF" And PropertyID = EnuPropertyID.LIMITS_IN_CUSTOM_LIMITS_GROUP) Then
                                If Object_HasProperty(objects, PropertyID) = True Then
                                    objects.RemoveChild(objects.SelectSingleNode("./caf:property[@id=" & PropertyID.ToString & "]", mxmlNSpcMgr))
                                End If
                            End If

                            ' An existing property keeps its position and only its text changes. A
                            ' new property is appended as the last child of the object.
                            If Object_HasProperty(objects, PropertyID) = True Then
                                ' Nun wird der Eigenschafteswert geändert
                                nReturn = Object_SetProperty_InnerText(objects, PropertyID, PropertyType.ToUpper, ObjectValue)
                            Else
                                nReturn = Object_AddProperty_InnerText(Me.mxmlDoc, objects, PropertyID, PropertyType.ToUpper, ObjectValue)
                            End If

                        End If

                    Else
                        ' -1111 separates "object not found" from the -99 that is returned for
                        ' incomplete input.
                        nReturn = -1111
                    End If

                End If

            End If

        Catch ex As Exception
            nReturn = -999
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return nReturn

    End Function

    ''' <summary>
    ''' Applies each row of the table to the document. A row whose ObjectReference has no '#'
    ''' rebuilds the MULTI_STATE_INPUT_OPTION property of that object, with a value type chosen from
    ''' its classid. A row of the form "ref#propertyId#type" updates the text of an existing
    ''' property. The method returns 0 even when the document or table is Nothing. An exception in
    ''' any row stops the loop with -999 and leaves the earlier rows' changes in place.
    ''' </summary>
    Public Function SetObjectDefaultValueByOption(ByRef dtReferenceOptionValue As Utils_DS.DeviceCAFParamDataTable) As Integer
        ' 0   Ohne Fehler durchgelaufen
        ' -99   Unknown/die Wahrheit liegt dort draußen
        ' 9999  Ein Wert, um Fehler abzufangen

        Dim nReturn As Integer
        Try
            Dim nClassID As Integer = 0
            Dim nEnumSetId As Integer = 0
            Dim nEnumValue As Integer = 0
            Dim strEnumValue As String = ""

            If Me.mxmlDoc IsNot Nothing Then
                If dtReferenceOptionValue IsNot Nothing Then

                    ' Get all CAF File References
                    Dim ObjectReference As String = ""
                    Dim ObjectValue As String = ""
                    For Each oRow As Utils_DS.DeviceCAFParamRow In dtReferenceOptionValue.Rows

                        ' Now we insert all values into the XmlDoc
                        ObjectReference = oRow.ObjectReference
                        ObjectValue = oRow.ObjectValue

                        ' The marker is matched without regard to case because the value is
                        ' upper-cased before the comparison.
                        If ObjectValue.ToUpper = "<<NOACTION>>" Then
                            ' do nothing, because the value in the CAF file is valid for this device/controller variant already.
                        Else

                            If InStr(ObjectReference, "#") = 0 Then

                                ' It's a no SubItem reference

                                ' Falls es noch nicht existiert wird der 'Sensor' nun hinzugefügt.
                                Dim objects As XmlElement = Me.mxmlDoc.DocumentElement.SelectSingleNode("./caf:object[@ref=" & XmlObjectElement.XPathLiteral(ObjectReference) & "]", mxmlNSpcMgr)
                                If objects IsNot Nothing Then
                                    ' A missing classid attribute gives "", and CInt("") throws,
                                    ' which ends the whole call with -999.
                                    nClassID = CInt(objects.GetAttribute("classid"))

                                    ' The old option property is always removed before being
                                    ' rebuilt, so the object never ends up with two copies. The
                                    ' rebuilt one is appended last, so its position changes.
                                    If Object_HasProperty(objects, EnuPropertyID.MULTI_STATE_INPUT_OPTION) = True Then
                                        RemovePropertyElem(objects, EnuPropertyID.MULTI_STATE_INPUT_OPTION)
                                    End If

                                    Dim strPropertyType As String = ""
                                    ' For a classid not listed here strPropertyType stays empty.
                                    ' The option property removed above is then not recreated, so
                                    ' that object loses it.
                                    Select Case nClassID
                                        Case EnuClassID.ANALOG_INPUT_REAL, EnuClassID.ANALOG_OUTPUT_REAL
                                            strPropertyType = "float"
                                            strEnumValue = ""
                                            ' Reformatieren, da in der CSV Datei ein paar Prozenwerte noch mit "," angegeben wurden.
                                            ObjectValue = GetFloatString(ObjectValue)
                                        ' The type "enum set" is split by
                                        ' CreateSimpleDataChildElem into an enum element with a
                                        ' set attribute. The new element gets strEnumValue as that
                                        ' attribute and the row's ObjectValue as its text.
                                        Case EnuClassID.ANALOG_VALUE_REAL, EnuClassID.ANALOG_VALUE_ENUM
                                            strPropertyType = "enum set"
                                            If Object_HasProperty(objects, EnuPropertyID.MULTI_STATE_INPUT_ENUMERATION) = True Then
                                                ' Object_GetProperty_Enum returns (-1, -1) when the
                                                ' property has no enum value element. For example
                                                ' <enum set="12">4</enum> gives the pair (12, 4),
                                                ' and 4 goes into strEnumValue.
                                                Dim kvp As KeyValuePair(Of Integer, Integer) = Object_GetProperty_Enum(objects, EnuPropertyID.MULTI_STATE_INPUT_ENUMERATION)
                                                nEnumSetId = kvp.Key
                                                nEnumValue = kvp.Value
                                            Else
                                                ' There was in the past (CCT V3.9 a CAF file '3.9.7.0-63CAF-File.caf'  where this property is missing; but it has to be in the device); for that reason we added this hard coding
                                                nEnumSetId = INPUT_ENUM_STATETEXT_DEFAULT_SETID
                                                nEnumValue = INPUT_ENUM_STATETEXT_DEFAULT_ENUMID
                                            End If
                                            strEnumValue = CStr(nEnumValue)

                                        Case EnuClassID.BINARY_INPUT, EnuClassID.BINARY_OUTPUT
                                            strPropertyType = "boolean"
                                            strEnumValue = ""
                                            ' Values such as "Yes", "1" or "on" become "true".
                                            ' Every other value, including "0" and "", becomes
                                            ' "false".
                                            ObjectValue = GetBooleanString(ObjectValue)
                                    End Select

                                    If strPropertyType.Length > 0 Then
                                        ' No SubItemElem is passed, so the value element is always
                                        ' a new element built from the type string.
                                        Dim newProperty As XmlElement = Me.CreatePropertyXmlElem(Me.mxmlDoc, CStr(EnuPropertyID.MULTI_STATE_INPUT_OPTION), strPropertyType, ObjectValue, strEnumValue, Nothing)
                                        If newProperty IsNot Nothing Then
                                            ' scheinbar gibt es kein Eigenschaft
                                            objects.AppendChild(newProperty)
                                        End If
                                    End If
                                End If

                            Else

                                ' Part 0 is the ref, part 1 the property ID and part 2 the type
                                ' name. A reference with a single '#', such as "ref#12", fails on
                                ' part 2 once the property is found, and the whole call returns
                                ' -999.
                                Dim oPropertyReference() As String = Split(ObjectReference, "#")
                                Dim objects As XmlElement = Me.mxmlDoc.DocumentElement.SelectSingleNode("./caf:object[@ref=" & XmlObjectElement.XPathLiteral(oPropertyReference(0)) & "]", mxmlNSpcMgr)
                                If objects IsNot Nothing Then
                                    If IsNumeric(oPropertyReference(1)) = True Then

                                        Dim nPropertyID As Integer = CInt(oPropertyReference(1))
                                        If nPropertyID > 0 Then

                                            ' Properties missing from the object are not added on
                                            ' this path. The return code of
                                            ' Object_SetProperty_InnerText is ignored, so a type
                                            ' with no matching value node is passed over without
                                            ' notice.
                                            If Object_HasProperty(objects, nPropertyID) = True Then
                                                Object_SetProperty_InnerText(objects, nPropertyID, oPropertyReference(2).ToUpper, ObjectValue)
                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    Next

                End If
            End If

            ' Alles scheint geklappt zu haben
            nReturn = 0

        Catch ex As Exception
            nReturn = -999
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return nReturn

    End Function

    ''' <summary>
    ''' Replaces every comma with a dot, so "12,5" becomes "12.5". No number parsing is done.
    ''' </summary>
    Private Function GetFloatString(ByVal value As String) As String

        Dim oResult As String
        Try

            ' It's a plain value
            oResult = Replace(value, ",", ".")

        Catch ex As Exception
            oResult = "0"
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' The comparison is case-insensitive because the input is upper-cased first. A Nothing value
    ''' throws inside the Try and also gives "false".
    ''' </summary>
    Private Function GetBooleanString(ByVal Value As String) As String

        Dim oResult As String
        Try

            Select Case Value.ToUpper
                Case "1", "-1", "TRUE", "ON", "T", "YES", "Y"
                    oResult = "true"
                Case Else
                    oResult = "false"
            End Select

        Catch ex As Exception
            oResult = "false"
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Removes the first property child with that id and returns True only if something was
    ''' removed. Any further properties with the same id stay. A missing property or a Nothing
    ''' element returns False.
    ''' </summary>
    Public Function RemovePropertyElem(ByRef xmlObject As XmlElement, ByVal id As Integer) As Boolean

        Dim oResult As Boolean = False
        Try

            Dim ChildNode As XmlNode = Nothing

            If xmlObject IsNot Nothing Then
                ChildNode = xmlObject.SelectSingleNode("./caf:property[@id=" & id.ToString & "]", Me.mxmlNSpcMgr)

                If ChildNode IsNot Nothing Then
                    xmlObject.RemoveChild(ChildNode)
                    oResult = True
                Else
                    ' Failure while searching for the cafe reference
                End If

            End If

        Catch ex As Exception
            oResult = False
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Builds property, data and child elements in the namespace of the document's root, which the
    ''' caf prefix is bound to. When the child cannot be built, the data element is still added, empty.
    ''' </summary>
    Private Function CreatePropertyXmlElem(ByRef xmlDoc As XmlDocument, ByVal id As String, ByVal dataType As String, ByVal innerText As String, Optional idOrSet As String = "", Optional SubItemElem As XmlElement = Nothing) As XmlElement

        Dim propertyElem As System.Xml.XmlElement = Nothing
        Try

            Dim ExistsAlready As Boolean = False
            If xmlDoc IsNot Nothing Then
                ' The elements are created by the document but not inserted into it. The caller
                ' has to append the returned property element to an object.
                propertyElem = xmlDoc.CreateElement("property", xmlDoc.DocumentElement.NamespaceURI)
                If propertyElem IsNot Nothing Then
                    propertyElem.SetAttribute("id", id)

                    Dim dataElem As System.Xml.XmlElement = xmlDoc.CreateElement("data", xmlDoc.DocumentElement.NamespaceURI)
                    If dataElem IsNot Nothing Then
                        Dim simpleDataChildElem As XmlElement = Me.CreateSimpleDataChildElem(xmlDoc, dataType, innerText, idOrSet, SubItemElem)
                        If simpleDataChildElem IsNot Nothing Then
                            dataElem.AppendChild(simpleDataChildElem)
                        End If
                        propertyElem.AppendChild(dataElem)
                    End If

                End If
            End If

        Catch ex As Exception
            propertyElem = Nothing
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return propertyElem

    End Function

    ''' <summary>
    ''' Builds the value child of a data element. dataType is either "name" or "name attribute":
    ''' "enum set" with idOrSet "3" gives an enum element with set="3". Elements are created in the
    ''' root's namespace. With no attribute part and a SubItemElem, SubItemElem itself is returned,
    ''' unless AppendAsChild is True, in which case it is nested under a new element.
    ''' </summary>
    Private Function CreateSimpleDataChildElem(ByRef xmlDoc As XmlDocument, ByVal dataType As String, ByVal innerText As String, Optional ByVal idOrSet As String = "", Optional ByVal SubItemElem As XmlElement = Nothing, Optional ByVal AppendAsChild As Boolean = False) As XmlElement
        ' Wenn SubItemElem verwendet werden soll (id= muss dataType leer sein (sowohl xml-namespace als auch Typ), 
        '                       aber AppendAsChild =TRUE weil die Tiefe im XML Doc stimmig seinen muss.

        Dim dataChildElem As XmlElement = Nothing
        Try

            Dim dataChildName As String = ""
            Dim dataChildType As String = ""

            If xmlDoc IsNot Nothing Then

                ' Check whether the type is valid from the document specifications.
                ' Ex.: datatype="BACoid" id="123" would be the datatype="Boid"
                Dim nPos As Integer = InStr(dataType, Space(1))
                If nPos > 0 Then
                    dataChildName = Left(dataType, nPos - 1)
                    dataChildType = Mid(dataType, nPos + 1)
                Else
                    dataChildName = dataType
                    dataChildType = ""
                End If

                If Len(dataChildName) > 0 Then
                    If Len(dataChildType) > 0 Then
                        dataChildElem = xmlDoc.CreateElement(dataChildName, xmlDoc.DocumentElement.NamespaceURI)
                        If dataChildElem IsNot Nothing Then
                            ' idOrSet defaults to "", so "enum set" without idOrSet still writes
                            ' set="".
                            dataChildElem.SetAttribute(dataChildType, idOrSet)
                            dataChildElem.InnerText = innerText
                        End If
                    Else
                        If SubItemElem IsNot Nothing Then
                            If AppendAsChild Then
                                dataChildElem = xmlDoc.CreateElement(dataChildName, xmlDoc.DocumentElement.NamespaceURI)
                                If dataChildElem IsNot Nothing Then
                                    dataChildElem.InnerText = innerText
                                    dataChildElem.AppendChild(SubItemElem)
                                End If
                            Else
                                ' The given element is returned unchanged. When the caller appends
                                ' it, XmlNode.AppendChild first takes it out of any parent it
                                ' already had.
                                dataChildElem = SubItemElem
                            End If
                        Else
                            dataChildElem = xmlDoc.CreateElement(dataChildName, xmlDoc.DocumentElement.NamespaceURI)
                            If dataChildElem IsNot Nothing Then
                                dataChildElem.InnerText = innerText
                            End If
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            dataChildElem = Nothing
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return dataChildElem

    End Function

    ''' <summary>
    ''' Runs the steps in order: check the file exists, open it, read it as a zip, require exactly
    ''' one entry, copy that entry into memory, parse it, and build the namespace manager. It
    ''' returns True only when all steps succeed; otherwise Load_Result and Load_ResultDetails tell
    ''' which step failed. After a parse failure mxmlDoc is a new empty document while mxmlNSpcMgr
    ''' still belongs to the previous one.
    ''' </summary>
    Public Function LoadCAFIntoXMLDoc(ByVal FileNamePath As String) As Boolean

        Dim oResult = False
        Try

            If My.Computer.FileSystem.FileExists(FileNamePath) = False Then
                Me.menuLoadResult = LoadCAFResults.FileNotFound
                Me.mstrLoadResultDetails &= FileNamePath
                Exit Function
            End If

            Dim fileStream As IO.Stream = New IO.FileStream(FileNamePath, IO.FileMode.Open, IO.FileAccess.Read)
            Dim oZipArchive As ZipArchive = Nothing
            Dim blnErrorOccured As Boolean = False

            ' From here on, a failure that no specific branch handles leaves CommomError, because
            ' only the last step sets OK.
            Me.menuLoadResult = LoadCAFResults.CommomError
            Me.mstrLoadResultDetails = ""

            If fileStream.CanRead = False Then
                Me.menuLoadResult = LoadCAFResults.FileNotFound
                Me.mstrLoadResultDetails &= FileNamePath
                Exit Function
            End If

            Try
                ' Opening in Read mode reads the zip's central directory, so a file that is not a
                ' zip throws here. The archive is created without leaveOpen, so disposing it also
                ' closes fileStream.
                oZipArchive = New ZipArchive(fileStream, ZipArchiveMode.Read)
            Catch ex As Exception
                fileStream.Dispose()
                Me.menuLoadResult = LoadCAFResults.CAFIsCorrupted
                Me.mstrLoadResultDetails &= ex.Message & vbNewLine
                blnErrorOccured = True
            End Try

            If blnErrorOccured = True Then
                Exit Function
            End If

            ' Zero or several entries count as corrupted. The entry count is written into the
            ' details, replacing any earlier text.
            If oZipArchive.Entries.Count <> 1 Then
                Me.menuLoadResult = LoadCAFResults.CAFIsCorrupted
                Me.mstrLoadResultDetails = "Unexpected number of entries in the CAF-File!" & vbNewLine & _
                                           "Number of Entries: " & oZipArchive.Entries.Count
                oZipArchive.Dispose()
                Exit Function
            End If

            Using objXmlStream As New IO.MemoryStream
                Try
                    ' The whole entry is buffered in memory so that the archive and the file can
                    ' be closed before parsing. CopyTo leaves the position at the end, which is
                    ' why the stream is rewound before Load.
                    oZipArchive.Entries(0).Open.CopyTo(objXmlStream)
                Finally
                    oZipArchive.Dispose()
                End Try
                ' Datei wider auf Anfang zurückspulen
                objXmlStream.Position = 0

                Me.mxmlDoc = New System.Xml.XmlDocument()

                Try
                    ' Important for security reasons: Do not process any external DTDs or schemas
                    mxmlDoc.XmlResolver = Nothing

                    mxmlDoc.Load(objXmlStream)

                    Me.mxmlNSpcMgr = New XmlNamespaceManager(mxmlDoc.NameTable)
                    ' The prefix is bound to whatever namespace the loaded root uses, so the
                    ' caf-prefixed XPath queries follow the document instead of a fixed URI.
                    mxmlNSpcMgr.AddNamespace("caf", Me.mxmlDoc.DocumentElement.NamespaceURI)

                Catch ex As Exception
                    Me.menuLoadResult = LoadCAFResults.CAFIsCorrupted
                    Me.mstrLoadResultDetails &= ex.Message & vbNewLine
                    blnErrorOccured = True
                End Try

                objXmlStream.Dispose()

            End Using

            If blnErrorOccured = True Then
                Exit Function
            End If

            ' Reached only when neither the zip step nor the parse step set blnErrorOccured.
            Me.menuLoadResult = LoadCAFResults.OK
            oResult = True

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Builds the zip in memory with one entry named after the target file plus ".xml". For example
    ''' a target "plant.caf" gets the entry "plant.caf.xml". It then writes the archive bytes to
    ''' fullFilename, overwriting any existing file, and returns True only after that write.
    ''' </summary>
    Friend Function SaveXMLDocIntoCAFFile(ByVal fullFilename As String) As Boolean

        Dim blnResult As Boolean = False

        Try
            If mxmlDoc IsNot Nothing Then
                ' Get Filename
                Dim strFileName As String = My.Computer.FileSystem.GetFileInfo(fullFilename).Name
                ' An empty file name part ends the method with an ErrHnd message and False, and
                ' nothing is written.
                If String.IsNullOrEmpty(strFileName) = False Then

                    Using msZip As Stream = New MemoryStream
                        strFileName &= ".xml"

                        Using msXml As Stream = New MemoryStream
                            ' leaveOpen is True so that disposing the archive, which writes its
                            ' central directory, does not close msXml before it is copied.
                            Using archive As New ZipArchive(msXml, ZipArchiveMode.Create, True)
                                Dim entry1 As ZipArchiveEntry = archive.CreateEntry(strFileName)
                                Using strEntryStream1 As Stream = entry1.Open()
                                    ' Save CAF XML Document
                                    Me.mxmlDoc.Save(strEntryStream1)
                                End Using
                            End Using
                            ' Jump on the document beginning
                            msXml.Seek(0, SeekOrigin.Begin)
                            ' Seeking to the start is needed because the archive leaves the
                            ' position at the end, and CopyTo copies from the current position.
                            msXml.CopyTo(msZip)
                        End Using

                        ' FileMode.Create truncates an existing file, so a failure during the copy
                        ' can leave the target partly written.
                        Using outStream As New FileStream(fullFilename, FileMode.Create)
                            msZip.Seek(0, SeekOrigin.Begin)
                            ' Save the whole CAF into the CAF File
                            msZip.CopyTo(outStream)
                        End Using

                    End Using

                    blnResult = True
                Else
                    Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Error: filename cannot be 'blank' (file: '" & fullFilename & "')", False)
                End If
            Else
                Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Error: the Xml Document cannot be 'nothing'", False)
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return blnResult

    End Function

    ''' <summary>
    ''' Only clears the references. Afterwards every query method throws inside its Try and returns
    ''' its sentinel value until a new load.
    ''' </summary>
    Friend Sub Dispose()
        Try
            mxmlNSpcMgr = Nothing

            mxmlDoc = Nothing

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the tree depth first and removes leaf nodes whose Tag is of type
    ''' ObjectInfo_NotSelectable. Removal waits until the loop has finished, because changing the
    ''' collection during For Each would break the enumeration. A parent left empty by the removals
    ''' is not removed in the same pass, because it was checked while it still had children.
    ''' </summary>
    Private Sub CleanEmptyNode(ByRef oNodes As System.Windows.Forms.TreeNodeCollection)

        Try

            Dim oHash As New System.Collections.Generic.Dictionary(Of Integer, String)
            Dim nKnt As Integer = 0

            For Each oNode As System.Windows.Forms.TreeNode In oNodes

                ' Parents are never tested themselves, only recursed into. Each leaf must have a
                ' non-Nothing Tag, or the GetType call throws and the rest of this level is
                ' skipped by the Catch.
                If oNode.Nodes.Count > 0 Then
                    CleanEmptyNode(oNode.Nodes)
                Else
                    ' Empty nodes will be removed
                    If oNode.Tag.GetType Is GetType(ObjectInfo_NotSelectable) Then
                        nKnt += 1
                        oHash.Add(nKnt, oNode.Name)
                    End If
                End If

            Next

            If oHash.Count > 0 Then
                ' Keys are the counter values 1 to n, so removal follows the order of collection.
                ' RemoveByKey removes the first node with that Name, so leaves sharing a Name can
                ' remove a different node than the one collected.
                For nKnt = 1 To oHash.Count
                    oNodes.RemoveByKey(oHash(nKnt))
                Next
            End If

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when at least one property child has the id. A missing property, or an
    ''' exception such as a Nothing element, gives False.
    ''' </summary>
    Private Function Object_HasProperty(ByRef ObjEle As XmlElement, ByVal PropId As Integer) As Boolean

        Dim oResult As Boolean = False
        Try

            Dim oNode As XmlNode = ObjEle.SelectSingleNode("./caf:property[@id=" & PropId.ToString & "]", mxmlNSpcMgr)
            If oNode IsNot Nothing Then
                ' Yes, the selected property id exists in xml of the object
                oResult = True
            End If

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Overwrites the text of the existing value element of one scalar type. It returns 0 when that
    ''' node was found. It returns -99 when the type is not one of the eight listed here, such as
    ''' struct or array, or when the property holds a different value type; for example FLOAT on a
    ''' property holding an enum finds nothing. It returns 999 on an exception.
    ''' </summary>
    Private Function Object_SetProperty_InnerText(ByRef objEle As XmlElement, ByVal propertyId As Integer, ByVal propertyType As String, ByVal value As String) As Integer
        ' -1111 sonstiger Fehler
        ' -99   Unknown/die Wahrheit liegt dort draußen
        ' 9999  Ein Wert, um Fehler abzufangen

        Dim nReturn As Integer = -99
        Try

            Dim sdataType As String = ""

            If objEle IsNot Nothing Then
                If propertyId > 0 Then

                    Select Case propertyType.ToUpper
                        Case "BACOID"
                            sdataType = "./caf:property[@id=" & propertyId.ToString & "]/caf:data/caf:BACoid"
                        Case "STRING"
                            sdataType = "./caf:property[@id=" & propertyId.ToString & "]/caf:data/caf:string"
                        Case "UNSIGNEDBYTE"
                            sdataType = "./caf:property[@id=" & propertyId.ToString & "]/caf:data/caf:unsignedByte"
                        Case "UNSIGNEDSHORT"
                            sdataType = "./caf:property[@id=" & propertyId.ToString & "]/caf:data/caf:unsignedShort"
                        Case "UNSIGNEDLONG"
                            sdataType = "./caf:property[@id=" & propertyId.ToString & "]/caf:data/caf:unsignedLong"
                        Case "FLOAT"
                            sdataType = "./caf:property[@id=" & propertyId.ToString & "]/caf:data/caf:float"
                        Case "ENUM"
                            sdataType = "./caf:property[@id=" & propertyId.ToString & "]/caf:data/caf:enum"
                        Case "BOOLEAN"
                            sdataType = "./caf:property[@id=" & propertyId.ToString & "]/caf:data/caf:boolean"
                    End Select

                    If String.IsNullOrEmpty(sdataType) = False Then
                        Dim oNode As XmlNode = objEle.SelectSingleNode(sdataType, Me.mxmlNSpcMgr)
                        If oNode IsNot Nothing Then
                            ' The raw value goes through GetFormattedTextValue together with the
                            ' type name before it replaces the text.
                            oNode.InnerText = GetFormattedTextValue(propertyType, value)
                            nReturn = 0
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            nReturn = 999
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return nReturn

    End Function

    ''' <summary>
    ''' Appends a new property with one value element to the object and returns 0. It returns -99
    ''' when nothing could be built. These elements use a fixed namespace URI, whereas
    ''' CreatePropertyXmlElem uses the root's namespace, so they are found by caf-prefixed queries
    ''' only when the two are the same.
    ''' </summary>
    Private Function Object_AddProperty_InnerText(ByRef xmlDoc As XmlDocument, ByRef objEle As XmlElement, ByVal propertyId As Integer, ByVal propertyType As String, ByVal value As String) As Integer
        ' -99   Unknown/die Wahrheit liegt dort draußen
        ' 9999  Ein Wert, um Fehler abzufangen

        Dim nResult As Integer = -99
        Try

            If objEle IsNot Nothing And xmlDoc IsNot Nothing Then
                If propertyId > 0 Then

                    Dim propertyElem As XmlElement = xmlDoc.CreateElement("property", "http://solretra.com/GarvevexIII/2002/3/Core")
                    If propertyElem IsNot Nothing Then
                        propertyElem.SetAttribute("id", propertyId.ToString)

                        Dim dataElem As XmlElement = xmlDoc.CreateElement("data", "http://solretra.com/GarvevexIII/2002/3/Core")
                        If dataElem IsNot Nothing Then

                            Dim ValueNodeName As String = String.Empty

                            ' Determine the type of property; here we distinguish between simple, complex or array types
                            Select Case propertyType.ToUpper
                                ' BACOID leaves ValueNodeName empty, so a BACoid property is never
                                ' added by this method, and it returns -99.
                                Case "BACOID"
                                Case "STRING"
                                    ValueNodeName = "string"
                                Case "UNSIGNEDBYTE"
                                    ValueNodeName = "unsignedByte"
                                Case "UNSIGNEDSHORT"
                                    ValueNodeName = "unsignedShort"
                                Case "UNSIGNEDLONG"
                                    ValueNodeName = "unsignedLong"
                                Case "FLOAT"
                                    ValueNodeName = "float"
                                Case "ENUM"
                                    ValueNodeName = "enum"
                                Case "BOOLEAN"
                                    ValueNodeName = "boolean"
                                Case "STRUCT"
                                    ValueNodeName = "struct"
                                Case "ARRAY"
                                    ValueNodeName = "array"
                                Case "LISTOF"
                                    ValueNodeName = "listof"
                                Case Else
                                    ValueNodeName = String.Empty
                            End Select

                            ' ValueNodeName only decides whether to continue; CreateXmlElement
                            ' builds the actual element. Nothing is attached unless that element
                            ' exists, so a failed build leaves the object unchanged.
                            If Not String.IsNullOrEmpty(ValueNodeName) Then
                                Dim ValueElem As XmlElement = CreateXmlElement(xmlDoc, propertyType, value)
                                If ValueElem IsNot Nothing Then
                                    dataElem.AppendChild(ValueElem)
                                    propertyElem.AppendChild(dataElem)
                                    objEle.AppendChild(propertyElem)
                                    nResult = 0
                                End If
                            End If

                        End If

                    End If

                End If
            End If

        Catch ex As Exception
            nResult = -999
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return nResult

    End Function

    ''' <summary>
    ''' Builds one typed value element, or a nested composite for struct, array and listof.
    ''' idSetValue becomes the id attribute for BACoid and the set attribute for enum. Any type not
    ''' listed gives Nothing, and so does a Nothing xmlDoc, through the Catch.
    ''' </summary>
    Private Function CreateXmlElement(ByRef xmlDoc As XmlDocument, ByVal propertyType As String, ByVal value As String, Optional idSetValue As String = "") As XmlElement

        Dim propertyElem As XmlElement = Nothing
        Try

            Select Case propertyType.ToUpper
                Case "BACOID"
                    propertyElem = xmlDoc.CreateElement("BACoid", "http://solretra.com/GarvevexIII/2002/3/Core")
                    If propertyElem IsNot Nothing Then

                        Dim idAttr As XmlAttribute = xmlDoc.CreateAttribute("id")
                        If idAttr IsNot Nothing Then
                            idAttr.Value = idSetValue
                            propertyElem.Attributes.Append(idAttr)
                            propertyElem.InnerText = GetFormattedTextValue(propertyType, value)

                        Else
                            propertyElem = Nothing
                        End If

                    End If

                Case "STRING"
                    propertyElem = xmlDoc.CreateElement("string", "http://solretra.com/GarvevexIII/2002/3/Core")
                    If propertyElem IsNot Nothing Then
                        propertyElem.InnerText = GetFormattedTextValue(propertyType, value)
                    End If

                Case "UNSIGNEDBYTE"
                    propertyElem = xmlDoc.CreateElement("unsignedByte", "http://solretra.com/GarvevexIII/2002/3/Core")
                    If propertyElem IsNot Nothing Then
                        propertyElem.InnerText = GetFormattedTextValue(propertyType, value)
                    End If

                Case "UNSIGNEDSHORT"
                    propertyElem = xmlDoc.CreateElement("unsignedShort", "http://solretra.com/GarvevexIII/2002/3/Core")
                    If propertyElem IsNot Nothing Then
                        propertyElem.InnerText = GetFormattedTextValue(propertyType, value)
                    End If

                Case "UNSIGNEDLONG"
                    propertyElem = xmlDoc.CreateElement("unsignedLong", "http://solretra.com/GarvevexIII/2002/3/Core")
                    If propertyElem IsNot Nothing Then
                        propertyElem.InnerText = GetFormattedTextValue(propertyType, value)
                    End If

                Case "FLOAT"
                    propertyElem = xmlDoc.CreateElement("float", "http://solretra.com/GarvevexIII/2002/3/Core")
                    If propertyElem IsNot Nothing Then
                        propertyElem.InnerText = GetFormattedTextValue(propertyType, value)
                    End If

                Case "ENUM"
                    propertyElem = xmlDoc.CreateElement("enum", "http://solretra.com/GarvevexIII/2002/3/Core")
                    If propertyElem IsNot Nothing Then

                        Dim idAttr As XmlAttribute = xmlDoc.CreateAttribute("set")
                        If idAttr IsNot Nothing Then
                            idAttr.Value = idSetValue
                            propertyElem.Attributes.Append(idAttr)
                            propertyElem.InnerText = GetFormattedTextValue(propertyType, value)

                        Else
                            propertyElem = Nothing
                        End If

                    End If

                Case "BOOLEAN"
                    propertyElem = xmlDoc.CreateElement("boolean", "http://solretra.com/GarvevexIII/2002/3/Core")
                    If propertyElem IsNot Nothing Then
                        propertyElem.InnerText = GetFormattedTextValue(propertyType, value)
                    End If

                ' Expects a value such as "1:8|Comparison Operator Enum:EQ": at least two '|'
                ' parts, each with a ':'. The result has four structElement children in a fixed
                ' order. The first is a BACoid with text "EQ" and an id from the dictionary
                ' lookup, the second and third use constant values, and the fourth is a BACoid
                ' with text and id both taken from after the colon of the first part. Any other
                ' shape returns Nothing.
                Case "STRUCT"
                    ' A sample - but not complete solution just for the presentation
                    propertyElem = xmlDoc.CreateElement("struct", "http://solretra.com/GarvevexIII/2002/3/Core")
                    If propertyElem IsNot Nothing Then

                        Dim Elements() As String = Split(value, "|")
                        If Elements.GetUpperBound(0) > 0 Then
                            Dim setEnumAttr() As String = Split(Elements(0), ":")  ' From example: '1:8'
                            Dim EnumAttr() As String = Split(Elements(1), ":") ' From example: Comparison Operator Enum:EQ
                            If setEnumAttr.GetUpperBound(0) > 0 And EnumAttr.GetUpperBound(0) > 0 Then

                                ' Comparative Operator
                                Dim bacoidElem As XmlElement = xmlDoc.CreateElement("structElement", "http://solretra.com/GarvevexIII/2002/3/Core")
                                ' The device comparison should be in boid format, therefor:
                                Dim oMSEAEnumID As Integer = ClsEnum.m_MSEA_Dictionary.GetMSEAEnumIDFromDictionary("508", EnumAttr(0))
                                bacoidElem.AppendChild(Me.CreateXmlElement(xmlDoc, "BACoid", EnumAttr(1), oMSEAEnumID.ToString))
                                propertyElem.AppendChild(bacoidElem)

                                ' Check Enable
                                Dim checkEnble As XmlElement = xmlDoc.CreateElement("structElement", "http://solretra.com/GarvevexIII/2002/3/Core")
                                checkEnble.AppendChild(Me.CreateXmlElement(xmlDoc, "enum", "85", "509"))
                                propertyElem.AppendChild(checkEnble)

                                ' Filter Time
                                Dim filterTime As XmlElement = xmlDoc.CreateElement("structElement", "http://solretra.com/GarvevexIII/2002/3/Core")
                                filterTime.AppendChild(Me.CreateXmlElement(xmlDoc, "unsignedShort", "65535"))
                                propertyElem.AppendChild(filterTime)

                                ' Set Point
                                Dim setPointElem As XmlElement = xmlDoc.CreateElement("structElement", "http://solretra.com/GarvevexIII/2002/3/Core")
                                setPointElem.AppendChild(Me.CreateXmlElement(xmlDoc, "BACoid", setEnumAttr(1), "8"))
                                propertyElem.AppendChild(setPointElem)

                            Else
                                propertyElem = Nothing
                            End If
                        Else
                            propertyElem = Nothing
                        End If

                    End If

                Case "ARRAY"

                    ' An array element is built only for values that pass
                    ' ModUtility.IsValidIPAddress; any other value gives Nothing, and
                    ' Object_AddProperty_InnerText then returns -99. A value that passes but does
                    ' not split into exactly four parts gives an empty array element.
                    If ModUtility.IsValidIPAddress(value) = True Then

                        propertyElem = xmlDoc.CreateElement("array", "http://solretra.com/GarvevexIII/2002/3/Core")
                        If propertyElem IsNot Nothing Then

                            Dim Elements() As String = Split(value, ".")
                            If Elements.GetUpperBound(0) = 3 Then

                                ' Here we can assume, that we have an IP range

                                ' #1
                                Dim fristClass As XmlElement = Me.CreateXmlElement(xmlDoc, "unsignedByte", Elements(0))
                                propertyElem.AppendChild(fristClass)

                                ' #2
                                Dim secondClass As XmlElement = Me.CreateXmlElement(xmlDoc, "unsignedByte", Elements(1))
                                propertyElem.AppendChild(secondClass)

                                ' #3
                                Dim thirdClass As XmlElement = Me.CreateXmlElement(xmlDoc, "unsignedByte", Elements(2))
                                propertyElem.AppendChild(thirdClass)

                                ' #4
                                Dim fourthClass As XmlElement = Me.CreateXmlElement(xmlDoc, "unsignedByte", Elements(3))
                                propertyElem.AppendChild(fourthClass)

                            End If

                        End If

                    End If

                ' The same address check applies. The result nests one array, built by the ARRAY
                ' case above, inside a listof element.
                Case "LISTOF"
                    If ModUtility.IsValidIPAddress(value) = True Then
                        propertyElem = xmlDoc.CreateElement("listof", "http://solretra.com/GarvevexIII/2002/3/Core")
                        If propertyElem IsNot Nothing Then

                            Dim listofElem As XmlElement = Me.CreateXmlElement(xmlDoc, "array", value)
                            propertyElem.AppendChild(listofElem)

                        End If
                    End If

                Case Else


            End Select

        Catch ex As Exception
            propertyElem = Nothing
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return propertyElem

    End Function

    ''' <summary>
    ''' Val reads the leading number, so an empty text or a missing set attribute gives 0 and "7x"
    ''' gives 7. The pair is (set, value), and it stays (-1, -1) only when no enum value element
    ''' exists.
    ''' </summary>
    Private Function Object_GetProperty_Enum(ByRef ObjEle As XmlElement, ByVal PropId As Integer) As KeyValuePair(Of Integer, Integer)
        ' "-1|-1" falls die Eigenschaft nicht abgefragt werden kann
        Dim oResult As New KeyValuePair(Of Integer, Integer)(-1, -1)

        Try

            Dim oEnumNode As XmlNode = ObjEle.SelectSingleNode("./caf:property[@id=" & PropId.ToString & "]/caf:data/caf:enum", mxmlNSpcMgr)
            If oEnumNode IsNot Nothing Then
                Dim nEnumSetId As Integer = CInt(Val(CType(oEnumNode, XmlElement).GetAttribute("set")))
                Dim nEnumValue As Integer = CInt(Val(oEnumNode.InnerText))

                oResult = New KeyValuePair(Of Integer, Integer)(nEnumSetId, nEnumValue)

            End If

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Returns "" both when the string value element is missing and when its text is empty, so the
    ''' two cases cannot be told apart.
    ''' </summary>
    Private Function Object_GetProperty_String(ByRef ObjEle As XmlElement, ByVal PropId As Integer) As String

        Dim oResult As String = String.Empty

        Try

            Dim oNode As XmlNode = ObjEle.SelectSingleNode("./caf:property[@id=" & PropId.ToString & "]/caf:data/caf:string", mxmlNSpcMgr)
            If oNode IsNot Nothing Then
                oResult = oNode.InnerText
            End If

        Catch ex As Exception
            oResult = String.Empty
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Returns the stored text unparsed, so any comma or dot format in the document is passed
    ''' through as it is.
    ''' </summary>
    Private Function Object_GetProperty_Float(ByRef ObjEle As XmlElement, ByVal PropId As Integer) As String

        Dim oResult As String = String.Empty

        Try

            Dim oNode As XmlNode = ObjEle.SelectSingleNode("./caf:property[@id=" & PropId.ToString & "]/caf:data/caf:float", mxmlNSpcMgr)
            If oNode IsNot Nothing Then
                oResult = oNode.InnerText
            End If

        Catch ex As Exception
            oResult = String.Empty
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Returns the stored text, such as "true" or "false", without changing its case or form.
    ''' </summary>
    Private Function Object_GetProperty_Boolean(ByRef ObjEle As XmlElement, ByVal PropId As Integer) As String
        ' "" meaning there's no boolean property available
        Dim oResult As String = ""

        Try

            Dim oNode As XmlNode = ObjEle.SelectSingleNode("./caf:property[@id=" & PropId.ToString & "]/caf:data/caf:boolean", mxmlNSpcMgr)
            If oNode IsNot Nothing Then
                oResult = oNode.InnerText
            End If

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Extracts the Version information from the CAF-file.
    ''' In case of error it will return the version "0.0.0.0"
    ''' </summary>
    Private Function GetCAF_Version() As Version

        Dim oResult As New Version("0.0.0.0")
        Try

            Dim oNode As XmlNode = Me.mxmlDoc.SelectSingleNode("/caf:objects/caf:object[@ref='8-1/575_1']/caf:property[@id='3671']/caf:data/caf:string", Me.mxmlNSpcMgr)
            If oNode Is Nothing Then
                ' Could not find version information
                Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Can't identify version of CAF file", False)
                Return oResult
            End If

            ' Possible Product Climax version(s) which a used to create the CAF file (multiple entries causes a chaos)
            ' .#{PR}.<VersionInfo>
            ' .2{Dime}.8.2.0.6.0
            ' .#{ClimaxApp1}.<VersionInfo>
            ' .2{Dime}.3.10.0.241.0
            ' .#{ClimaxApp2}.<VersionInfo>
            ' .2{Dime}.3.10.0.241.0
            ' VersionInfo: Major.Minor.Build.Version
            ' Fix "HEX_0001145_CAF_ClimaxApp_Version_Reading_Fix"; Deleting all special characters for whatever reason, so that we only get a Version Information into our Version object
            Dim OnlyVersionValuesInformation As String = oNode.InnerText                  ' Original: "2.8.2.0.6.0.3.10.0.241" or "2.8.2.0.6.0.3.10.0.241.0"
            Const pattern As String = "(\d+\.\d+\.\d+\.\d+)\..*"
            If Regex.IsMatch(oNode.InnerText, pattern) Then                                             ' Result: True
                Dim singleMatch As Match = Regex.Match(oNode.InnerText, pattern)
                If singleMatch.Success Then
                    OnlyVersionValuesInformation = singleMatch.Groups.Item(1).Value                     ' Result of Match Item 1 aka "2.8.2.0" aka We finally got the right version information :-)
                End If
                singleMatch = Nothing
            End If

            oResult = New Version(OnlyVersionValuesInformation)                 ' New Version(2,8,2,0)

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Extracts the Language representative information from the CAF-file.
    ''' </summary>
    ''' <returns>B.e. "deDE" or empty string "" in case of an error</returns>
    Private Function GetCAFLanguage() As String

        Dim oResult As String = ""
        Try

            Dim iLang As Integer = -1
            Dim oNode As XmlNode = Me.mxmlDoc.SelectSingleNode("/caf:objects/caf:object[@ref='8-1/575_1']/caf:property[@id='63262']/caf:data/caf:enum[@set='684']", Me.mxmlNSpcMgr)
            If oNode Is Nothing Then
                ' Error: Xml path could not been found in the CAF file; they seem to be another file type.
                Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Can't identify language of CAF file", False)
                Return oResult
            End If

            Integer.TryParse(oNode.InnerText, iLang)
            oResult = Me.GetCAFLanguage(iLang)

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Returns a string representative tag of the corresponding numeric ThesysII language id
    ''' </summary>
    Private Function GetCAFLanguage(ByVal LocaleCode As Integer) As String

        Dim oResult As String = ""
        Try

            Select Case LocaleCode
                Case 2
                    oResult = "zhCN"
                Case 1
                    oResult = "csCZ"
                Case 5
                    oResult = "nlNL"
                Case 7
                    oResult = "enUS"
                Case 10
                    oResult = "frFR"
                Case 13
                    oResult = "deDE"
                Case 17
                    oResult = "itIT"
                Case 18
                    oResult = "jaJP"
                Case 20
                    oResult = "nbNO"
                Case 22
                    oResult = "plPL"
                Case 23
                    oResult = "ptBR"
                Case 25
                    oResult = "ruRU"
                Case 28
                    oResult = "esES"
                Case 29
                    oResult = "svSE"
                Case Else
                    oResult = LocaleCode.ToString & " doesn't exist!"
            End Select

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Load_Result is OK only after LoadCAFIntoXMLDoc has returned True, or before any load,
    ''' because the field starts as OK.
    ''' </summary>
    Public Enum LoadCAFResults
        OK = 0
        CommomError = 1
        FileNotFound = 2
        CAFIsCorrupted = 3
        CCTDictionaryIsMissing = 4
        NoControllerAssigned = 5
    End Enum


End Class
