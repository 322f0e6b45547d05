' Maps one DeviceAction XML element, with Neccessity and Details as child elements and Type as an
' attribute.
Imports System.Xml.Serialization

<XmlRoot(ElementName:="DeviceAction")>
Public Class DeviceAction
    <XmlElement(ElementName:="Neccessity")>
    Public Property Neccessity As String
    <XmlElement(ElementName:="Details")>
    Public Property Details As String
    <XmlAttribute(AttributeName:="Type")>
    Public Property Type As String
End Class
