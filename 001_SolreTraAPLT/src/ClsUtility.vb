Imports System.Xml

''' <summary>
''' Shared converters that turn loose text or XML node content into typed values, falling back
''' to a default or error value instead of throwing. Several of them show a message box on
''' failure.
''' </summary>
Public Class ClsUtility

    ''' <summary>
    ''' Determines if the provided object can be converted to a boolean value.  The return should be the converted boolean value or the provided default value.  If there is an error then return the specified error value.
    ''' </summary>
    ''' <param name="objValue">[in] Value to parse.</param>
    ''' <param name="DefaultValue">[in] The default value if the object is not what we expect.</param>
    ''' <param name="ErrorValue">[in] The default value if there is an error.</param>
    ''' <returns>The converted value.</returns>
    Public Shared Function GetBln(ByVal objValue As Object, Optional ByVal DefaultValue As Boolean = False, Optional ByVal ErrorValue As Boolean = False) As Boolean
        Dim bReturnValue As Boolean = DefaultValue

        Try

            ' Only Nothing keeps DefaultValue. Any other value not listed below becomes False,
            ' so DefaultValue never applies to unrecognised text.
            If (objValue IsNot Nothing) Then
                ' Matching ignores case, so "yes", "Yes" and "YES" all give True, as does
                ' "-1".
                Select Case UCase(objValue.ToString)
                    Case "1", "-1", "T", "TRUE", "Y", "YES"
                        bReturnValue = True
                    Case Else
                        bReturnValue = False
                End Select
            End If

        Catch ex As Exception
            ' Errors return ErrorValue but also show a modal message box.
            bReturnValue = ErrorValue
            MsgBox(ex.Message)
        End Try

        Return bReturnValue
    End Function


    ''' <summary>
    ''' Attempts to parse the string for an Int value.
    ''' </summary>
    ''' <param name="stringValue">The value to parse.</param>
    ''' <param name="DefaultValue">The default value to return if stringValue is invalid.</param>
    ''' <param name="ErrorValue">The value returned if there is an error.</param>
    ''' <returns>The parsed value, or the default value if parsing the value failed.</returns>
    Public Shared Function GetInt(ByVal stringValue As String, Optional ByVal DefaultValue As Int32 = 0, Optional ByVal ErrorValue As Int32 = 0) As Int32
        Dim value As Integer = DefaultValue

        Try
            ' IsNumeric accepts text that Integer.Parse rejects, such as "1.5" or
            ' "3000000000". Those reach the catch and return ErrorValue, while non-numeric
            ' text or Nothing returns DefaultValue.
            If IsNumeric(stringValue) Then
                value = Integer.Parse(stringValue)
            End If
        Catch ex As Exception
            value = ErrorValue
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Gets the value of a UShort
    ''' </summary>
    ''' <param name="stringValue">String value to be parsed</param>
    ''' <param name="DefaultValue">The default value</param>
    ''' <param name="ErrorValue">Value that represents an error</param>
    ''' <returns></returns>
    Public Shared Function GetUShort(ByVal stringValue As String, Optional ByVal DefaultValue As UInt16 = 0, Optional ByVal ErrorValue As UInt16 = 0) As UInt16
        Dim uShortVal As UInt16 = DefaultValue

        Try
            ' Negative numbers and values above 65535 pass IsNumeric but fail UInt16.Parse, so
            ' they return ErrorValue.
            If IsNumeric(stringValue) Then
                uShortVal = UInt16.Parse(stringValue)
            End If
        Catch ex As Exception
            uShortVal = ErrorValue
        End Try

        Return uShortVal
    End Function

    ''' <summary>
    ''' Gets the value of a ULong
    ''' </summary>
    ''' <param name="stringValue">String value to be Parsed</param>
    ''' <param name="DefaultValue">The default value</param>
    ''' <param name="ErrorValue">Value that represents an error</param>
    ''' <returns></returns>
    Public Shared Function GetULong(ByVal stringValue As String, Optional ByVal DefaultValue As UInt64 = 0, Optional ByVal ErrorValue As UInt64 = 0) As UInt64
        Dim uLongVal As UInt64 = DefaultValue

        Try
            ' Negative or fractional numbers pass IsNumeric but fail UInt64.Parse, so they
            ' return ErrorValue.
            If IsNumeric(stringValue) Then
                uLongVal = UInt64.Parse(stringValue)
            End If
        Catch ex As Exception
            uLongVal = ErrorValue
        End Try

        Return uLongVal
    End Function

    ''' <summary>
    ''' Gets the bounded value of a single XmlNode object
    ''' </summary>
    Public Shared Function GetListElementValueString(ByVal listElement As XmlNode) As String
        Dim value As String = ""
        Try
            ' ChildNodes(0) is Nothing when the node has no children, so an empty element
            ' returns "". Only the first child's text is read.
            If listElement.ChildNodes(0) IsNot Nothing Then
                value = listElement.ChildNodes(0).InnerText
            End If
        Catch ex As Exception
            value = ""
            MsgBox(ex.Message)
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Gets the bounded value of a single XmlNode object
    ''' </summary>
    Public Shared Function GetListElementValueAddressString(ByVal listElement As XmlNode, Optional ByVal ChildLevel As Integer = 1) As String
        Dim value As String = ""
        Try
            Dim parentNode As XmlNode = listElement.ChildNodes(0)
            If parentNode IsNot Nothing Then
                ' A ChildLevel outside 1 to 4, a missing step, or a child count other than
                ' four all return "".
                Select Case ChildLevel
                    Case 1
                        If parentNode.ChildNodes.Count = 4 Then
                            For Each addressItem As XmlNode In parentNode.ChildNodes
                                If Not String.IsNullOrEmpty(value) Then
                                    value += "."
                                End If
                                value += addressItem.InnerText
                            Next
                        End If
                    Case 2
                        Dim childNode As XmlNode = parentNode.ChildNodes(0)
                        If childNode IsNot Nothing Then
                            If childNode.ChildNodes.Count = 4 Then
                                For Each addressItem As XmlNode In childNode.ChildNodes
                                    If Not String.IsNullOrEmpty(value) Then
                                        value += "."
                                    End If
                                    value += addressItem.InnerText
                                Next
                            End If
                        End If
                    Case 3
                        Dim childNode As XmlNode = parentNode.ChildNodes(0)
                        If childNode IsNot Nothing Then
                            Dim grandChildNode As XmlNode = childNode.ChildNodes(0)
                            If grandChildNode IsNot Nothing Then
                                If grandChildNode.ChildNodes.Count = 4 Then
                                    For Each addressItem As XmlNode In grandChildNode.ChildNodes
                                        If Not String.IsNullOrEmpty(value) Then
                                            value += "."
                                        End If
                                        value += addressItem.InnerText
                                    Next
                                End If
                            End If
                        End If
                    Case 4
                        Dim childNode As XmlNode = parentNode.ChildNodes(0)
                        If childNode IsNot Nothing Then
                            Dim grandChildNode As XmlNode = childNode.ChildNodes(0)
                            If grandChildNode IsNot Nothing Then
                                Dim greatGrandChildNode As XmlNode = grandChildNode.ChildNodes(0)
                                If greatGrandChildNode IsNot Nothing Then
                                    If greatGrandChildNode.ChildNodes.Count = 4 Then
                                        For Each addressItem As XmlNode In greatGrandChildNode.ChildNodes
                                            If Not String.IsNullOrEmpty(value) Then
                                                value += "."
                                            End If
                                            value += addressItem.InnerText
                                        Next
                                    End If
                                End If
                            End If
                        End If
                End Select
            End If

        Catch ex As Exception
            value = ""
            MsgBox(ex.Message)
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Gets the bounded value of a single XmlNode object
    ''' </summary>
    Public Shared Function GetListElementValueEnum(ByVal listElement As XmlNode) As UInt16
        Dim value As UInt16 = 0
        Try
            If listElement.ChildNodes(0) IsNot Nothing Then
                Dim item As String = listElement.ChildNodes(0).InnerText
                ' Text beyond the UInt16 range or with a fraction passes IsNumeric but fails
                ' UInt16.Parse, so the result is 0 after a message box.
                If IsNumeric(item) Then
                    value = UInt16.Parse(item)
                End If
            End If
        Catch ex As Exception
            value = 0
            MsgBox(ex.Message)
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Gets the bounded value of a single XmlNode object
    ''' </summary>
    Public Shared Function GetListElementValueULong(ByVal listElement As XmlNode) As UInt64
        Dim value As UInt64 = 0
        Try
            If listElement.ChildNodes(0) IsNot Nothing Then
                Dim item As String = listElement.ChildNodes(0).InnerText
                ' Negative or fractional text fails UInt64.Parse and returns 0 after a message
                ' box.
                If IsNumeric(item) Then
                    value = UInt64.Parse(item)
                End If
            End If
        Catch ex As Exception
            value = 0
            MsgBox(ex.Message)
        End Try

        Return value
    End Function


    ''' <summary>
    ''' Gets the bounded value of a single XmlNode object
    ''' </summary>
    Public Shared Function GetListElementValueBACoid(ByVal listElement As XmlNode) As String
        Dim value As String = ""
        Try
            Dim id As String = ""
            Dim name As String = ""
            ' The first child must be an element. A text child has no Attributes, so it goes
            ' to the catch and returns "" with a message box.
            If listElement.ChildNodes(0) IsNot Nothing Then
                value = listElement.ChildNodes(0).InnerText
                ' With an id attribute the result is "id:text"; for example, id 8 and text
                ' "AI-1" give "8:AI-1". Without one it is the text alone.
                If listElement.ChildNodes(0).Attributes.ItemOf("id") IsNot Nothing Then
                    name = listElement.ChildNodes(0).InnerText
                    id = listElement.ChildNodes(0).Attributes.ItemOf("id").Value
                    value = id & ":" & name
                End If
            End If
        Catch ex As Exception
            value = ""
            MsgBox(ex.Message)
        End Try

        Return value
    End Function


    ''' <summary>
    ''' Gets the bounded value of a single XmlNode object
    ''' </summary>
    Public Shared Function GetListElementValueFloat(ByVal listElement As XmlNode) As Single
        Dim value As Single = 0
        Try
            If listElement.ChildNodes(0) IsNot Nothing Then
                Dim item As String = listElement.ChildNodes(0).InnerText
                If IsNumeric(item) Then
                    ' CSng parses with the current culture, so the decimal separator must
                    ' match the machine's settings.
                    value = CSng(item)
                End If
            End If
        Catch ex As Exception
            value = 0.0
            MsgBox(ex.Message)
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Gets the bounded value of a single XmlNode object
    ''' </summary>
    Public Shared Function GetListElementValueUShort(ByVal listElement As XmlNode) As UInt16
        Dim value As UInt16 = 0
        Try
            If listElement.ChildNodes(0) IsNot Nothing Then
                Dim item As String = listElement.ChildNodes(0).InnerText
                If IsNumeric(item) Then
                    ' Unlike GetListElementValueEnum, CUShort rounds a fraction instead of
                    ' failing; for example, "2.6" gives 3. Values outside 0 to 65535 return 0.
                    value = CUShort(item)
                End If
            End If
        Catch ex As Exception
            value = 0
            MsgBox(ex.Message)
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Gets the bounded value of a single XmlNode object
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function GetListElementValueByte(ByVal listElement As XmlNode) As Byte
        Dim value As Byte = 0
        Try
            If listElement.ChildNodes(0) IsNot Nothing Then
                Dim item As String = listElement.ChildNodes(0).InnerText
                If IsNumeric(item) Then
                    ' CByte also rounds fractions. Values outside 0 to 255 overflow and return
                    ' 0.
                    value = CByte(item)
                End If
            End If
        Catch ex As Exception
            value = 0
            MsgBox(ex.Message)
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Converts Input Node to boolean value.
    ''' </summary>
    ''' <param name="listElement">Is the TLXML Node.</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function GetListElementValueBool(ByVal listElement As XmlNode) As Boolean
        Dim value As Boolean = False ' This function is designed to return false in Exception cases.

        Try
            If listElement.ChildNodes(0) IsNot Nothing Then
                Dim strValue As String = listElement.ChildNodes(0).InnerText
                ' This accepts fewer true texts than GetBln, so "YES" and "-1" give False
                ' here.
                Select Case UCase(strValue)
                    Case "TRUE", "1", "T", "Y"
                        value = True
                    Case Else
                        value = False
                End Select
            End If
        Catch ex As Exception
            value = False
            MsgBox(ex.Message)
        End Try

        Return value
    End Function

End Class ' ClsUtility
