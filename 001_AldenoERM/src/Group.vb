Option Strict On

Imports System.Xml
Imports System.ComponentModel

''' <summary>
''' Represents a collection of shapes.
''' </summary>
''' <remarks></remarks>
Public Class Group
    Inherits Hashtable

#Region " Structures "

    ''' <summary>
    ''' Represents a set of options for a shape in a group.
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure Options

        ''' <summary>
        ''' A default Options value has ActivatesGroup False, while Add(Shape) stores True.
        ''' </summary>
        Public ActivatesGroup As Boolean

        Public Sub New(ByVal ActivatesGroupOption As Boolean)
            Me.ActivatesGroup = ActivatesGroupOption
        End Sub

    End Structure

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Group"></see> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Group"></see> class from serialized Xml.
    ''' </summary>
    ''' <param name="XML">The XML to initialize the shape with.</param>
    ''' <remarks>This constructor parses the Xml to create a group object.  This is resonably fast and accurate
    ''' but results in slower file reading due to the creation of an XMLDocument.</remarks>
    Public Sub New(ByVal XML As String, ByVal Shapes As Shapes)
        MyBase.New()

        'Process the XML
        ProcessXML(XML, Shapes)

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns the key for this object when contained in a collection.
    ''' </summary>
    ''' <value>The key for this object in the collection.</value>
    ''' <remarks></remarks>
    <Description("Returns the key for this object when contained in a collection.")> _
    Public ReadOnly Property Key() As Object
        Get
            Return _key
        End Get
    End Property

    ''' <summary>
    ''' Returns a shape object corresponding to the specified key.
    ''' </summary>
    ''' <value>The shape associated with a string key.</value>
    ''' <remarks></remarks>
    <Description("Returns a shape object corresponding to the specified key.")> _
    Default Public Shadows ReadOnly Property Item(ByVal key As Object) As Shape
        Get
            Return CType(MyBase.Item(key), Shape)
        End Get
    End Property

    ''' <summary>
    ''' Sets or gets the tag for this object.
    ''' </summary>
    ''' <value>The shape tag.</value>
    ''' <remarks></remarks>
    <Description("Sets or gets the tag for this object.")> _
    Public Overridable Property Tag() As Object
        Get
            ' After reloading from XML the tag is the string written by ToString, not the original
            ' object.
            Return _tag
        End Get
        Set(ByVal Value As Object)
            _tag = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether this group is active.
    ''' </summary>
    ''' <value>The group state.</value>
    ''' <remarks></remarks>
    <Description("Determines whether this group is active.")> _
    Public Overridable Property Enabled() As Boolean
        Get
            ' Enabled is not serialized, so a reloaded group is always enabled.
            Return _enabled
        End Get
        Set(ByVal Value As Boolean)

            'Make changes if necessary
            If Value <> _enabled Then
                ' The event fires only on an actual change, and the field is updated before
                ' handlers run.
                _enabled = Value
                RaiseEvent EnabledChanged(Me)
            End If

        End Set
    End Property

#End Region

    'Class variables
    Friend _key As Object
    ''' <summary>
    ''' Starts as "" because SerializeXml calls ToString on the tag. Setting Tag to Nothing makes
    ''' serialization throw.
    ''' </summary>
    Dim _tag As Object = ""
    Dim _enabled As Boolean = True

    'Associated state with elements
    Dim _options As New Hashtable()

#Region " Events "

    ''' <summary>
    ''' Occurs when a the a shape is added to the collection.
    ''' </summary>
    ''' <remarks>Parameters returned by this event are: sender As Shape.</remarks>
    Public Event ShapeAdded(ByVal sender As Object)

    ''' <summary>
    ''' Occurs when the group is enabled.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event EnabledChanged(ByVal sender As Object)

#End Region

#Region " Methods "

    ''' <summary>
    ''' Adds an existing shape to the collection.
    ''' </summary>
    ''' <param name="Shape">The shape to add.</param>
    ''' <remarks></remarks>
    <Description("Adds an existing shape to the collection.")> _
    Public Overloads Sub Add(ByVal Shape As Shape)

        ' Shapes are keyed by Shape.Key. A duplicate key throws before the options are stored, so
        ' the shape table and options table keep the same keys.
        MyBase.Add(Shape.Key, Shape)

        'Add the default options
        Dim Options As New Options()

        ' Needed because New Options() would leave ActivatesGroup False.
        Options.ActivatesGroup = True
        _options.Add(Shape.Key, Options)

        OnShapeAdded(Shape)

    End Sub

    ''' <summary>
    ''' Adds an existing shape to the collection.
    ''' </summary>
    ''' <param name="Shape">The shape to add.</param>
    ''' <param name="Options">The options to add for the shape in the group.</param>
    ''' <remarks></remarks>
    <Description("Adds an existing shape to the collection.")> _
    Public Overloads Sub Add(ByVal Shape As Shape, ByVal Options As Options)

        MyBase.Add(Shape.Key, Shape)

        'Add the default options
        _options.Add(Shape.Key, Options)

        OnShapeAdded(Shape)

    End Sub

    ''' <summary>
    ''' Serializes the shape as xml.
    ''' </summary>
    ''' <returns>An XML string.</returns>
    ''' <remarks></remarks>
    <Description("Serializes the shape as xml.")> _
    Public Overridable Function Serialize() As String
        Return SerializeXml()
    End Function

    ''' <summary>
    ''' Serializes the shape as xml.
    ''' </summary>
    ''' <param name="Key">The key to use when serializing.</param>
    ''' <returns>An XML string.</returns>
    ''' <remarks></remarks>
    <Description("Serializes the shape as xml.")> _
    Public Overridable Function Serialize(ByVal Key As Object) As String
        Return SerializeXml(Key.ToString)
    End Function

    ''' <summary>
    ''' Get the options for a shape in this group.
    ''' </summary>
    ''' <param name="Shape">The shape to get the options from.</param>
    ''' <returns>An options structure.</returns>
    ''' <remarks></remarks>
    <Description("Get the options for a shape in this group.")> _
    Public Overridable Function GetOptions(ByVal Shape As Shape) As Options

        If Not Shape Is Nothing Then
            ' A shape not in the group, or a Nothing shape, yields a default Options with
            ' ActivatesGroup False.
            Return CType(_options(Shape.Key), Options)
        End If

    End Function

    ''' <summary>
    ''' Set the options for a shape in this group.
    ''' </summary>
    ''' <param name="Shape">The shape to get the options from.</param>
    ''' <param name="Options">The options to set.</param>
    ''' <remarks></remarks>
    <Description("Set the options for a shape in this group.")> _
    Public Overridable Sub SetOptions(ByVal Shape As Shape, ByVal Options As Options)

        If Not Shape Is Nothing Then
            ' The indexer adds or replaces, so options can also be recorded for a shape that is
            ' not in the group.
            _options(Shape.Key) = Options
        End If

    End Sub

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Raises the ShapeAdded event.
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Raises the ShapeAdded event.")> _
    Protected Overridable Sub OnShapeAdded(ByVal sender As Object)

        RaiseEvent ShapeAdded(sender)

    End Sub

    ''' <summary>
    ''' Raises the EnabledChanged event.
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Raises the EnabledChanged event.")> _
    Protected Overridable Sub OnEnabledChanged(ByVal sender As Object)

        RaiseEvent EnabledChanged(sender)

    End Sub

    'Custom serialise to Xml method
    Private Function SerializeXml(Optional ByVal Key As String = "") As String

        Dim Shapes, XMLGroup As XmlElement
        Dim Shape As Shape

        Dim Builder As New System.Text.StringBuilder()
        Dim Custom As New XmlDocument()

        XMLGroup = Custom.CreateElement("Group")
        ' The tag is saved as text only.
        XMLGroup.SetAttribute("Tag", _tag.ToString)

        'Add primary key
        If Key <> "" Then XMLGroup.SetAttribute("key", Key)

        Dim Enumerator As IDictionaryEnumerator = GetEnumerator()

        While Enumerator.MoveNext

            ' Only each shape's key is written. The shapes themselves and their options are not
            ' saved, so every shape gets ActivatesGroup True on reload.
            Shape = CType(Enumerator.Value, Shape)

            'Serialize the shapes
            Shapes = Custom.CreateElement("Shape")
            Shapes.SetAttribute("key", Shape.Key.ToString)
            XMLGroup.AppendChild(Shapes)

        End While

        Return XMLGroup.OuterXml

    End Function

    'Custom deserialise from Xml method
    Private Function ProcessXML(ByVal XML As String, ByVal Shapes As Shapes) As String

        Dim Key As XmlAttribute
        Dim Node As XmlNode
        Dim Element As Object

        Dim Custom As New XmlDocument()
        Dim Root As XmlNode

        Custom.LoadXml(XML)

        ' Takes the first Group element anywhere in the document.
        Root = Custom.SelectSingleNode("//Group")

        'Process shapes
        Key = CType(Root.Attributes.GetNamedItem("Tag"), XmlAttribute)
        If Not Key Is Nothing Then Me.Tag = Key.Value

        Key = CType(Root.Attributes.GetNamedItem("key"), XmlAttribute)
        ' Without a "key" attribute the group's key stays Nothing.
        If Not Key Is Nothing Then Me._key = Key.Value

        If Not Root Is Nothing Then

            For Each Node In Root.ChildNodes

                ' Shapes must already hold every key referenced here.
                Element = CStr(Node.Attributes.GetNamedItem("key").Value)
                ' Add(Shape) gives each restored shape the default options.
                Add(Shapes(Element))

            Next

        End If

    End Function

#End Region

End Class
