''' <summary>
''' Property-sheet data for an object that carries only identification, with no unit, states or
''' default value.
''' </summary>
Public Class ObjectInfo_NotSelectable
    ''' <summary>
    ''' Backing fields; each setter stores its value unchanged, so the strings stay Nothing and the
    ''' integers stay 0 until a caller assigns them.
    ''' </summary>
    Private mintClassID As Integer
    Private mstrObjectType As String
    Private mstrName As String
    Private mstrDescription As String
    Private mstrReference As String
    ''' <summary>
    ''' Starts at 0, so an unset identifier cannot be told apart from one set to 0.
    ''' </summary>
    Private mintObjectIdentifier As Integer

    ''' <summary>
    ''' The number prefixed to DisplayName keeps ClassID, Type, Name and Description in that order
    ''' under Object Info, because the grid sorts by display name.
    ''' </summary>
    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("1. ClassID"),
     System.ComponentModel.Description("The Class ID of the Object"),
     System.ComponentModel.Category("Object Info")>
    Public Property ClassID() As Integer
        Get
            Return mintClassID
        End Get
        Set(value As Integer)
            mintClassID = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from ClassID; neither setter updates the other.
    ''' </summary>
    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("2. Type"),
     System.ComponentModel.Description("The Class/Type of the Object"),
     System.ComponentModel.Category("Object Info")>
    Public Property ObjectType() As String
        Get
            Return mstrObjectType
        End Get
        Set(value As String)
            mstrObjectType = value
        End Set
    End Property

    ''' <summary>
    ''' Plays the same part as Name in the other object-info classes; the text is stored exactly as
    ''' given.
    ''' </summary>
    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("3. Name"),
     System.ComponentModel.Description("The name of the Object (Might be the Standardname, Name, ObjectTyoe"),
     System.ComponentModel.Category("Object Info")>
    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(value As String)
            mstrName = value
        End Set
    End Property

    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("4. Description"),
     System.ComponentModel.Description("The description of the Object"),
     System.ComponentModel.Category("Object Info")>
    Public Property Description() As String
        Get
            Return mstrDescription
        End Get
        Set(value As String)
            mstrDescription = value
        End Set
    End Property

    ''' <summary>
    ''' The empty Description leaves the grid's help pane blank when this entry is selected. It is
    ''' the only entry under Identifier in this class.
    ''' </summary>
    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("1. Reference"),
     System.ComponentModel.Description(""),
     System.ComponentModel.Category("Identifier")>
    Public Property Reference() As String
        Get
            ' Returns Nothing until a caller sets a reference.
            Return mstrReference
        End Get
        Set(value As String)
            mstrReference = value
        End Set
    End Property

    ''' <summary>
    ''' With no attributes, this shows in the grid under Misc and can be edited there, unlike the
    ''' read-only entries above.
    ''' </summary>
    Public Property ObjectIdentifier() As Integer
        Get
            ' Returned without a range check; any Integer set from code or from the grid comes
            ' back unchanged.
            Return mintObjectIdentifier
        End Get
        Set(value As Integer)
            mintObjectIdentifier = value
        End Set
    End Property
End Class
