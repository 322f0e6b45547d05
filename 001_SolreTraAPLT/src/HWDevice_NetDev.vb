''' <summary>
''' Holds the data of one network device and presents it in a property grid: name, description, MAC
''' address and model name are shown read-only, while the item references, the raw model ID and the
''' application ID are hidden. The model is kept once as a Definitions.DevModelNames value and
''' reached two ways. ModelNameID reads and writes the enum directly, and ModelName converts it to
''' and from display text through the Definitions object given to the constructor. The other
''' properties store their values without checks, and ErrHnd reports constructor errors in a message
''' box.
''' </summary>
Public Class HWDevice_NetDev

  ' Variables -------------------------------------------------------------
  Private mobjDefs As Definitions
  Private mstrItemReference As String = ""
  Private mstrParentItemReference As String = ""
  Private mintMACAddress As Integer = 0
  ''' <summary>
  ''' Shared by ModelNameID and ModelName, so writing either one changes what the other returns.
  ''' </summary>
  Private menuModelName As Definitions.DevModelNames = Definitions.DevModelNames.Unknown
  ''' <summary>
  ''' A plain string hidden from the grid; nothing in this class interprets it.
  ''' </summary>
  Private mstrApplicationId As String = ""
  Private mstrName As String = ""
  Private mstrDescription As String = ""
  ' -----------------------------------------------------------------------

  Public Sub New(ByRef EasyCaf_Definitions As Definitions)
    Try
      ' The object is kept by reference for the ModelName lookups; passing Nothing raises no error
      ' here, but ModelName would then fail on access.
      mobjDefs = EasyCaf_Definitions
    Catch ex As Exception
      ' Reports the class's full name and the method name, ".ctor" here, in a message box instead
      ' of throwing.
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

  ''' <summary>
  ''' Gives code access to the enum without a Definitions lookup, so it keeps working even when
  ''' mobjDefs is Nothing.
  ''' </summary>
  <System.ComponentModel.Browsable(False)>
  Public Property ModelNameID As Definitions.DevModelNames
    Get
      Return menuModelName
    End Get
    Set(ByVal value As Definitions.DevModelNames)
      menuModelName = value
    End Set
  End Property

  <System.ComponentModel.ReadOnly(True),
  System.ComponentModel.DisplayName("Model name"),
  System.ComponentModel.Description("The model name of the device"),
  System.ComponentModel.Category("Misc")>
  Public Property ModelName As String
    Get
      ' The display text is worked out from the enum on each read.
      Return mobjDefs.Device_GetModelName_Display(menuModelName)
    End Get
    Set(ByVal value As String)
      ' Stores the ID the lookup returns, so reading ModelNameID afterwards gives that ID.
      menuModelName = mobjDefs.Device_GetModelNameID_ByModelName(value)
    End Set
  End Property

  ''' <summary>
  ''' Hidden from the grid and stored as given, with no lookup or validation.
  ''' </summary>
  <System.ComponentModel.Browsable(False)>
  Public Property ApplicationId As String
    Get
      Return mstrApplicationId
    End Get
    Set(ByVal value As String)
      mstrApplicationId = value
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

  ''' <summary>
  ''' Shows "Error: '&lt;message&gt;'", then "in &lt;type&gt;\&lt;method&gt;" on a new line, and
  ''' then returns without rethrowing.
  ''' </summary>
  Private Sub ErrHnd(ByVal txt1 As String, ByVal Method As String, ByVal Message As String)
    MsgBox("Error: '" & Message & "'" & vbNewLine & "in " & txt1 & "\" & Method)
  End Sub

End Class
