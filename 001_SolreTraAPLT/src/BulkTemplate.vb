''' <summary>
''' Plain data holder pairing two text fields with a list of points.
''' </summary>
Public Class BulkTemplate
  Public Property Creator As String = ""
  Public Property MapTemplateInfo As String = ""
  ''' <summary>
  ''' Unlike the string properties, this starts as Nothing until a list is assigned.
  ''' </summary>
  Public Property MapTemplatePoints As List(Of BulkTemplatePoint)
End Class
