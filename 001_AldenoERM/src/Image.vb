Option Strict On

Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization
Imports System.ComponentModel

''' <summary>
''' A class representing an image added to a diagram.  Can be constructed in code from a path, file or existing bitmap.
''' </summary>
''' <remarks>An image stores a reference to a bitmap and its position, rotation and visibility.</remarks>
Public Class Image
    Implements ICloneable, ISerializable

#Region " Class Variables "

    ''' <summary>
    ''' The start size and position are reset whenever Bitmap or Location is set, and the current
    ''' values are reset to match. Only the current values are saved, and only when AutoScale is on.
    ''' </summary>
    Friend _key As Object
    Friend _AutoScale As Boolean
    Friend _startsize As SizeF
    Friend _currentsize As SizeF
    Friend _startposition As PointF
    Friend _currentposition As PointF

    Private _bitmap As Bitmap
    Private _location As Point
    Private _path As String
    ''' <summary>
    ''' New images are visible unless the XML says otherwise.
    ''' </summary>
    Private _visible As Boolean = True
    Private _rotation As Single
    Private _hyperlink As String

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Image"></see> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Image"></see> class from serialized Xml.
    ''' </summary>
    ''' <param name="XML">The XML to initialize the shape with.</param>
    ''' <remarks>This constructor parses the Xml to create a shape object.  This is resonably fast and accurate
    ''' but results in slower file reading due to the creation of an XMLDocument.</remarks>
    Public Sub New(ByVal XML As String)

        ' ProcessXML ignores every error, so malformed XML yields an image with default values
        ' rather than an exception.
        MyBase.New()

        'Process the Xml
        ProcessXML(XML)

    End Sub

    ''' <summary>
    ''' Create a new image by deserialising it directly.
    ''' </summary>
    ''' <param name="si">Contextual information about the source or destination.</param>
    ''' <param name="sc">Describes the source and destination of a given serialized stream, and provides an additional caller-defined context.</param>
    ''' <remarks></remarks>
    <Description("Create a new image by deserialising it directly.")> _
    Public Sub New(ByVal si As SerializationInfo, ByVal sc As StreamingContext)

        'Call the Xml constructor
        Me.New(si.GetString("Data"))

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Sets or retrieves the bitmap for this image object.
    ''' </summary>
    ''' <value>The bitmap object.</value>
    ''' <remarks></remarks>
    <Description("Sets or retrieves the bitmap for this image object.")> _
    Public Overridable Property Bitmap() As Bitmap
        Get
            Return _bitmap
        End Get

        Set(ByVal Value As Bitmap)
            ' The image owns its bitmap and disposes the previous one on replacement. A bitmap
            ' read from this property must not be used after it is replaced.
            If Not _bitmap Is Nothing Then _bitmap.Dispose()

            _bitmap = Value

            If Not Value Is Nothing Then
                ' A 640 by 480 bitmap gives a start and current size of 640 by 480. Assigning
                ' Nothing leaves both sizes unchanged.
                _startsize = New SizeF(_bitmap.Size.Width, _bitmap.Size.Height)
                _currentsize = _startsize
            End If

        End Set
    End Property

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
    ''' Indicates whether the Image is visible and rendered during drawing operations.
    ''' </summary>
    ''' <value>The image redered.</value>
    ''' <remarks></remarks>
    <Description("Indicates whether the Image is visible and rendered during drawing operations.")> _
    Public Overridable Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal Value As Boolean)

            If _visible <> Value Then _visible = Value

        End Set
    End Property

    ''' <summary>
    ''' Sets or retrieves the value by which the image is offset in relation to its parent shape.
    ''' </summary>
    ''' <value>The value by which to offset the image.</value>
    ''' <remarks></remarks>
    <Description("Sets or retrieves the value by which the image is offset in relation to its parent shape.")> _
    Public Overridable Property Location() As Point
        Get
            Return _location
        End Get
        Set(ByVal Value As Point)
            ' Any scaled current position is discarded. Point(10, 20) sets both the start and
            ' current positions to (10, 20).
            _location = Value
            _startposition = New PointF(Value.X, Value.Y)
            _currentposition = _startposition
        End Set
    End Property

    ''' <summary>
    ''' Sets or retrieves the path of the image file on disk.
    ''' </summary>
    ''' <value>The image path file.</value>
    ''' <remarks></remarks>
    <Description("Sets or retrieves the path of the image file on disk.")> _
    Public Overridable Property Path() As String
        Get
            Return _path
        End Get
        Set(ByVal Value As String)
            'Only do something if the path has changed
            If Value <> _path Then
                'Update the path value and bitmap
                _path = Value
                ' The bitmap is loaded from the path at once. VB string comparison treats Nothing
                ' as "", so setting "" on a new image loads nothing. _path is assigned before the
                ' load, so a failed load still keeps the new path.
                Bitmap = New Bitmap(Path)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the hyperlink for this image when used in an SVG model.
    ''' </summary>
    ''' <value>The hyperlink for this image.</value>
    ''' <remarks></remarks>
    <Description("Gets or sets the hyperlink for this image when used in an SVG model.")> _
    Public Overridable Property Hyperlink() As String
        Get
            Return _hyperlink
        End Get
        Set(ByVal Value As String)
            _hyperlink = Value
        End Set
    End Property

    ''' <summary>
    ''' Specifys the rotation of the annotation in degrees.
    ''' </summary>
    ''' <value>Angle in degrees to rotate the annotation.</value>
    ''' <remarks></remarks>
    <Description("Specifys the rotation of the annotation in degrees.")> _
    Public Overridable Property Rotation() As Single
        Get
            Return _rotation
        End Get
        Set(ByVal Value As Single)
            ' The angle is not normalised, so values outside 0 to 360 are kept as given.
            _rotation = Value
        End Set
    End Property


    ''' <summary>
    ''' Decides whether CurrentLocation and CurrentSize are written when serializing.
    ''' </summary>
    Public Overridable Property AutoScale() As Boolean
        Get
            Return _AutoScale
        End Get
        Set(ByVal Value As Boolean)
            _AutoScale = Value
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns a string that represents the current object.
    ''' </summary>
    ''' <returns>A string representing this object.</returns>
    ''' <remarks></remarks>
    <Description("Returns a string that represents the current object.")> _
    Public Overrides Function ToString() As String
        ' Throws NullReferenceException while the image has no key, as when it was never added to
        ' a collection.
        Return _key.ToString
    End Function

    ''' <summary>
    ''' Serializes the model as xml.
    ''' </summary>
    ''' <returns>An XML string.</returns>
    ''' <remarks></remarks>
    Public Overridable Function Serialize() As String
        Return SerializeXml()
    End Function

    ''' <summary>
    ''' Serializes the model as xml.
    ''' </summary>
    ''' <param name="Key">The key to use when serializing.</param>
    ''' <returns>An XML string.</returns>
    ''' <remarks></remarks>
    Public Overridable Function Serialize(ByVal Key As Object) As String
        ' The key is written as text, and a Nothing key throws here.
        Return SerializeXml(Key.ToString)
    End Function

    ''' <summary>
    ''' Rotates the image by a specified angle.
    ''' </summary>
    ''' <param name="Angle">The number of degrees to rotate the image.</param>
    ''' <remarks>This method adds the angle specified to the existing rotation as stored in the Rotation property.</remarks>
    <Description("Rotates the image by a specified angle.")> _
    Public Overridable Sub Rotate(ByVal Angle As Single)

        ' The angle is added to the current one: 30 followed by Rotate(-45) gives -15.
        _rotation += Angle

    End Sub

