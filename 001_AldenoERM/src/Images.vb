Option Strict On

Imports System.Xml
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization
Imports System.ComponentModel

''' <summary>
''' A class representing a group of images.  Can be constructed in code from an image path, file or existing image.
''' </summary>
''' <remarks>An image stores a reference to an image.  It allows you to add images to a diagram in code and serialize
''' the image position to XML.</remarks>
Public Class Images
    Inherits Hashtable

#Region " Public Methods "

    ''' <summary>
    ''' Scans every entry and compares by reference with Is, so an equal but distinct object does
    ''' not match. Returns Nothing when no entry holds the value.
    ''' </summary>
    <Description("Returns the key associated with a value in this collection.")> _
    Public Function KeyFromValue(ByVal Value As Object) As Object

        Dim Enumerator As IDictionaryEnumerator = GetEnumerator()
        While Enumerator.MoveNext

            If Enumerator.Value Is Value Then Return Enumerator.Key

        End While

    End Function

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Images"></see> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Images"></see> class from serialized Xml.
    ''' </summary>
    ''' <param name="XML">The XML to initialize the shape with.</param>
    ''' <remarks>This constructor parses the Xml to create a Images object.  This is resonably fast and accurate
    ''' but results in slower file reading due to the creation of an XMLDocument.</remarks>
    Public Sub New(ByVal XML As String)
        MyBase.New()

        'Process the XML
        ProcessXML(XML)

    End Sub

#End Region
    
#Region " Properties "

    ''' <summary>
    ''' Returns an image object corresponding to the specified key.
    ''' </summary>
    ''' <value>The image associated with a string key.</value>
    ''' <remarks></remarks>
    <Description("Returns an image object corresponding to the specified key.")> _
    Default Public Overloads ReadOnly Property Item(ByVal key As Object) As Image
        Get
            ' The Hashtable indexer gives Nothing for an unknown key, and this returns Nothing
            ' too. A value that is not an Image throws InvalidCastException.
            Return CType(MyBase.Item(key), Image)
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Adds a new image object with the specified key and path.
    ''' </summary>
    ''' <param name="key">The key value to retrieve or replace the item.</param>
    ''' <param name="Path">The path of the image file.</param>
    ''' <remarks></remarks>
    <Description("Adds a new image object with the specified key and path.")> _
    Public Function Add(ByVal key As Object, ByVal Path As String) As Image
        ' Setting Path loads the file into a bitmap at once, so an unreadable path throws here and
        ' nothing is added.
        Dim NewImage As New Image()
        NewImage.Path = Path
        ' Hashtable.Add throws on a duplicate or Nothing key. The key is stored on the image and
        ' the event raised only after a successful insert.
        MyBase.Add(key, NewImage)
        NewImage._key = key
        OnImageAdded(NewImage)
        Return NewImage
    End Function

    ''' <summary>
    ''' Adds a new image object with the specified key and path.
    ''' </summary>
    ''' <param name="key">The key value to retrieve or replace the item.</param>
    ''' <param name="Path">The path of the image file.</param>
    ''' <param name="Location">The location of the image.</param>
    ''' <remarks></remarks>
    <Description("Adds a new image object with the specified key and path.")> _
    Public Function Add(ByVal key As Object, ByVal Path As String, ByVal Location As Point) As Image
        Dim NewImage As New Image()
        NewImage.Path = Path
        ' The Location setter also resets the start and current positions to this point.
        NewImage.Location = Location
        MyBase.Add(key, NewImage)
        NewImage._key = key
        OnImageAdded(NewImage)
        Return NewImage
    End Function

    ''' <summary>
    ''' Adds a new image object with the specified key and path.
    ''' </summary>
    ''' <param name="key">The key value to retrieve or replace the item.</param>
    ''' <param name="Bitmap">The bitmap to add.</param>
    ''' <remarks></remarks>
    <Description("Adds a new image object with the specified key and path.")> _
    Public Function Add(ByVal key As Object, ByVal Bitmap As Bitmap) As Image
        Dim NewImage As New Image()
        ' The Bitmap setter records the bitmap's pixel size as both start and current size.
        NewImage.Bitmap = Bitmap
        MyBase.Add(key, NewImage)
        NewImage._key = key
        OnImageAdded(NewImage)
        Return NewImage
    End Function

    ''' <summary>
    ''' Adds a new image object with the specified key and path.
    ''' </summary>
    ''' <param name="key">The key value to retrieve or replace the item.</param>
    ''' <param name="Bitmap">The bitmap to add.</param>
    ''' <param name="Location">The location of the image.</param>
    ''' <remarks></remarks>
    <Description("Adds a new image object with the specified key and path.")> _
    Public Function Add(ByVal key As Object, ByVal Bitmap As Bitmap, ByVal Location As Point) As Image
        Dim NewImage As New Image()
        NewImage.Bitmap = Bitmap
        NewImage.Location = Location
        MyBase.Add(key, NewImage)
        NewImage._key = key
        OnImageAdded(NewImage)
        Return NewImage
    End Function

    ''' <summary>
    ''' Adds an existing image object with the specified key.
    ''' </summary>
    ''' <param name="key">The key value to retrieve or replace the item.</param>
    ''' <param name="Image">The image to add.</param>
    ''' <remarks></remarks>
    <Description("Adds an existing image object with the specified key.")> _
    Public Function Add(ByVal key As Object, ByVal Image As Image) As Image
        ' An image holds a single key, so adding the same instance under another key, here or in
        ' another collection, overwrites the key it reports.
        MyBase.Add(key, Image)
        Image._key = key
        OnImageAdded(Image)
        Return Image
    End Function

    ''' <summary>
    ''' Removes all shapes from the collection.
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Removes all shapes from the collection.")> _
    Public Overrides Sub Clear()
        ' Handlers of Cleared run after the entries are gone and see an empty collection.
        MyBase.Clear()
        OnCleared()
    End Sub

    ''' <summary>
    ''' Serializes the model as xml.
    ''' </summary>
    ''' <returns>An XML string.</returns>
    ''' <remarks>This method does not close hanging root nodes from external sources.</remarks>
    Public Overridable Function Serialize() As String
        Return Me.SerializeXml()
    End Function

#End Region
    
#Region " Events "

    ''' <summary>
    ''' Occurs when an image is added to the collection.
    ''' </summary>
    ''' <remarks>Parameters returned by this event are: sender As Image.</remarks>
    Public Event ImageAdded(ByVal sender As Object)

    ''' <summary>
    ''' Occurs when a the collection is cleared.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Cleared()

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Builds an Images root around one Image element per entry. Hashtable enumeration order is not
    ''' defined, so element order can differ between saves.
    ''' </summary>
    Private Function SerializeXml() As String

        Dim XMLImages As XmlElement

        Dim Builder As New StringBuilder()
        Dim Custom As New XmlDocument()

        XMLImages = Custom.CreateElement("Images")

        Dim Enumerator As IDictionaryEnumerator = GetEnumerator()

        While Enumerator.MoveNext

            ' Each image is written with its collection key as text, so keys come back as strings:
            ' an integer key 5 is restored as "5".
            Builder.Append(CStr(CType(Enumerator.Value, Image).Serialize(Enumerator.Key)))

        End While

        ' All child fragments are parsed in one pass when assigned as InnerXml.
        XMLImages.InnerXml = Builder.ToString
        Custom.AppendChild(XMLImages)

        'Return the XML
        Return Custom.OuterXml

    End Function

    ''' <summary>
    ''' Raises the ImageAdded event.
    ''' </summary>
    ''' <param name="sender">The image sending the event.</param>
    ''' <remarks></remarks>
    <Description("Raises the ImageAdded event.")> _
    Protected Overridable Sub OnImageAdded(ByVal sender As Object)

        RaiseEvent ImageAdded(sender)

    End Sub

    ''' <summary>
    ''' Raises the Cleared event.
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Raises the Cleared event.")> _
    Protected Overridable Sub OnCleared()

        RaiseEvent Cleared()

    End Sub

    ''' <summary>
    ''' Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo" /> with the data needed to serialize the target object.
    ''' </summary>
    ''' <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo" /> to populate with data. </param>
    ''' <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext" /> for this serialization. </param>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

        ' Stores the whole collection as a single XML string under "Data" instead of the
        ' Hashtable's own entries.
        info.AddValue("Data", SerializeXml)

    End Sub

    ''' <summary>
    ''' Creates a new collection with all the elements copied from this collection.
    ''' </summary>
    ''' <returns>A new images collection.</returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone() As Object

        ' The copy shares the same Image instances, so a bitmap replaced or disposed through one
        ' collection is seen through the other.
        Dim Image As Image
        Dim Collection As New Images()

        Dim Enumerator As IDictionaryEnumerator = GetEnumerator()

        While Enumerator.MoveNext

            Image = CType(Enumerator.Value, Image)
            ' Uses the key stored on each image, which matches its collection key when it was
            ' added through the Add overloads here.
            Collection.Add(Image.Key, Image)

        End While

        Return Collection

    End Function

#End Region

#Region " Serialisation "

    ''' <summary>
    ''' Deserializes the model to the object.
    ''' </summary>
    ''' <param name="XML">The XML serialization string to deserialize to this object.</param>
    ''' <remarks>Requires that the XML is located below a root tag.  Delete the first line of a 
    ''' serialized model to create an example.</remarks>
    Private Function ProcessXML(ByVal XML As String) As String

        ' LoadXml throws XmlException on malformed text. Without an Images element the collection
        ' stays empty.
        Dim Node As XmlNode
        Dim Image As Image

        Dim Custom As New XmlDocument()
        Dim Root As XmlNode

        Custom.LoadXml(XML)

        Root = Custom.SelectSingleNode("//Images")

        'Process images
        If Not Root Is Nothing Then

            For Each Node In Root.ChildNodes

                ' Each child element is parsed on its own, and its key comes from its "key"
                ' attribute.
                Image = New Image(Node.OuterXml)
                ' A child without a "key" attribute gives a Nothing key, which Hashtable.Add
                ' rejects. A repeated key also throws.
                Add(Image.Key, Image)

            Next

        End If

    End Function

#End Region

End Class
