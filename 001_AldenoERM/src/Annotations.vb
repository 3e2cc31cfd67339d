' Keeps a keyed set of Annotation objects on top of Hashtable, re-raises each member's selection,
' text and invalid events as collection events, and saves and loads the whole set as one XML
' string. Every Add overload stores the annotation first, then subscribes to its events, records
' the key on it, and finally raises AnnotationAdded. Saving wraps each annotation's own
' Serialize(key) fragment in an Annotations root element. Loading turns that root's children back
' into annotations, added under the key each one reports. Runtime serialization stores that same
' string under the "Data" entry.
Option Strict On
Option Explicit On 

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Xml
Imports System.Runtime.Serialization

''' <summary>
''' Members are expected to be Annotation instances, because the typed indexer, cloning and XML
''' writing all cast entry values to Annotation.
''' </summary>
Public Class Annotations
    Inherits Hashtable

#Region " Declarations "

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' LoadXml throws on malformed input, so a bad string fails the constructor.
    ''' </summary>
    Public Sub New(ByVal XML As String)
        MyBase.New()

        ' Loading goes through Add, so handlers are wired and AnnotationAdded is raised, but no
        ' outside code can have subscribed yet during construction.
        Deserialize(XML)
    End Sub

    <Description("Create a new annotations collection by deserialising it directly.")> _
    Public Sub New(ByVal si As SerializationInfo, ByVal sc As StreamingContext)
        MyBase.New()

        ' Reads the "Data" entry written by GetObjectData, so both sides share one XML format.
        Deserialize(si.GetString("Data"))
    End Sub

#End Region

#Region " Properties "

    <Description("Returns an annotation object corresponding to the specified key.")> _
    Default Public Overloads ReadOnly Property Item(ByVal key As Object) As Annotation
        Get
            ' Hashtable returns Nothing for a missing key, and CType passes Nothing through, so an
            ' unknown key yields Nothing rather than an exception.
            Return CType(MyBase.Item(key), Annotation)
        End Get
    End Property

#End Region

#Region " Events "

    Public Event AnnotationTextChanged(ByVal sender As Object)
    Public Event AnnotationInvalid(ByVal sender As Object)
    Public Event Cleared()
    Public Event AnnotationSelectedChanged(ByVal sender As Object)
    Public Event AnnotationAdded(ByVal sender As Object)

#End Region

#Region " Methods "

    <Description("Adds a new annotation object with the specified key.")> _
    Overloads Function Add(ByVal key As Object, ByVal Font As Font) As Annotation
        Dim Annotation As New Annotation(Font)
        ' Hashtable.Add throws on a Nothing or duplicate key before any handler is attached or any
        ' event raised, so a failed add leaves no trace.
        MyBase.Add(key, Annotation)
        AddHandlers(Annotation)

        'Need reference to own key for collection deletion
        Annotation._Key = key

        OnAnnotationAdded(Annotation)
        Return Annotation
    End Function

    <Description("Adds an existing annotation object with the specified key.")> _
    Overloads Function Add(ByVal key As Object, ByVal Annotation As Annotation) As Annotation
        MyBase.Add(key, Annotation)
        AddHandlers(Annotation)

        'Need reference to own key for collection deletion
        Annotation._Key = key

        OnAnnotationAdded(Annotation)
        Return Annotation
    End Function

    <Description("Adds an existing annotation object with the specified key.")> _
    Overloads Function Add(ByVal key As Object, ByVal ProtoType As Annotation, ByVal Text As String) As Annotation
        ' The new annotation is built from the prototype by Annotation's constructor, and only
        ' then is its Text replaced.
        Dim Annotation As New Annotation(ProtoType)
        Annotation.Text = Text

        MyBase.Add(key, Annotation)
        AddHandlers(Annotation)

        'Need reference to own key for collection deletion
        Annotation._Key = key

        OnAnnotationAdded(Annotation)
        Return Annotation
    End Function

    <Description("Adds a new annotation object with the specified key.")> _
    Overloads Function Add(ByVal key As Object, ByVal Font As Font, ByVal Text As String) As Annotation
        Dim Annotation As New Annotation(Font)
        Annotation.Text = Text

        MyBase.Add(key, Annotation)
        AddHandlers(Annotation)

        'Need reference to own key for collection deletion
        Annotation._Key = key

        OnAnnotationAdded(Annotation)
        Return Annotation
    End Function

    <Description("Adds a new annotation object with the specified key.")> _
    Overloads Function Add(ByVal key As Object, ByVal Font As Font, ByVal Text As String, ByVal ForeColor As Color) As Annotation
        Dim Annotation As New Annotation(Font)
        Annotation.Text = Text
        Annotation.ForeColor = ForeColor

        MyBase.Add(key, Annotation)
        AddHandlers(Annotation)

        'Need reference to own key for collection deletion
        Annotation._Key = key

        OnAnnotationAdded(Annotation)
        Return Annotation
    End Function

    <Description("Adds a new annotation object with the specified key.")> _
    Overloads Function Add(ByVal key As Object, ByVal Font As Font, ByVal Text As String, ByVal TextRectangle As RectangleF) As Annotation
        Dim Annotation As New Annotation(Font)
        Annotation.TextRectangle = TextRectangle
        Annotation.Text = Text

        MyBase.Add(key, Annotation)
        AddHandlers(Annotation)

        'Need reference to own key for collection deletion
        Annotation._Key = key

        OnAnnotationAdded(Annotation)
        Return Annotation
    End Function

    <Description("Adds a new annotation object with the specified key.")> _
    Overloads Function Add(ByVal key As Object, ByVal Font As Font, ByVal Text As String, ByVal ForeColor As Color, ByVal TextRectangle As RectangleF) As Annotation
        Dim Annotation As New Annotation(Font)
        Annotation.Text = Text
        Annotation.TextRectangle = TextRectangle
        Annotation.ForeColor = ForeColor

        MyBase.Add(key, Annotation)
        AddHandlers(Annotation)

        'Need reference to own key for collection deletion
        Annotation._Key = key

        OnAnnotationAdded(Annotation)
        Return Annotation
    End Function

    <Description("Removes all shapes from the collection.")> _
    Overrides Sub Clear()
        MyBase.Clear()
        OnCleared()

    End Sub

    <Description("Returns the key associated with a value in this collection.")> _
    Function KeyFromValue(ByVal Value As Object) As Object
        Dim Enumerator As IDictionaryEnumerator = GetEnumerator()

        While Enumerator.MoveNext()
            If Enumerator.Value Is Value Then Return Enumerator.Key
        End While

        Return Nothing
    End Function

    <Description("Returns this collection as an XML string.")> _
    Overridable Function Serialize() As String
        Return RecordToXML()
    End Function

    <Description("Raises the annotation Added event.")> _
    Protected Overridable Sub OnAnnotationAdded(ByVal sender As Object)
        RaiseEvent AnnotationAdded(sender)
    End Sub

    <Description("Raises the AnnotationSelectedChanged event")> _
    Protected Overridable Sub OnAnnotationSelectedChanged(ByVal sender As Object)
        RaiseEvent AnnotationSelectedChanged(sender)
    End Sub

    <Description("Raises the AnnotationTextChanged event")> _
    Protected Overridable Sub OnAnnotationTextChanged(ByVal sender As Object)
        RaiseEvent AnnotationTextChanged(sender)
    End Sub

    <Description("Raises the AnnotationInvalid event")> _
    Protected Overridable Sub OnAnnotationInvalid(ByVal sender As Object)
        RaiseEvent AnnotationInvalid(sender)
    End Sub

    <Description("Raises the Cleared event.")> _
    Protected Overridable Sub OnCleared()
        RaiseEvent Cleared()
    End Sub

    Private Sub SelectedChanged(ByVal sender As Object)
        ' The private relays route member events through the overridable On* methods, so a derived
        ' class can intercept them before they are raised.
        OnAnnotationSelectedChanged(sender)
    End Sub

    Private Sub TextChanged(ByVal sender As Object)
        OnAnnotationTextChanged(sender)
    End Sub

    Private Sub Invalid(ByVal sender As Object)
        OnAnnotationInvalid(sender)
    End Sub

#End Region

#Region " Serialization "

    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        ' The whole collection is stored as a single XML string, which the SerializationInfo
        ' constructor reads back.
        info.AddValue("Data", RecordToXML)

    End Sub

#End Region

#Region " ICloneable "

    Public Overrides Function Clone() As Object
        ' The clone holds the same annotation instances, not copies. Because they are re-added
        ' through Add, the clone also subscribes to their events. A text change on one annotation
        ' is therefore raised by both the original and the clone, and each annotation's _Key is
        ' reassigned during the copy.
        Dim Annotations As New Annotations
        Dim Annotation As Annotation
        Dim Entry As DictionaryEntry

        Dim Enumerator As IDictionaryEnumerator = GetEnumerator()

        While Enumerator.MoveNext()
            Entry = CType(Enumerator.Current, DictionaryEntry)
            Annotation = CType(Entry.Value, Annotation)
            Annotations.Add(Annotation.Key, Annotation)
        End While

        Return Annotations
    End Function

#End Region

#Region " XML "

    ''' <summary>
    ''' Fragments are concatenated in hashtable enumeration order, not insertion order, so the XML
    ''' order of annotations is not stable across runs.
    ''' </summary>
    Private Function RecordToXML() As String
        Dim Entry As DictionaryEntry
        Dim Buffer As New StringBuilder

        Dim XML As New XmlDocument()
        Dim Cache As XmlElement = XML.CreateElement("Annotations")

        Dim Enumerator As IDictionaryEnumerator = GetEnumerator()
        While Enumerator.MoveNext()
            Entry = CType(Enumerator.Current, DictionaryEntry)

            'Serialize the annotation
            Buffer.Append(CType(Entry.Value, Annotation).Serialize(Entry.Key))

        End While

        'Add the data
        Cache.InnerXml = Buffer.ToString
        ' Assigning InnerXml parses the combined fragments, so any annotation that emits malformed
        ' XML makes the whole save throw.
        XML.AppendChild(Cache)

        Return XML.OuterXml
    End Function

    Private Function Deserialize(ByVal XML As String) As String
        Dim XMLDocument As New XmlDocument()
        XMLDocument.LoadXml(XML)

        ' The "//Annotations" query matches the first such element at any depth. If none is found,
        ' the collection stays empty and no error is raised.
        Dim AnnotationsNode As XmlNode = XMLDocument.SelectSingleNode("//Annotations")
        If AnnotationsNode Is Nothing = False Then
            For Each AnnotationNode As XmlNode In AnnotationsNode.ChildNodes
                ' Each child element is handed to Annotation as raw XML. The key comes back from
                ' inside that fragment, which is why Serialize passes the key to each annotation.
                Dim Annotation As New Annotation(AnnotationNode.OuterXml)
                Add(Annotation.Key, Annotation)
            Next
        End If

        ' This always returns Nothing, and the only caller, the constructor path, ignores the
        ' result.
        Return Nothing
    End Function

#End Region

#Region " Private "

    ''' <summary>
    ''' Each of the three Annotation events is matched to one private relay. Nothing here removes
    ''' these handlers, so removing or clearing an entry does not unsubscribe it.
    ''' </summary>
    Private Sub AddHandlers(ByVal Annotation As Annotation)
        AddHandler Annotation.SelectedChanged, AddressOf SelectedChanged
        AddHandler Annotation.TextChanged, AddressOf TextChanged
        AddHandler Annotation.AnnotationInvalid, AddressOf Invalid
    End Sub

#End Region

End Class
