''' <summary>
''' Read-only property-sheet data for an analog value object. All fields start as Nothing or 0 until
''' a caller sets them.
''' </summary>
Public Class ObjectInfo_AV
    ''' <summary>
    ''' Backing fields for the properties below; each setter stores what it is given with no checks,
    ''' so Nothing, empty text or any Integer is accepted.
    ''' </summary>
    Private mintClassID As Integer
    Private mstrObjectType As String
    Private mstrName As String
    Private mstrDescription As String
    Private mstrReference As String
    Private mstrUnit As String
    Private mstrDefaultValue As String
    ''' <summary>
    ''' Starts at 0 like ClassID, so a value of 0 cannot tell an unset identifier from one set to 0.
    ''' </summary>
    Private mintObjectIdentifier As Integer


    ''' <summary>
    ''' The number prefixed to DisplayName fixes the order in the grid, because the grid sorts
    ''' entries by display name within each category; ClassID therefore shows first under Object
    ''' Info.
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
    ''' Browsable(True) lists the entry and ReadOnly(True) greys it out for editing. Category groups
    ''' it under Object Info with ClassID, Name, Description and Default Value.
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
            ' The type text is kept apart from ClassID; setting one never updates the other.
            mstrObjectType = value
        End Set
    End Property

    ''' <summary>
    ''' ReadOnly(True) only blocks editing in the grid. Code can still assign through the setter.
    ''' </summary>
    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("3. Name"),
     System.ComponentModel.Description("The Name of the Object (it might be the StandardName, Name or ObjectType"),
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
     System.ComponentModel.Description("The Description of the Object"),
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
    ''' Reference and Unit have their own category, so their numbering restarts at 1 under
    ''' Identifier instead of continuing from the Object Info entries.
    ''' </summary>
    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("1. Reference"),
     System.ComponentModel.Description("Fully Qualified Reference of the Object"),
     System.ComponentModel.Category("Identifier")>
    Public Property Reference() As String
        Get
            Return mstrReference
        End Get
        Set(value As String)
            ' Stored as given; the class does not build or parse the reference from the other
            ' fields.
            mstrReference = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as plain text. No unit conversion or validation happens here.
    ''' </summary>
    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("2. Unit"),
     System.ComponentModel.Description("Unit of the object"),
     System.ComponentModel.Category("Identifier")>
    Public Property Unit() As String
        Get
            Return mstrUnit
        End Get
        Set(value As String)
            mstrUnit = value
        End Set
    End Property

    ''' <summary>
    ''' Numbered 5 so it sorts after Description under Object Info, even though it is declared after
    ''' Unit here.
    ''' </summary>
    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("5. Default Value"),
     System.ComponentModel.Description("The Default Value of the Object"),
     System.ComponentModel.Category("Object Info")>
    Public Property DefaultValue() As String
        Get
            ' Returns the text as stored; an unset value gives Nothing rather than an empty
            ' string.
            Return mstrDefaultValue
        End Get
        Set(value As String)
            mstrDefaultValue = value
        End Set
    End Property

    ''' <summary>
    ''' With no attributes, this shows in the grid under Misc and can be edited there.
    ''' </summary>
    Public Property ObjectIdentifier() As Integer
        Get
            Return mintObjectIdentifier
        End Get
        Set(value As Integer)
            mintObjectIdentifier = value
        End Set
    End Property
End Class
