''' <summary>
''' Holds the data of one bus in plain fields behind property accessors, and the property attributes
''' decide how a property grid shows it. The grid hides the item references, the object identifier
''' and the MAC address, and shows Name and Description as read-only entries under "Misc". The
''' setters store whatever they are given without checks, and nothing here reads one property to
''' build another.
''' </summary>
Public Class HWDevice_Bus

  ' Variables -------------------------------------------------------------
  Private mstrItemReference As String = ""
  Private mstrParentItemReference As String = ""
  ''' <summary>
  ''' Created with New when the field is declared, so ObjectIdentifier has a value before any setter
  ''' runs.
  ''' </summary>
  Private mudsObjIdentifier As New XMLHandling.BACoidInfo
  Private mstrName As String = ""
  Private mstrDescription As String = ""
  Private mintMACAddress As Integer = 0
  ' -----------------------------------------------------------------------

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

  ''' <summary>
  ''' The ExpandableObjectConverter would let a grid show the identifier's own members as sub-rows,
  ''' but Browsable(False) keeps this property out of the grid.
  ''' </summary>
  <System.ComponentModel.Browsable(False)>
  <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
  Public Property ObjectIdentifier As XMLHandling.BACoidInfo
    Get
      Return mudsObjIdentifier
    End Get
    Set(ByVal value As XMLHandling.BACoidInfo)
      mudsObjIdentifier = value
    End Set
  End Property


  ''' <summary>
  ''' ReadOnly(True) only blocks editing in a property grid; code can still assign through the
  ''' setter.
  ''' </summary>
  <System.ComponentModel.ReadOnly(True),
  System.ComponentModel.DisplayName("Name"),
  System.ComponentModel.Description("The name of the bus"),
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
  ''' Unlike Name and Description, this address is hidden from the grid.
  ''' </summary>
  <System.ComponentModel.Browsable(False)>
  Public Property MACAddress As Integer
    Get
      Return mintMACAddress
    End Get
    Set(ByVal value As Integer)
      mintMACAddress = value
    End Set
  End Property

End Class
