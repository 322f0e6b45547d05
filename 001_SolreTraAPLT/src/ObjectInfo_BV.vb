''' <summary>
''' Read-only property-sheet data for a binary value object, with a fixed two-entry state list.
''' </summary>
Public Class ObjectInfo_BV
    ''' <summary>
    ''' Backing fields for the properties below; the setters store values unchanged, and the Integer
    ''' fields start at 0 until assigned.
    ''' </summary>
    Private mintClassID As Integer
    Private mstrObjectType As String
    Private mstrName As String
    Private mstrDescription As String
    Private mstrReference As String
    ''' <summary>
    ''' SortedDictionary keeps the keys ascending, so the states always list 0 "false" before 1
    ''' "true".
    ''' </summary>
    Private mcolStates As SortedDictionary(Of Integer, String) = New SortedDictionary(Of Integer, String) From {
        {0, "false"},
        {1, "true"}
    }
    ''' <summary>
    ''' Plain text that is not tied to the States values, so a caller can set text that is neither
    ''' "false" nor "true".
    ''' </summary>
    Private mstrDefaultValue As String
    ''' <summary>
    ''' This is kept apart from DefaultValue. Nothing here keeps the two consistent; for example,
    ''' index 1 matches "true" in States.
    ''' </summary>
    Private mintDefaultValueIndex As Integer
    ''' <summary>
    ''' Starts at 0, so an unset identifier reads the same as one set to 0.
    ''' </summary>
    Private mintObjectIdentifier As Integer

    ''' <summary>
    ''' The number prefixed to DisplayName sets the order within a category, because the grid sorts
    ''' entries by display name.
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
    ''' ObjectType holds text that is separate from ClassID; setting one does not change the other.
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
    ''' Reference and States make up the Identifier category and are numbered 1 and 2 there, apart
    ''' from the Object Info numbering.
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
            mstrReference = value
        End Set
    End Property

    ''' <summary>
    ''' Only a getter exists, so the dictionary itself cannot be replaced. The same instance is
    ''' handed out each time, though, so a caller that adds or removes keys changes the list that
    ''' every later read sees.
    ''' </summary>
    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("2. States"),
     System.ComponentModel.Description("The list of States of the Object"),
     System.ComponentModel.Category("Identifier")>
    Public ReadOnly Property States() As SortedDictionary(Of Integer, String)
        Get
            ' For example, States(0) gives "false" and States(1) gives "true". States(2) throws
            ' KeyNotFoundException, because only keys 0 and 1 exist unless a caller adds more.
            Return mcolStates
        End Get
    End Property

    ''' <summary>
    ''' Numbered 5 so it sorts after Description under Object Info.
    ''' </summary>
    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("5. Default Value"),
     System.ComponentModel.Description("The Default Value of the Object"),
     System.ComponentModel.Category("Object Info")>
    Public Property DefaultValue() As String
        Get
            Return mstrDefaultValue
        End Get
        Set(value As String)
            mstrDefaultValue = value
        End Set
    End Property

    ''' <summary>
    ''' With no attributes, this shows in the grid under Misc and can be edited there.
    ''' </summary>
    Public Property DefaultValueIndex() As Integer
        Get
            ' Returned as stored; no check keeps it within the keys of States, so a value such as
            ' 2 or -1 comes back without complaint.
            Return mintDefaultValueIndex
        End Get
        Set(value As Integer)
            mintDefaultValueIndex = value
        End Set
    End Property

    ''' <summary>
    ''' With no attributes, this shows in the grid under Misc and can be edited there.
    ''' </summary>
    Public Property ObjectIdentifier() As Integer
        Get
            ' Like the other integers, this is returned with no range check.
            Return mintObjectIdentifier
        End Get
        Set(value As Integer)
            mintObjectIdentifier = value
        End Set
    End Property
End Class
