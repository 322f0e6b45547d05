''' <summary>
''' Holds one supervisory device assignment. A new instance has empty names and is offline.
''' </summary>
Public Class SupervisoryDeviceInfo

    ''' <summary>
    ''' The supervisory device name being assigned.
    ''' </summary>
    Public Property DeviceName As String

    ''' <summary>
    ''' The user assigned to the device.
    ''' </summary>
    Public Property UserName As String


    ''' <summary>
    ''' The working online/offline status being set for this supervisory device.
    ''' </summary>
    Public Property OnlineStatus As Boolean

    ''' <summary>
    ''' Resets the object to its default state.
    ''' </summary>
    Public Sub New()
        ' Empty strings rather than Nothing let callers read the names without null checks.
        Me.DeviceName = String.Empty
        Me.UserName = String.Empty
        Me.OnlineStatus = False
    End Sub

End Class
