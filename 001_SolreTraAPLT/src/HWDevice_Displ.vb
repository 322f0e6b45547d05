''' <summary>
''' Holds the data of one device and presents it in a property grid as read-only Name, Description,
''' MAC address and model name entries. The model is stored as a Definitions.DevModelNames value.
''' ModelName converts between that value and display text through the Definitions object given to
''' the constructor, so that object must be set before ModelName is read or written. The remaining
''' properties are plain field accessors that store values without checks.
''' </summary>
Public Class HWDevice_Displ

  ' Variables -------------------------------------------------------------
  Private mobjDefs As Definitions
  Private mstrItemReference As String = ""
  Private mstrParentItemReference As String = ""
  Private mintMACAddress As Integer = 0
  Private mstrName As String = ""
  Private mstrDescription As String = ""
  ''' <summary>
  ''' Starts as Unknown, and only ModelName reads or writes it, translating each time through
  ''' mobjDefs.
  ''' </summary>
  Private menuModelName As Definitions.DevModelNames = Definitions.DevModelNames.Unknown
  ' -----------------------------------------------------------------------

  Public Structure BACoid
    Dim ID As Integer
    Dim Value As Integer
  End Structure

  ''' <summary>
  ''' The Definitions passed in is kept by reference for the model-name lookups; passing Nothing
  ''' raises no error here, but ModelName would then fail on access.
  ''' </summary>
  Public Sub New(ByRef EasyCAF_Definitions As Definitions)
    Try
      mobjDefs = EasyCAF_Definitions
    Catch ex As Exception
      ' Builds the location from reflection: the class's full name and the method name, which is
      ' ".ctor" for a constructor.
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
    End Try
  End Sub

  <System.ComponentModel.Browsable(False)>
  Public Property ItemReference As String
    Get
      Return mstrItemReference
    End Get
    Set(ByVal value As String)
      mstrItemReference = value
    End Set
  End Property

  <System.ComponentModel.Browsable(False)>
  Public Property ParentItemReference As String
    Get
      Return mstrParentItemReference
    End Get
    Set(ByVal value As String)
      mstrParentItemReference = value
    End Set
  End Property

  <System.ComponentModel.ReadOnly(True),
  System.ComponentModel.DisplayName("MAC Address"),
  System.ComponentModel.Description("The bus address of the device"),
  System.ComponentModel.Category("Misc")>
  Public Property MACAddress As Integer
    Get
      Return mintMACAddress
    End Get
    Set(ByVal value As Integer)
      mintMACAddress = value
    End Set
  End Property

  <System.ComponentModel.ReadOnly(True),
  System.ComponentModel.DisplayName("Name"),
  System.ComponentModel.Description("The name of the device"),
  System.ComponentModel.Category("Misc")>
  Public Property Name As String
    Get
      Return mstrName
    End Get
    Set(ByVal value As String)
      mstrName = value
    End Set
  End Property

  <System.ComponentModel.ReadOnly(True),
  System.ComponentModel.DisplayName("Description"),
  System.ComponentModel.Description("The description of the bus"),
  System.ComponentModel.Category("Misc")>
  Public Property Description As String
    Get
      Return mstrDescription
    End Get
    Set(ByVal value As String)
      mstrDescription = value
    End Set
  End Property

  <System.ComponentModel.ReadOnly(True),
  System.ComponentModel.DisplayName("Model name"),
  System.ComponentModel.Description("The model name of the device"),
  System.ComponentModel.Category("Misc")>
  Public Property ModelName As String
    Get
      ' Maps the stored enum value to display text on every read, so the text follows the
      ' Definitions tables, not a stored string.
      Return mobjDefs.Device_GetModelName_Display(menuModelName)
    End Get
    Set(ByVal value As String)
      ' Stores whatever ID the lookup returns for the text, so a later read gives the display form
      ' of that ID and not necessarily the string that was assigned.
      menuModelName = mobjDefs.Device_GetModelNameID_ByModelName(value)
    End Set
  End Property

  ''' <summary>
  ''' Shows a modal message of the form "Error: '&lt;message&gt;'", then a new line, then "in
  ''' &lt;type&gt;\&lt;method&gt;". It does not rethrow, so the caller goes on after the box is
  ''' closed.
  ''' </summary>
  Private Sub ErrHnd(ByVal txt1 As String, ByVal Method As String, ByVal Message As String)
    MsgBox("Error: '" & Message & "'" & vbNewLine & "in " & txt1 & "\" & Method)
  End Sub

End Class
