' XML serialization shape for an Actions element holding repeated DeviceAction children.
Imports System.Xml.Serialization

<XmlRoot(ElementName:="Actions")>
Public Class Actions
    <XmlElement(ElementName:="DeviceAction")>
    Public Property DeviceAction As List(Of DeviceAction)
End Class
