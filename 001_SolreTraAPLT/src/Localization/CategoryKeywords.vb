' Defines string constants that name categories of user-interface text, such as buttons, menu
' items, tooltips and property-grid labels. The string value, not the member name, is the actual
' key text, and some values differ from their names.
Namespace Localization
Public Class CategoryKeywords

  Public Const Button As String = "Button"
  ''' <summary>
  ''' The value is "Checkbox" with a lower-case b, which differs from the member name.
  ''' </summary>
  Public Const CheckBox As String = "Checkbox"
  Public Const ColumnHeader As String = "ColumnHeader"
  Public Const ContextMenu As String = "ContextMenu"
  Public Const ErrorMsg As String = "ErrorMsg"
  Public Const FileFilter As String = "FileFilter"
  Public Const FileName As String = "FileName"
  Public Const FormTitle As String = "FormTitle"
  Public Const GroupBox As String = "GroupBox"
  Public Const Label As String = "Label"
  Public Const LinkLabel As String = "LinkLabel"
  Public Const ListItem As String = "ListItem"
  Public Const MenuItem As String = "MenuItem"
  Public Const Message As String = "Message"
  ''' <summary>
  ''' Inside this class, this constant hides the MsgBox function of the same name.
  ''' </summary>
  Public Const MsgBox As String = "MsgBox"
  ''' <summary>
  ''' The value is the shortened "PropCategory", not the member name; PropertyDescription and
  ''' PropertyDisplName are shortened the same way.
  ''' </summary>
  Public Const PropertyCategory As String = "PropCategory"
  Public Const PropertyDescription As String = "PropDescription"
  Public Const PropertyDisplName As String = "PropDisplName"
  Public Const PropertyValue As String = "PropValue"
  Public Const RowHeader As String = "RowHeader"
  Public Const StatusBar As String = "StatusBar"
  Public Const ToolTip As String = "ToolTip"
  Public Const TreeNode As String = "TreeNode"
  ''' <summary>
  ''' The member name is abbreviated, but its value is the full "TabPageHeader".
  ''' </summary>
  Public Const TabPgHeader As String = "TabPageHeader"

End Class
End Namespace
