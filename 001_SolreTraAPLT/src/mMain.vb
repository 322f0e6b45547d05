' Renames properties for display at run time by rewriting the text stored in their
' DisplayNameAttribute, taking the new text from Transl4Displ, which returns the native text
' unchanged.
Imports System.ComponentModel
Imports System.Reflection

Module mMain

  ''' <summary>
  ''' The property lookup ignores case. A property without its own DisplayNameAttribute receives the
  ''' shared Default instance, which the check leaves untouched. A name that matches nothing leaves
  ''' the descriptor Nothing, and the resulting exception is reported through ErrHnd.
  ''' </summary>
  Friend Sub ChangeVisualPropertyAttributeValues(ByRef Obj As Object, ByVal Dict_Context As String, ByVal PropertyName As String)
    Try
      Dim PropertyDescriptor As PropertyDescriptor = TypeDescriptor.GetProperties(Obj.GetType).Find(PropertyName, True)
      Dim attr As DisplayNameAttribute = PropertyDescriptor.Attributes(GetType(DisplayNameAttribute))
      Dim fi As System.Reflection.FieldInfo = attr.GetType().GetField("_displayName", BindingFlags.Instance Or BindingFlags.NonPublic)
      If fi IsNot Nothing AndAlso attr IsNot DisplayNameAttribute.Default Then
        fi.SetValue(attr, Transl4Displ(Dict_Context, "PropDisplName", PropertyDescriptor.DisplayName))
      End If
    Catch ex As System.Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
    End Try
  End Sub

  Friend Function Transl4Displ(ByVal Context As String, ByVal Category As String, ByVal Native As String) As String
    Dim ReturnVal As String = Native
    Try
      ReturnVal = Native
    Catch ex As System.Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
    End Try
    Return ReturnVal
  End Function

  Private Sub ErrHnd(ByVal txt1 As String, ByVal Method As String, ByVal Message As String)
    MsgBox("Error: '" & Message & "'" & vbCrLf & "in " & txt1 & "\" & Method)
  End Sub

End Module
