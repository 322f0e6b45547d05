''' <summary>
''' Holds the information for one object and its attributes decide how a property grid shows it.
''' Fields are only stored and returned; setting one property never updates another, so DefaultValue
''' and DefaultValueIndex, or StatesText and States, stay in step only if callers set both. The
''' display names carry leading tabs or digit prefixes so that, when the grid sorts by display name,
''' the "Object Info" entries come in the order ClassID, Type, Name, then the rest, and the
''' "Identifier" entries come in their numbered order.
''' </summary>
Public Class ObjectInfo_MV
    Private mintClassID As Integer
    ''' <summary>
    ''' Unlike the string fields in the device classes, these start as Nothing until set.
    ''' </summary>
    Private mstrObjectType As String
    Private mstrName As String
    Private mstrDescription As String
    Private mstrDefaultValue As String
    Private mintDefaultValueIndex As Integer
    Private mstrReference As String
    Private mstrStatesText As String
    ''' <summary>
    ''' Created empty when the object is built, so States returns an empty dictionary rather than
    ''' Nothing until it is replaced.
    ''' </summary>
    Private mcolStates As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Never initialised here, so AvailableValues returns Nothing until a caller assigns an array.
    ''' </summary>
    Private mstrValues() As String
    Private mintObjectIdentifier As Integer


    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName(vbTab & vbTab & vbTab & "ClassID"),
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

    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName(vbTab & vbTab & "Type"),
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
     System.ComponentModel.DisplayName(vbTab & "Name"),
     System.ComponentModel.Description("The Name of the Object (Might be the Standardname, Name, ObjectTyoe"),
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
     System.ComponentModel.DisplayName("Description"),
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
    ''' It has no attributes, so a grid shows it under its default category and allows editing,
    ''' unlike the read-only entries.
    ''' </summary>
    Public Property DefaultValueIndex() As Integer
        Get
            Return mintDefaultValueIndex
        End Get
        Set(value As Integer)
            mintDefaultValueIndex = value
        End Set
    End Property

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

    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("2. StatesText"),
     System.ComponentModel.Description(""),
     System.ComponentModel.Category("Identifier")>
    Public Property StatesText() As String
        Get
            Return mstrStatesText
        End Get
        Set(value As String)
            mstrStatesText = value
        End Set
    End Property

    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("3. States"),
     System.ComponentModel.Description("The list of States of the Object"),
     System.ComponentModel.Category("Identifier")>
    Public Property States() As Dictionary(Of Integer, String)
        Get
            ' Returns the dictionary held by this object, not a copy, so entries a caller adds or
            ' removes change this object's states.
            Return mcolStates
        End Get
        Set(value As Dictionary(Of Integer, String))
            mcolStates = value
        End Set
    End Property

    <System.ComponentModel.Browsable(True),
     System.ComponentModel.ReadOnly(True),
     System.ComponentModel.DisplayName("4. Available Values"),
     System.ComponentModel.Description(""),
     System.ComponentModel.Category("Identifier")>
    Public Property AvailableValues() As String()
        Get
            ' Returns the same array instance, so changes to its elements are seen through this
            ' property.
            Return mstrValues
        End Get
        Set(value As String())
            mstrValues = value
        End Set
    End Property


    ''' <summary>
    ''' It has no attributes and is editable in a grid like DefaultValueIndex.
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
