''' <summary>
''' The object a view column points at, as the CAF object selector returns it.
''' </summary>
Public Class ViewColumn
    Public Property ObjectReference As String
    Public Property ObjectName As String
    Public Property ObjectDescription As String
    Public Property ObjectInstance As Integer
    Public Property ObjectType_ID As Integer
End Class