#End Region

#Region " Serialisation "

    ''' <summary>
    ''' Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo" /> with the data needed to serialize the target object.
    ''' </summary>
    ''' <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo" /> to populate with data. </param>
    ''' <param name="Context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext" /> for this serialization. </param>
    ''' <remarks>This method serailizes the underlying model in XML and stores the string representation in info.</remarks>
    Public Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

        ' Requires a key: an image outside any collection throws here.
        info.AddValue("Data", SerializeXml(_key.ToString))

    End Sub

    ''' <summary>
    ''' Deserializes the model to the object.
    ''' </summary>
    ''' <param name="XML">The XML serialization string to deserialize to this object.</param>
    ''' <remarks>Requires that the XML is located below a root tag.  Delete the first line of a 
    ''' serialized model to create an example.</remarks>
    Private Sub ProcessXML(ByVal XML As String)

        ' Every failing statement is skipped and the next one runs. Missing elements or bad
        ' numbers leave defaults in place, and unparsable XML leaves the whole image at its
        ' defaults.
        On Error Resume Next

        Dim Custom As New XmlDocument()
        Dim XMLConverter As New XmlConvert()

        Dim Root, Node As XmlNode

        Custom.LoadXml(XML)
        ' Takes the first Image element anywhere in the document.
        Root = Custom.SelectSingleNode("//Image")

        'Get shapes attributes
        If Not Root.Attributes.GetNamedItem("key") Is Nothing Then _key = Root.Attributes.GetNamedItem("key").Value
        If Not Root.Attributes.GetNamedItem("Hyperlink") Is Nothing Then Hyperlink = Root.Attributes.GetNamedItem("Hyperlink").Value
        ' XmlConvert reads culture-invariant numbers, matching how SerializeXml writes them.
        If Not Root.Attributes.GetNamedItem("Rotation") Is Nothing Then Rotation = XMLConverter.ToSingle(Root.Attributes.GetNamedItem("Rotation").Value)

        ' AutoScale is saved as CInt of a Boolean, "-1" for True and "0" for False. VB converts
        ' both numeric strings back to the right Boolean.
        If Not Root.Attributes.GetNamedItem("AutoScale") Is Nothing Then AutoScale = CType(Root.Attributes.GetNamedItem("AutoScale").InnerText, Boolean)

        ' Path must be read before CurrentLocation and CurrentSize, because loading the bitmap
        ' resets the current size from the file.
        Node = Root.SelectSingleNode("./Path")
        Path = Node.InnerText

        Node = Root.SelectSingleNode("./Location")
        ' Assigns the field directly instead of going through Location, whose setter would reset
        ' the current position.
        _location = New Point(CType(Node.Attributes.GetNamedItem("X").Value, Integer), CType(Node.Attributes.GetNamedItem("Y").Value, Integer))

        Node = Root.SelectSingleNode("./CurrentLocation")
        ' CurrentLocation and CurrentSize are only present when AutoScale was on at save time.
        ' Otherwise the values from the loaded bitmap remain.
        If Not Node Is Nothing Then _currentposition = New PointF(XMLConverter.ToSingle(Node.Attributes.GetNamedItem("X").InnerText), XMLConverter.ToSingle(Node.Attributes.GetNamedItem("Y").InnerText))

        Node = Root.SelectSingleNode("./CurrentSize")
        If Not Node Is Nothing Then _currentsize = New SizeF(XMLConverter.ToSingle(Node.Attributes.GetNamedItem("Width").InnerText), XMLConverter.ToSingle(Node.Attributes.GetNamedItem("Height").InnerText))

        'Get the shape details
        Visible = CType(Root.SelectSingleNode("./Visible").InnerText, Boolean)

    End Sub

    ''' <summary>
    ''' An empty key means no key attribute is written.
    ''' </summary>
    Private Function SerializeXml(Optional ByVal Key As String = "") As String

        Dim XMLConverter As New XmlConvert()
        Dim XMLImage, XMLLocation As XmlElement

        Dim Custom As New XmlDocument()

        XMLImage = Custom.CreateElement("Image")

        'Add the shape attributes
        If Key <> "" Then XMLImage.SetAttribute("key", Key)
        ' Nothing and "" both count as empty here, so no attribute is written for either.
        If _hyperlink <> "" Then XMLImage.SetAttribute("Hyperlink", _hyperlink)
        ' A zero rotation is omitted, and reading then leaves the default of 0, so the value
        ' round-trips.
        If _rotation <> 0 Then XMLImage.SetAttribute("Rotation", XMLConverter.ToString(_rotation))

        ' Always written, as "-1" or "0".
        XMLImage.SetAttribute("AutoScale", CInt(_AutoScale).ToString)
        Custom.AppendChild(XMLImage)

        'Add the shape location and size
        XMLLocation = Custom.CreateElement("Location")
        XMLLocation.SetAttribute("X", _location.X.ToString)
        XMLLocation.SetAttribute("Y", _location.Y.ToString)
        XMLImage.AppendChild(XMLLocation)

        If _AutoScale Then
            XMLLocation = Custom.CreateElement("CurrentLocation")
            XMLLocation.SetAttribute("X", XMLConverter.ToString(_currentposition.X))
            XMLLocation.SetAttribute("Y", XMLConverter.ToString(_currentposition.Y))
            XMLImage.AppendChild(XMLLocation)

            XMLLocation = Custom.CreateElement("CurrentSize")
            XMLLocation.SetAttribute("Width", XMLConverter.ToString(_currentsize.Width))
            XMLLocation.SetAttribute("Height", XMLConverter.ToString(_currentsize.Height))
            XMLImage.AppendChild(XMLLocation)
        End If

        ' Only the path is stored, not the pixels. An image built from a Bitmap with no path
        ' reloads without one.
        XMLLocation = Custom.CreateElement("Path")
        XMLLocation.InnerText = _path
        XMLImage.AppendChild(XMLLocation)

        'Add the shape details
        XMLLocation = Custom.CreateElement("Visible")
        ' Written as "-1" or "0", the same format ProcessXML reads back.
        XMLLocation.InnerText = CInt(_visible).ToString
        XMLImage.AppendChild(XMLLocation)

        'Return the XML
        Return XMLImage.OuterXml

    End Function

#End Region

#Region " ICloneable Interface "

    ''' <summary>
    ''' Returns a copy of the image.
    ''' </summary>
    ''' <returns>A new image with the same values.</returns>
    ''' <remarks></remarks>
    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        ' The copy is rebuilt from XML without a key, so its Key is Nothing. It loads its own
        ' bitmap from the path instead of sharing this one.
        Return New Image(SerializeXml())
    End Function

#End Region

End Class
