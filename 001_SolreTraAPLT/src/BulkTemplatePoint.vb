''' <summary>
''' Plain data holder with two integer and three string properties, all settable, no logic.
''' </summary>
Public Class BulkTemplatePoint
    Public Property ID As Integer = 0
    Public Property ClassId As Integer = 0
    Public Property Attribute As String = ""
    Public Property Name As String = ""
    Public Property LongName As String = ""

End Class
