' Keeps a keyed set of Shape objects on top of Hashtable, tracks each shape's stacking number in
' intOrder (0 is the front), and re-raises every member shape's events as its own. Each Add
' overload stores the shape, renumbers the stack where it applies, subscribes to the shape's
' events through AddAnnotation, and records the key on the shape before announcing it. The whole
' set round-trips as a Shapes XML element: GetXml joins each shape's own serialised fragment, and
' LoadXML rebuilds shapes from its child nodes, which is also how the serialisation constructor
' restores the Data string. SuspendOrder and ResumeOrder switch automatic renumbering off and on,
' and Modifiable locks adding, removing and clearing.
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Xml
Imports System.Text
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Drawing.Drawing2D
Imports System.Collections
Public Class Shapes
    Inherits Hashtable

    Public Event ChangeOrder()
    Public Event ShapeRotate(ByVal sender As Object, ByVal Rotation As Single)
    Public Event ShapeInvalid(ByVal sender As Object, ByVal Rectangle As Rectangle)
    Public Event ShapeMove(ByVal sender As Object, ByVal Location As Point)
    Public Event ShapeAdded(ByVal sender As Object)
    Public Event AnnotationInvalid(ByVal sender As Object)
    Public Event ShapeSelectedChanged(ByVal sender As Object)
    Public Event Cleared()
    Public Event AnnotationTextChanged(ByVal sender As Object)
    Public Event ShapeResize(ByVal sender As Object, ByVal Rect As Rectangle)
    Public Event AnnotationSelectedChanged(ByVal sender As Object)

    Public Event ShapeRemoved(ByVal sender As Object)

    ''' <summary>
    ''' Add, Remove and Clear throw while this is False; the z-order methods do not check it. Being
    ''' Friend, it can only be set from within this assembly.
    ''' </summary>
    Friend Modifiable As Boolean = True

    ''' <summary>
    ''' True while ordering is suspended: BringToFront returns at once and ChangeOrder notifications
    ''' from member shapes are ignored, so shapes added meanwhile keep intOrder equal to the Count
    ''' at the moment they were added.
    ''' </summary>
    Private mbolDisableZOrder As Boolean

    Public Sub New()
        MyBase.new()
        LicenseManager.IsValid(GetType(Shapes))
    End Sub

    Public Sub New(ByVal XML As String)
        MyBase.New()
        LicenseManager.IsValid(GetType(Shapes))
        ' XmlDocument.LoadXml throws XmlException on text that is not well-formed; a document with
        ' no Shapes element leaves the collection empty.
        LoadXML(XML)
    End Sub

    <Description("Create a new annotation by deserialising it directly.")> Public Sub New(ByVal si As SerializationInfo, ByVal sc As StreamingContext)
        MyBase.new()
        LicenseManager.IsValid(GetType(Shapes))
        ' "Data" is the single value written by GetObjectData, holding the XML produced by GetXml.
        LoadXML(si.GetString("Data"))
    End Sub

    Public Sub SuspendOrder()
        mbolDisableZOrder = True
    End Sub

    Public Sub ResumeOrder()
        mbolDisableZOrder = False
    End Sub

    ''' <summary>
    ''' Whether adding a shape brings it to the front and renumbers the others. False is the
    ''' same as SuspendOrder, True the same as ResumeOrder.
    ''' </summary>
    Friend Property Sorted() As Boolean
        Get
            Return Not mbolDisableZOrder
        End Get
        Set(ByVal Value As Boolean)
            mbolDisableZOrder = Not Value
        End Set
    End Property

    ''' <summary>
    ''' Compares by reference, so an equal but distinct Shape is not found; returns the first
    ''' matching key in Hashtable order, or Nothing when no entry holds Value.
    ''' </summary>
    <Description("Returns the key associated with a value in this collection.")> Public Function KeyFromValue(ByVal Value As Object) As Object
        Dim objEnumerator As IDictionaryEnumerator = GetEnumerator()

        While objEnumerator.MoveNext
            If objEnumerator.Value Is Value Then Return objEnumerator.Key
        End While
    End Function

    <Description("Returns a shape corresponding to the specified key.")> Default Overloads ReadOnly Property Item(ByVal key As Object) As Shape
        Get
            ' An unknown key gives Nothing rather than an exception, because Hashtable returns
            ' Nothing for missing keys; a stored value that is not a Shape makes the cast throw.
            Return CType(MyBase.Item(key), Shape)
        End Get
    End Property

    <Description("Creates a new key for the shapes collection.")> Public Overridable Function CreateKey() As Object
        Return GetKey()
    End Function

    <Description("Adds a new shape with the specified key.")> Overloads Function Add(ByVal key As Object, ByVal Location As Point) As Shape
        Dim objShape As Shape

        If Modifiable = False Then Throw New Exception("This collection is not modifiable.")

        objShape = New Shape(Location)
        ' Count is read before the shape is stored, placing it one past the existing numbers until
        ' BringToFront moves it.
        objShape.intOrder = Count
        ' Hashtable.Add throws on a duplicate or Nothing key, and the shape is then neither
        ' ordered nor wired to this collection.
        MyBase.Add(key, objShape)
        ' Must follow MyBase.Add so the new shape is part of the enumeration BringToFront
        ' renumbers.
        BringToFront(objShape)
        AddAnnotation(objShape)
        objShape.vntKey = key

        'Raise the event
        OnShapeAdded(objShape)
        Return objShape
    End Function

    <Description("Adds a new shape with the specified key using a prototype.")> Overloads Function Add(ByVal key As Object, ByVal Location As Point, ByVal ProtoType As Shape) As Shape
        Dim objShape As Shape

        If Modifiable = False Then Throw New Exception("This collection is not modifiable.")

        ' The shape is built from the prototype, and only Location is then overwritten.
        objShape = New Shape(ProtoType)
        objShape.Location = Location
        objShape.intOrder = Count
        MyBase.Add(key, objShape)
        BringToFront(objShape)
        AddAnnotation(objShape)
        objShape.vntKey = key

        'Raise the event
        OnShapeAdded(objShape)
        ' With ordering enabled, BringToFront has already raised ChangeOrder, so listeners see it
        ' twice; while suspended this is the only one.
        OnChangeOrder()
        Return objShape
    End Function

    <Description("Adds an existing shape with the specified key.")> Overloads Function Add(ByVal key As Object, ByVal Shape As Shape) As Shape
        Dim objShape As Shape

        If Modifiable = False Then Throw New Exception("This collection is not modifiable.")
        If Shape Is Nothing Then Throw New Exception("Shape cannot be null reference.")

        ' The caller's own instance is stored, so later changes through either reference affect
        ' the same shape.
        objShape = Shape
        objShape.intOrder = Count
        MyBase.Add(key, Shape)
        BringToFront(objShape)
        AddAnnotation(objShape)
        objShape.vntKey = key

        'Raise the event
        OnShapeAdded(objShape)
        OnChangeOrder()
        Return objShape
    End Function

    <Description("Adds an existing shape with the specified key and zorder.")> Overloads Function Add(ByVal key As Object, ByVal Shape As Shape, ByVal ZOrder As Integer) As Shape
        Dim objShape As Shape

        If Modifiable = False Then Throw New Exception("This collection is not modifiable.")
        If Shape Is Nothing Then Throw New Exception("Shape cannot be null reference.")

        objShape = Shape
        ' Unlike the other overloads, intOrder is not set and BringToFront is not called, so the
        ' shape keeps the order it already carries; LoadXML relies on this to restore saved
        ' stacking.
        MyBase.Add(key, Shape)
        AddAnnotation(objShape)
        objShape.vntKey = key

        'Raise the event
        OnShapeAdded(objShape)
        OnChangeOrder()
        Return objShape
    End Function

    <Description("Removes an existing shape with the specified key.")> Overrides Sub Remove(ByVal key As Object)
        Dim objShape As Shape

        If Modifiable = False Then Throw New Exception("This collection is not modifiable.")
        ' Me(key) gives Nothing for an unknown key, so ShapeRemoved can be raised with Nothing as
        ' sender, and Hashtable.Remove then does nothing.
        objShape = Me(key)

        'Raise the event
        OnShapeRemoved(objShape)
        ' The event comes before removal so handlers can still find the shape in the collection;
        ' the remaining shapes are not renumbered, leaving a gap in intOrder.
        MyBase.Remove(key)
    End Sub

    <Description("Removes all shapes from the collection.")> Overrides Sub Clear()
        If Modifiable = False Then Throw New Exception("This collection is not modifiable.")

        MyBase.Clear()
        ' No ShapeRemoved is raised per shape; listeners learn of the removal only through
        ' Cleared, after the table is already empty.
        OnCleared()
    End Sub

    ''' <summary>
    ''' Lower intOrder is nearer the front: every shape numbered at or below Shape, Shape included,
    ''' moves back one, then Shape takes 0. In Add, with existing orders 0, 1, 2 and the new shape
    ''' at 3, the old shapes end at 1, 2, 3 and the new one at 0.
    ''' </summary>
    <Description("Brings a shape to the front of the zorder.")> Public Overridable Sub BringToFront(ByVal Shape As Shape)
        Dim objEntry As DictionaryEntry
        Dim objItem, objShape As Shape
        Dim objEnumerator As IDictionaryEnumerator = GetEnumerator

        ' While suspended, no renumbering happens and no ChangeOrder is raised.
        If mbolDisableZOrder Then Exit Sub

        While objEnumerator.MoveNext()
            objEntry = CType(objEnumerator.Current, DictionaryEntry)
            objItem = CType(objEntry.Value, Shape)
            ' Shape.intOrder is read on every pass, so after Shape itself has been visited the
            ' comparison uses its raised number.
            If objItem.intOrder <= Shape.intOrder Then
                objShape = objItem
                objShape.intOrder += 1
            End If
            objItem = Nothing
        End While

        Shape.intOrder = 0

        OnChangeOrder()
    End Sub

    <Description("Returns this collection as an XML string.")> Public Overridable Function Serialize() As String
        Return GetXml()
    End Function

    <Description("Changes the zorder of a shape.")> Public Overridable Sub ZOrder(ByVal Shape As Shape, ByVal ZOrder As Integer)
        ZOrderShape(Shape, ZOrder)
    End Sub

    ''' <summary>
    ''' Each private relay at the end of the class calls one of these protected methods, so a
    ''' subclass can override them to filter or extend notifications before the public event is
    ''' raised.
    ''' </summary>
    <Description("Raises the shape Add event.")> Protected Overridable Sub OnShapeAdded(ByVal sender As Object)
        RaiseEvent ShapeAdded(sender)
    End Sub

    <Description("Raises the shape Removed event.")> Protected Overridable Sub OnShapeRemoved(ByVal sender As Object)
        RaiseEvent ShapeRemoved(sender)
    End Sub

    <Description("Raises the shape Invalid event.")> Protected Overridable Sub OnShapeInvalid(ByVal sender As Object, ByVal Rectangle As Rectangle)
        RaiseEvent ShapeInvalid(sender, Rectangle)
    End Sub

    <Description("Raises the shape Add event.")> Protected Overridable Sub OnShapeMove(ByVal sender As Object, ByVal Location As Point)
        RaiseEvent ShapeMove(sender, Location)
    End Sub

    <Description("Raises the shape Rotate event.")> Protected Overridable Sub OnShapeRotate(ByVal sender As Object, ByVal Rotation As Single)
        RaiseEvent ShapeRotate(sender, Rotation)
    End Sub

    <Description("Raises the shape Resize event.")> Protected Overridable Sub OnShapeResize(ByVal sender As Object, ByVal Rect As Rectangle)
        RaiseEvent ShapeResize(sender, Rect)
    End Sub

    <Description("Raises the shape SelectedChanged event.")> Protected Overridable Sub OnShapeSelectedChanged(ByVal sender As Object)
        RaiseEvent ShapeSelectedChanged(sender)
    End Sub

    <Description("Raises the ChangeOrder event.")> Protected Overridable Sub OnChangeOrder()
        RaiseEvent ChangeOrder()
    End Sub

    <Description("Raises the Cleared event.")> Protected Overridable Sub OnCleared()
        RaiseEvent Cleared()
    End Sub

    <Description("Raises the AnnotationSelectedChanged event")> Protected Overridable Sub OnAnnotationSelectedChanged(ByVal sender As Object)
        RaiseEvent AnnotationSelectedChanged(sender)
    End Sub

    <Description("Raises the AnnotationTextChanged event")> Protected Overridable Sub OnAnnotationTextChanged(ByVal sender As Object)
        RaiseEvent AnnotationTextChanged(sender)

    End Sub

    <Description("Raises the AnnotationInvalid event")> Protected Overridable Sub OnAnnotationInvalid(ByVal sender As Object)
        RaiseEvent AnnotationInvalid(sender)
    End Sub

    ''' <summary>
    ''' Only the XML from GetXml is written, under "Data"; the serialisation constructor reads it
    ''' back through LoadXML.
    ''' </summary>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("Data", GetXml)
    End Sub

    ''' <summary>
    ''' Produces a new collection holding the same Shape instances, keyed by each shape's Key.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim objEntry As DictionaryEntry
        Dim objShapes As New Shapes
        Dim objShape As Shape
        Dim objEnumerator As IDictionaryEnumerator

        objEnumerator = GetEnumerator()

        While objEnumerator.MoveNext
            objEntry = CType(objEnumerator.Current, DictionaryEntry)
            objShape = CType(objEntry.Value, Shape)
            ' Going through Add renumbers each shape and subscribes the new collection to its
            ' events; because the instances are shared, the new intOrder values are also what this
            ' collection sees, and each shape now raises events into both collections.
            objShapes.Add(objShape.Key, objShape)
        End While

        Return objShapes
    End Function

    Private Function GetXml() As String
        Dim objBuilder As New StringBuilder
        Dim objEntry As DictionaryEntry
        Dim objXml As New XmlDocument
        Dim objRoot As XmlElement
        Dim objEnumerator As IDictionaryEnumerator

        objRoot = objXml.CreateElement("Shapes")

        objEnumerator = GetEnumerator()
        While objEnumerator.MoveNext()
            objEntry = CType(objEnumerator.Current, DictionaryEntry)
            ' Each shape writes its own fragment given its key; fragments are joined in Hashtable
            ' enumeration order.
            objBuilder.Append(CType(objEntry.Value, Shape).Serialize(objEntry.Key))
        End While

        ' Setting InnerXml parses the joined fragments, so a malformed fragment throws
        ' XmlException here.
        objRoot.InnerXml = objBuilder.ToString
        objXml.AppendChild(objRoot)
        Return objXml.OuterXml.ToString()
    End Function


    Private Sub LoadXML(ByVal XML As String)
        Dim objShape As Shape
        Dim objXml As New XmlDocument
        Dim objNode, objRoot As XmlNode

        objXml.LoadXml(XML)
        ' "//Shapes" selects the first Shapes element anywhere in the document, not only the root.
        objRoot = objXml.SelectSingleNode("//Shapes")
        If objRoot IsNot Nothing Then
            For Each objNode In objRoot.ChildNodes
                objShape = New Shape(objNode.OuterXml)
                ' The key comes from the rebuilt shape, and the z-order overload keeps the loaded
                ' shape from being renumbered.
                Add(objShape.Key, objShape, objShape.Zorder)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Every shape numbered at or behind thisShape, thisShape included, moves back by one, and
    ''' shapes in front are untouched: orders 0, 1, 2 with thisShape at 1 become 0, 2, 3. This runs
    ''' even while ordering is suspended when reached through ZOrder.
    ''' </summary>
    Private Sub ZOrderShape(ByVal thisShape As Shape, ByVal Zorder As Integer)
        Dim objEntry As DictionaryEntry
        Dim objShape As Shape
        Dim objItem As Shape
        Dim objEnumerator As IDictionaryEnumerator

        'Increment the z order of all shapes below the specified zorder.
        objEnumerator = GetEnumerator()
        While objEnumerator.MoveNext()
            objEntry = CType(objEnumerator.Current, DictionaryEntry)
            objItem = CType(objEntry.Value, Shape)
            If objItem.intOrder >= thisShape.intOrder Then
                objShape = objItem
                objShape.intOrder += 1
            End If
            objItem = Nothing
        End While

        OnChangeOrder()
        Exit Sub

    End Sub

    ''' <summary>
    ''' ShapeScale is relayed as ShapeResize, and ChangeOrder goes through OnChangeOrder_, the only
    ''' relay with logic of its own.
    ''' </summary>
    Private Sub AddAnnotation(ByVal Shape As Shape)
        AddHandler Shape.ShapeInvalid, AddressOf OnShapeInvalid_
        AddHandler Shape.SelectedChanged, AddressOf OnShapeSelectedChanged_
        AddHandler Shape.ShapeMove, AddressOf OnShapeMove_
        AddHandler Shape.ShapeRotate, AddressOf OnShapeRotate_
        AddHandler Shape.ShapeScale, AddressOf OnShapeResize_
        AddHandler Shape.ChangeOrder, AddressOf OnChangeOrder_
        AddHandler Shape.AnnotationInvalid, AddressOf OnAnnotationInvalid_
        AddHandler Shape.AnnotationSelectedChanged, AddressOf OnAnnotationSelectedChanged_
        AddHandler Shape.AnnotationTextChanged, AddressOf OnAnnotationTextChanged_
    End Sub

    ''' <summary>
    ''' Finds the highest "shapeN" key with N from Count down to 0 and returns the next unused
    ''' number above it, or "shape1" when none is found or only shape0 is. Example: keys shape1,
    ''' shape2, shape5 with Count 3: shape3 is absent, shape2 is found, giving "shape3". Empty: only
    ''' shape0 is checked, the loop ends with intKey at -1, giving "shape1".
    ''' </summary>
    Private Function GetKey() As Object
        Dim intKey As Integer

        'Search for a usable key
        For intKey = Count To 0 Step -1
            If ContainsKey("shape" + intKey.ToString) = True Then Exit For
        Next
        If intKey < 1 Then Return "shape1"

        'This value currently exists, so loop through the collection until a usable one is found
        intKey += 1
        ' Walks past taken keys above the found one: with keys shape2 and shape3 (Count 2), shape2
        ' is found, shape3 is taken, and "shape4" is returned.
        While ContainsKey("shape" + intKey.ToString) = True : intKey += 1 : End While

        Return "shape" + intKey.ToString
    End Function

    Private Sub OnShapeInvalid_(ByVal sender As Object, ByVal Rectangle As System.Drawing.Rectangle)
        OnShapeInvalid(sender, Rectangle)
    End Sub

    Private Sub OnShapeSelectedChanged_(ByVal sender As Object)
        OnShapeSelectedChanged(sender)
    End Sub

    Private Sub OnShapeMove_(ByVal sender As Object, ByVal Location As System.Drawing.Point)
        OnShapeMove(sender, Location)
    End Sub

    Private Sub OnShapeRotate_(ByVal sender As Object, ByVal Rotation As Single)
        OnShapeRotate(sender, Rotation)
    End Sub

    Private Sub OnShapeResize_(ByVal sender As Object, ByVal Rect As Rectangle)
        OnShapeResize(sender, Rect)
    End Sub

    ''' <summary>
    ''' While ordering is suspended the shape's request is dropped entirely; otherwise ZOrderShape
    ''' raises ChangeOrder and this raises it once more.
    ''' </summary>
    Private Sub OnChangeOrder_(ByVal sender As Object, ByVal X As Integer)
        If mbolDisableZOrder = False Then
            ZOrderShape(CType(sender, Shape), X)
            OnChangeOrder()
        End If
    End Sub

    Private Sub OnAnnotationInvalid_(ByVal sender As Object)
        OnAnnotationInvalid(sender)
    End Sub

    Private Sub OnAnnotationSelectedChanged_(ByVal sender As Object)
        OnAnnotationSelectedChanged(sender)
    End Sub

    Private Sub OnAnnotationTextChanged_(ByVal sender As Object)
        OnAnnotationTextChanged(sender)
    End Sub

End Class
