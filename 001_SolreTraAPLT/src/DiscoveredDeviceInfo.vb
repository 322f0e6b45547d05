Imports SolreTra.Tools.Garvevex.DeviceMessaging

''' <summary>
''' Plain data holder with no validation: unset strings and the device reference stay Nothing, and
''' unset numbers stay zero.
''' </summary>
Public Class DiscoveredDeviceInfo
    Public Property DeviceName As String
    Public Property SystemName As String
    Public Property MacAddress As UInt32
    ''' <summary>
    ''' Codes and their text, such as ModelEnum and ModelName, are stored separately, so setting one
    ''' never updates the other.
    ''' </summary>
    Public Property ModelEnum As UInt32
    Public Property ModelName As String
    Public Property StatusEnum As UInt32
    Public Property StatusDescription As String
    Public Property DisplayName As String
    Public Property DeviceBACoid As String
    Public Property Instancenumber As UInt64
    Public Property ControllerNumber As UInt32
    ''' <summary>
    ''' Defaults mean an unfilled record reads as DHCP-enabled with an empty IP address.
    ''' </summary>
    Public Property DHCPenabled As Boolean = True
    Public Property ComputerName As String
    ''' <summary>
    ''' Nothing here keeps this reference consistent with the other fields.
    ''' </summary>
    Public Property DeviceObject As RemoteFieldDevice
    Public Property IPAddress As String = ""
End Class
