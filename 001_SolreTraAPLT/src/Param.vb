''' <summary>
''' Holds one ID and value string pair, both starting empty.
''' </summary>
Public Class Param
    Sub New()
        Me.ID = ""
        Me.Value = ""
    End Sub
    Public Property ID As String
    Public Property Value As String
End Class
