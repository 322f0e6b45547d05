''' <summary>
''' Readers of one list element of the controller information reply
''' (&lt;listElement&gt;&lt;type&gt;value&lt;/type&gt;&lt;/listElement&gt;).
''' </summary>
Partial Public Class ClsControllerInfo

    Private Shared Function GetListElementValueString(ByVal listElement As System.Xml.XmlNode) As String
        Return If(listElement Is Nothing, String.Empty, listElement.InnerText)
    End Function

    Private Shared Function GetListElementValueUShort(ByVal listElement As System.Xml.XmlNode) As UShort
        Return GetUSht(GetListElementValueString(listElement), 0, 0)
    End Function

    Private Shared Function GetListElementValueEnum(ByVal listElement As System.Xml.XmlNode) As UShort
        Return GetListElementValueUShort(listElement)
    End Function

    Private Shared Function GetListElementValueByte(ByVal listElement As System.Xml.XmlNode) As Byte
        Return GetByte(GetListElementValueString(listElement), 0, 0)
    End Function

    Private Shared Function GetListElementValueFloat(ByVal listElement As System.Xml.XmlNode) As Single
        Return GetSng(CObj(GetListElementValueString(listElement)), 0, 0)
    End Function

    Private Shared Function GetListElementValueBool(ByVal listElement As System.Xml.XmlNode) As Boolean
        Return GetBln(GetListElementValueString(listElement), False, False)
    End Function

    ''' <summary>
    ''' A BACnet object identifier &lt;BACoid id="type"&gt;instance&lt;/BACoid&gt; as "type:instance".
    ''' </summary>
    Private Shared Function GetListElementValueBACoid(ByVal listElement As System.Xml.XmlNode) As String
        Dim value As System.Xml.XmlNode = If(listElement Is Nothing, Nothing, listElement.SelectSingleNode("*[@id]"))
        If value Is Nothing Then Return GetListElementValueString(listElement)
        Return value.Attributes("id").Value & ":" & value.InnerText
    End Function

    ''' <summary>
    ''' An IPv4 address held as octets (an array or list of four numbers). Format 1 is the address
    ''' itself; format 3 is a structure (network number, address, port), of which the address is
    ''' the four octets after the first value.
    ''' </summary>
    Private Shared Function GetListElementValueAddressString(ByVal listElement As System.Xml.XmlNode, ByVal addressFormat As Integer) As String
        If listElement Is Nothing Then Return String.Empty
        Dim octets As New List(Of String)
        For Each leaf As System.Xml.XmlNode In listElement.SelectNodes(".//*[not(*)]")
            octets.Add(leaf.InnerText.Trim)
        Next
        Dim first As Integer = If(addressFormat = 3 AndAlso octets.Count > 4, 1, 0)
        If octets.Count - first < 4 Then Return listElement.InnerText.Trim
        Return String.Join(".", octets.GetRange(first, 4))
    End Function

End Class
