' Maps one DeviceLoadAction XML element that holds a device's model, name, MAC address, instance
' number and bus type, all as plain strings, plus its nested Actions list.
Imports System.Xml.Serialization

<XmlRoot(ElementName:="DeviceLoadAction")>
Public Class DeviceLoadAction
    <XmlElement(ElementName:="Model")>
    Public Property Model As String
    <XmlElement(ElementName:="Name")>
    Public Property Name As String
    <XmlElement(ElementName:="MacAddress")>
    Public Property MacAddress As String
    <XmlElement(ElementName:="InstanceNumber")>
    Public Property InstanceNumber As String
    <XmlElement(ElementName:="BusType")>
    Public Property BusType As String
    <XmlElement(ElementName:="Actions")>
    Public Property Actions As Actions
End Class
