' Two XML wrapper levels: a DeviceLoadActions root holds one LoadActions element, which holds the
' repeated DeviceLoadAction entries.
Imports System.Xml.Serialization

<XmlRoot(ElementName:="LoadActions")>
Public Class DevLoadActions
    <XmlElement(ElementName:="DeviceLoadAction")>
    Public Property DeviceLoadAction As List(Of DeviceLoadAction)
End Class

<XmlRoot(ElementName:="DeviceLoadActions")>
Public Class DeviceLoadActions
    <XmlElement(ElementName:="LoadActions")>
    Public Property LoadActions As DevLoadActions
End Class
