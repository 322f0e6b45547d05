' Runs fixed XPath queries against a loaded CAF XML document to find its object nodes and read
' single settings: language, unit set, system type, communication type, CCT version and two
' class-set versions. The constructor binds the prefix "caf" to the namespace of the document's
' root element, and every query uses that namespace manager. An instance must therefore be built
' from a loaded document before any query runs, and documents passed in later should use the same
' root namespace. Each method catches its own errors, reports them in a modal box through ErrHnd
' and returns a fixed fallback value instead of throwing.
Imports System.Xml

Public Class XMLHandling
    ''' <summary>
    ''' Stays Nothing if the constructor got Nothing; a prefixed XPath query run with a Nothing
    ''' namespace manager raises an exception, which each method then reports.
    ''' </summary>
    Private mobjNSM As XmlNamespaceManager

    Public ReadOnly Property NameSpaceManager() As XmlNamespaceManager
        Get
            Return Me.mobjNSM
        End Get
    End Property


    Friend Sub New(ByRef xmlDoc As XmlDocument)
        Try
            If xmlDoc IsNot Nothing Then
                mobjNSM = New XmlNamespaceManager(xmlDoc.NameTable)
                ' XPath 1.0 has no default namespace, so the root's namespace needs a prefix
                ' before paths such as /caf:objects can match its elements.
                mobjNSM.AddNamespace("caf", xmlDoc.DocumentElement.NamespaceURI)
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the first object whose ref is ItemReference, or Nothing if none match.
    ''' </summary>
    Friend Function GetObjectNode(ByRef XMLDoc As Xml.XmlDocument, ByVal ItemReference As String) As XmlNode
        Dim objNode As XmlNode = Nothing

        Try
            If XMLDoc IsNot Nothing Then
                ' The reference passes through XmlObjectElement.XPathLiteral before being joined
                ' into the path; only direct object children of the root objects element are
                ' searched.
                objNode = XMLDoc.SelectSingleNode("/caf:objects/caf:object[@ref=" & XmlObjectElement.XPathLiteral(ItemReference) & "]", mobjNSM)
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return objNode
    End Function

    Friend Function GetObjectNodes(ByRef XMLDoc As Xml.XmlDocument) As XmlNodeList
        Dim objNodes As XmlNodeList = Nothing

        Try
            If XMLDoc IsNot Nothing Then
                ' Returns the direct object children of the root in document order. The result is
                ' Nothing when XMLDoc is Nothing or the query fails, and an empty list when there
                ' are none.
                objNodes = XMLDoc.SelectNodes("/caf:objects/caf:object", mobjNSM)
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return objNodes
    End Function


    Friend Function GetCAFLanguage(ByRef XMLDoc As Xml.XmlDocument) As mCCTLocales.CCTLocales
        ' Unknown is returned when the node is missing or the query throws.
        Dim retVal As mCCTLocales.CCTLocales = mCCTLocales.CCTLocales.Unknown

        Try
            Dim loopNode As XmlNode
            Dim tmpLanguageId As Integer = -1

            ' No Nothing check here: a Nothing document raises inside the Try and is reported,
            ' leaving Unknown. The node must also carry set 684, or it counts as missing.
            loopNode = XMLDoc.SelectSingleNode("/caf:objects/caf:object[@ref='8-1/575_1']/caf:property[@id='63262']/caf:data/caf:enum[@set='684']", mobjNSM)
            If loopNode Is Nothing Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "Can't identify language of CAF file")
                ' Exit Try jumps to the Return without entering the Catch, so the message above is
                ' the only one shown.
                Exit Try
            End If
            ' A failed parse leaves tmpLanguageId at 0, not -1, because TryParse writes 0 on
            ' failure. The number is then cast as is, whether or not CCTLocales names it.
            Integer.TryParse(loopNode.InnerText, tmpLanguageId)
            retVal = CType(tmpLanguageId, mCCTLocales.CCTLocales)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

    Friend Function GetCAFUnitSet(ByRef XMLDoc As Xml.XmlDocument) As CAF_Abstract.UnitSets
        ' Imperial is the result for every failure path below.
        Dim retVal As CAF_Abstract.UnitSets = CAF_Abstract.UnitSets.Imperial

        Try
            Dim loopNode As XmlNode
            Dim tmpValue As String
            Dim tmpID As Integer = -1

            ' Unlike the language query, any enum under property 3503 matches, whatever its set
            ' attribute.
            loopNode = XMLDoc.SelectSingleNode("/caf:objects/caf:object[@ref='8-1/575_1']/caf:property[@id='3503']/caf:data/caf:enum", mobjNSM)
            If loopNode Is Nothing Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "Can't identify UnitSet of CAF file")
                Exit Try
            End If
            ' Text that is not a whole number, such as "2.0", stops at the parse check below and
            ' leaves Imperial.
            tmpValue = loopNode.InnerText

            ' Check if tmpValue can be converted to a proper Unitset
            If Not Integer.TryParse(tmpValue, tmpID) Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "'" & tmpValue & "' is not a proper UnitSet value")
                Exit Try
            End If
            ' Enum.GetName returns Nothing for a number that has no member; appending "" turns
            ' that into an empty string, so one comparison catches it and only named values reach
            ' the cast.
            If (System.Enum.GetName(GetType(CAF_Abstract.UnitSets), tmpID) & "") = "" Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "'" & tmpValue & "' is not a proper UnitSet value")
                Exit Try
            End If
            retVal = CType(tmpID, CAF_Abstract.UnitSets)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

    Friend Function GetCAFSystemType(ByRef XMLDoc As Xml.XmlDocument) As Integer
        ' -1 marks a missing node or a query error.
        Dim retVal As Integer = -1

        Try
            Dim loopNode As XmlNode
            Dim tmpValue As String

            loopNode = XMLDoc.SelectSingleNode("/caf:objects/caf:object[@ref='8-1/575_1']/caf:property[@id='3900']/caf:data/caf:unsignedShort", mobjNSM)
            If loopNode Is Nothing Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "Can't identify the SystemType of CAF file")
                Exit Try
            End If
            ' If the parse below fails, TryParse has already set retVal to 0, so malformed text
            ' returns 0 rather than -1.
            tmpValue = loopNode.InnerText

            ' Check if tmpValue can be converted
            If Not Integer.TryParse(tmpValue, retVal) Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "'" & tmpValue & "' is not a proper SystemType value")
                Exit Try
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

    Friend Function GetCAFCommunicationType(ByRef XMLDoc As Xml.XmlDocument) As Definitions.CommunicationTypes
        ' Currently the only two distincted protocols are BACnet and N2
        ' We consider Modbus, Lonworks and everything else as BACnet :))
        Dim retVal As Definitions.CommunicationTypes = Definitions.CommunicationTypes.BACnet

        Try
            Dim checkNode As Xml.XmlNode

            ' Only the existence of object 8-1/246_1 is tested; its content is not read. BACnet is
            ' also the result when the query throws.
            checkNode = XMLDoc.SelectSingleNode("/caf:objects/caf:object[@ref='8-1/246_1']", mobjNSM)
            ' If found, then it's a N2 base CAF file
            If checkNode IsNot Nothing Then
                retVal = Definitions.CommunicationTypes.N2
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function


    Friend Function GetJobInfoNode(ByRef XMLDoc As Xml.XmlDocument) As XmlNode
        Dim objNode As XmlNode = Nothing

        Try
            If XMLDoc IsNot Nothing Then
                ' "jobInfo" is matched both in the caf namespace and in no namespace, because
                ' an unprefixed XPath 1.0 step matches only an element in no namespace.
                objNode = XMLDoc.SelectSingleNode("/caf:objects/caf:jobInfo | /caf:objects/jobInfo", mobjNSM)
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return objNode
    End Function


    Friend Function GetControlSequenceNode(ByRef XMLDoc As Xml.XmlDocument) As XmlNode
        Dim objNode As XmlNode = Nothing

        Try
            If XMLDoc IsNot Nothing Then
                ' Selects by attributes rather than by ref; XPath converts the attribute strings
                ' to numbers for the comparison, so a value written as "0575" also matches 575.
                objNode = XMLDoc.SelectSingleNode("/caf:objects/caf:object[@classid=575 and @objectid=1]", mobjNSM)
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return objNode
    End Function

    Friend Function GetCCTVersion(ByRef xmlDoc As Xml.XmlDocument) As String
        Dim retVal As String = String.Empty

        Try
            If xmlDoc IsNot Nothing Then
                ' <object ref="8-1">
                '   <property id="12">
                '     <!--Version:string  -->
                '     <data><string>16.0.3.1827</string></data>
                '   </property>
                ' </object>
                Dim loopNode As Xml.XmlNode = xmlDoc.SelectSingleNode("/caf:objects/caf:object[@ref='8-1']/caf:property[@id='12']/caf:data/caf:string", mobjNSM)
                ' A missing node and a Nothing document both give an empty string, just as a blank
                ' version would.
                retVal = If((loopNode IsNot Nothing), loopNode.InnerText, String.Empty)
            End If

        Catch ex As Exception
            retVal = String.Empty
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

    Friend Function GetApplicationClassSetVersion(ByRef xmlDoc As Xml.XmlDocument) As UInt16
        Dim retVal As UInt16 = 0

        Try
            If xmlDoc IsNot Nothing Then
                Dim loopNode As Xml.XmlNode = xmlDoc.SelectSingleNode("/caf:objects/caf:object[@ref='8-1']/caf:property[@id='4128']/caf:data/caf:unsignedByte", mobjNSM)
                ' UInt16.Parse throws on text that is not a whole number from 0 to 65535, such as
                ' "300000" or "-1"; the Catch reports it and returns 0, the same value as for a
                ' missing node.
                retVal = If((loopNode IsNot Nothing), UInt16.Parse(loopNode.InnerText), UInt16.Parse("0"))
            End If

        Catch ex As Exception
            retVal = 0
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

    Friend Function GetDeviceModelClassSetVersion(ByRef xmlDoc As Xml.XmlDocument) As UInt16
        Dim retVal As UInt16 = 0

        Try
            If xmlDoc IsNot Nothing Then
                Dim loopNode As Xml.XmlNode = xmlDoc.SelectSingleNode("/caf:objects/caf:object[@ref='8-1']/caf:property[@id='4129']/caf:data/caf:unsignedByte", mobjNSM)
                ' Same rules as the application class-set version, read from property 4129 instead
                ' of 4128.
                retVal = If((loopNode IsNot Nothing), UInt16.Parse(loopNode.InnerText), UInt16.Parse("0"))
            End If

        Catch ex As Exception
            retVal = 0
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

#Region "BACnet coid information class"
    ''' <summary>
    ''' A plain pair of integers with no behaviour; both start at 0.
    ''' </summary>
    Public Class BACoidInfo
        Private mintID As Integer
        Private mintValue As Integer

        Public Property ID() As Integer
            Get
                Return mintID
            End Get
            Set(ByVal value As Integer)
                mintID = value
            End Set
        End Property

        Public Property Value() As Integer
            Get
                Return mintValue
            End Get
            Set(ByVal value As Integer)
                mintValue = value
            End Set
        End Property
    End Class
#End Region


#Region "Local error handling"
    ''' <summary>
    ''' Same modal critical box as in HWDevice; since it never rethrows, each method above returns
    ''' its fallback after the box is closed.
    ''' </summary>
    Private Sub ErrHnd(ByVal ClassReference As String, ByVal MethodName As String, ByVal ErrorMessage As String)
        MsgBox("Error occured!" & vbCrLf &
        "Class: " & ClassReference & vbCrLf &
        "Method: " & MethodName & vbCrLf &
        "Error message: " & ErrorMessage, MsgBoxStyle.Critical)
    End Sub
#End Region

End Class
