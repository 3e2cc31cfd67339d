' Keeps a diagram's lines in a hashtable keyed by line key. Each insertion stamps the key on the
' line, subscribes the collection to the line's events and fires LineAdded. Events from member
' lines, their pivots and their annotations are re-raised from the collection, so a listener
' subscribes once here rather than to each line. The collection round-trips through XML: GetString
' writes a Lines root holding each line's own fragment, and Deserialize rebuilds each Line from
' its fragment. Deserialize then runs ReconnectPivots, a second pass that swaps placeholder pivots
' for pivots shared with other lines.
Imports System.ComponentModel
Imports System.Xml

Public Class Lines
    Inherits Hashtable

    ''' <summary>
    ''' When False, every Add overload and Remove throw; Clear does not check it. It starts True and
    ''' nothing in this class changes it.
    ''' </summary>
    Friend KeepReferences As Boolean = True

    ''' <summary>
    ''' Lines have no stacking order; the model clears this on a selection list as it does
    ''' Shapes.Sorted, and nothing reads it.
    ''' </summary>
    Friend Sorted As Boolean = True

#Region "Lines Collection Events"

    ''' <summary>
    ''' Raised by Clear after the table is emptied; no LineRemoved fires for the lines dropped that
    ''' way.
    ''' </summary>
    Public Event Cleared()

    ''' <summary>
    ''' Apart from LineAdded and LineRemoved, these events are re-raised from member lines by the
    ''' Line_ handlers that AddHandlers attaches, with the line's sender passed through unchanged.
    ''' </summary>
    Public Event PivotDockChanged(ByVal sender As Object)
    Public Event PivotLocationChanged(ByVal sender As Object)
    Public Event LineInvalid(ByVal sender As Object, ByVal Rectangle As System.Drawing.Rectangle)
    Public Event LineAdded(ByVal sender As Object)
    Public Event LineSelectedChanged(ByVal sender As Object)
    Public Event LineRemoved(ByVal sender As Object)
    Public Event PivotAdded(ByVal sender As Object)
    Public Event AnnotationInvalid(ByVal sender As Object)
    Public Event PivotInvalid(ByVal sender As Object)
    Public Event PivotAnchorChanged(ByVal sender As Object)
    Public Event AnnotationSelectedChanged(ByVal sender As Object)
    Public Event AnnotationTextChanged(ByVal sender As Object)

#End Region

#Region "Lines - Add and Remove Overrides"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Rebuilds lines from XML in the form GetString writes, resolving shape references against
    ''' Shapes and then reconnecting shared pivots.
    ''' </summary>
    Public Sub New(ByVal XML As String, ByVal Shapes As Shapes)
        Deserialize(XML, Shapes)
    End Sub

    ''' <summary>
    ''' Counterpart of GetObjectData: reads the XML stored under "Data", but resolves shape
    ''' references against a newly created Shapes collection, not one supplied by the caller.
    ''' </summary>
    <Description("Create a new lines collection by deserialising it directly.")> Public Sub New(ByVal si As System.Runtime.Serialization.SerializationInfo, ByVal sc As System.Runtime.Serialization.StreamingContext)
        Deserialize(si.GetString("Data"), New Shapes)
    End Sub


    ''' <summary>
    ''' Linear scan comparing by reference (Is), so an equal but distinct object is not matched;
    ''' returns the first matching key, or Nothing when no entry holds Value.
    ''' </summary>
    <Description("Returns the key associated with a value in this collection.")> Public Function KeyFromValue(ByVal Value As Object) As Object
        Dim de As IDictionaryEnumerator = Me.GetEnumerator

        While de.MoveNext
            If de.Value Is Value Then Return de.Key
        End While

    End Function

    ''' <summary>
    ''' Hashtable yields Nothing for an absent key, so this returns Nothing rather than throwing.
    ''' </summary>
    <Description("Returns a line corresponding to the specified key.")> Default Public Overloads ReadOnly Property Item(ByVal key As Object) As Line
        Get
            Return CType(MyBase.Item(key), Line)
        End Get
    End Property

    ''' <summary>
    ''' Every Add overload keeps this order: the base Add runs first, so a duplicate or Nothing key
    ''' throws before handlers are attached or the key is stamped; LineAdded fires last, once the
    ''' line is in the table and knows its key.
    ''' </summary>
    <Description("Adds a new line with the specified key.")> Public Overloads Function Add(ByVal key As Object, ByVal StartLocation As Point, ByVal EndLocation As Point) As Line
        If Not KeepReferences Then Throw New Exception("This collection is not modifiable.")
        Dim l As New Line(StartLocation, EndLocation)
        MyBase.Add(key, l)
        AddHandlers(l)
        l.m_key = key
        OnLineAdded(l)
        Return l
    End Function

    <Description("Adds a new line with the specified key.")> Public Overloads Function Add(ByVal key As Object, ByVal StartShape As Shape, ByVal EndShape As Shape) As Line
        If Not KeepReferences Then Throw New Exception("This collection is not modifiable.")
        Dim l As New Line(StartShape, EndShape)
        MyBase.Add(key, l)
        AddHandlers(l)
        l.m_key = key
        OnLineAdded(l)
        Return l
    End Function

    <Description("Adds a new line with the specified key.")> Public Overloads Function Add(ByVal key As Object, ByVal StartShape As Shape, ByVal EndLocation As Point) As Line
        If Not KeepReferences Then Throw New Exception("This collection is not modifiable.")
        Dim l As New Line(StartShape, EndLocation)
        MyBase.Add(key, l)
        AddHandlers(l)
        l.m_key = key
        OnLineAdded(l)
        Return l
    End Function

    <Description("Adds a new line with the specified key.")> Public Overloads Function Add(ByVal key As Object, ByVal StartShape As Shape, ByVal EndShape As Shape, ByVal StartDock As Pivot.DockEnum, ByVal EndDock As Pivot.DockEnum) As Line
        If Not KeepReferences Then Throw New Exception("This collection is not modifiable.")
        Dim l As New Line(StartShape, EndShape, StartDock, EndDock)
        MyBase.Add(key, l)
        AddHandlers(l)
        l.m_key = key
        OnLineAdded(l)
        Return l
    End Function

    <Description("Adds a new line with the specified key.")> Public Overloads Function Add(ByVal key As Object, ByVal StartShape As Shape, ByVal EndShape As Shape, ByVal Prototype As Line) As Line
        If Not KeepReferences Then Throw New Exception("This collection is not modifiable.")
        Dim l As New Line(StartShape, EndShape, Prototype)
        MyBase.Add(key, l)
        AddHandlers(l)
        l.m_key = key
        OnLineAdded(l)
        Return l
    End Function

    <Description("Adds a new line with the specified key.")> Public Overloads Function Add(ByVal key As Object, ByVal StartShape As Shape, ByVal EndShape As Shape, ByVal StartDock As Pivot.DockEnum, ByVal EndDock As Pivot.DockEnum, ByVal Prototype As Line) As Line
        If Not KeepReferences Then Throw New Exception("This collection is not modifiable.")
        Dim l As New Line(StartShape, EndShape, StartDock, EndDock, Prototype)
        MyBase.Add(key, l)
        AddHandlers(l)
        l.m_key = key
        OnLineAdded(l)
        Return l
    End Function

    ''' <summary>
    ''' Reuses the caller's line: its key is overwritten and another set of handlers is attached, so
    ''' a line held by two collections bubbles its events through both.
    ''' </summary>
    <Description("Adds an existing line with the specified key.")> Public Overloads Function Add(ByVal key As Object, ByVal Line As Line) As Line
        If Not KeepReferences Then Throw New Exception("This collection is not modifiable.")

        MyBase.Add(key, Line)
        AddHandlers(Line)
        Line.m_key = key
        OnLineAdded(Line)
        Return Line
    End Function

    ''' <summary>
    ''' LineRemoved fires before the base removal, so handlers can still find the line in the table;
    ''' with an unknown key the event fires with Nothing and the base Remove does nothing.
    ''' </summary>
    <Description("Removes an existing line with the specified key.")> Public Overrides Sub Remove(ByVal key As Object)
        If Not KeepReferences Then Throw New Exception("This collection is not modifiable.")

        Dim Line As Line = Me.Item(key)
        OnLineRemoved(Line)
        MyBase.Remove(key)
    End Sub

    ''' <summary>
    ''' Skips the KeepReferences check and the per-line LineRemoved event; only Cleared is raised.
    ''' </summary>
    <Description("Removes all shapes from the collection.")> Public Overrides Sub Clear()
        MyBase.Clear()
        OnCleared()
    End Sub

#End Region

#Region "Serialisation and Deserialisation"

    ''' <summary>
    ''' Overridable hook over GetNewKey, which picks the lineN number.
    ''' </summary>
    <Description("Creates a new key for this collection.")> Public Overridable Function CreateKey() As Object
        Return GetNewKey()
    End Function

    <Description("Returns this collection as an XML string.")> Public Overridable Function Serialize() As String
        Return GetString()
    End Function

    ''' <summary>
    ''' Runs only the pivot-reconnection pass over lines already in this collection, so every Line
    ''' element in XML needs a key present here.
    ''' </summary>
    <Description("Reconnects pivots that are owned by other lines.")> Public Overridable Sub Reconnect(ByVal XML As String, ByVal Shapes As Shapes)
        ReconnectPivots(XML, Shapes)
    End Sub

#End Region

#Region "Event Invocators"
    <Description("Raises the line Add event.")> Protected Overridable Sub OnLineAdded(ByVal sender As Object)
        RaiseEvent LineAdded(sender)
    End Sub

    <Description("Raises the LineRemoved event.")> Protected Overridable Sub OnLineRemoved(ByVal sender As Object)
        RaiseEvent LineRemoved(sender)
    End Sub


    <Description("Raises the line Invalid event.")> Protected Overridable Sub OnLineInvalid(ByVal sender As Object, ByVal Rectangle As System.Drawing.Rectangle)
        RaiseEvent LineInvalid(sender, Rectangle)
    End Sub

    <Description("Raises the line SelectedChanged event.")> Protected Overridable Sub OnLineSelectedChanged(ByVal sender As Object)
        RaiseEvent LineSelectedChanged(sender)
    End Sub

    <Description("Causes the PivotDockChanged event to be raised.")> Protected Overridable Sub OnPivotDockChanged(ByVal sender As Object)
        RaiseEvent PivotDockChanged(sender)
    End Sub

    <Description("Causes the PivotAnchorChanged event to be raised.")> Protected Overridable Sub OnPivotAnchorChanged(ByVal sender As Object)
        RaiseEvent PivotAnchorChanged(sender)
    End Sub

    <Description("Causes the PivotLocationChanged event to be raised.")> Protected Overridable Sub OnPivotLocationChanged(ByVal sender As Object)
        RaiseEvent PivotLocationChanged(sender)
    End Sub

    <Description("Causes the PivotInvalid event to be raised.")> Protected Overridable Sub OnPivotInvalid(ByVal sender As Object)
        RaiseEvent PivotInvalid(sender)
    End Sub

    <Description("Causes the PivotAdded event to be raised.")> Protected Overridable Sub OnPivotAdded(ByVal sender As Object)
        RaiseEvent PivotAdded(sender)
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

    <Description("Raises the Cleared event.")> Protected Overridable Sub OnCleared()
        RaiseEvent Cleared()
    End Sub

    Private Sub Line_LineInvalid(ByVal sender As Object, ByVal Rectangle As System.Drawing.Rectangle)
        'Bubble the LineInvalid event to manage it centrally
        OnLineInvalid(sender, Rectangle)
    End Sub

    Private Sub Line_SelectedChanged(ByVal sender As Object)
        'Bubble the SelectedChanged event to manage it centrally
        OnLineSelectedChanged(sender)
    End Sub

    Private Sub Line_PivotAdded(ByVal sender As Object)
        'Bubble the PivotAdded event to manage it centrally
        OnPivotAdded(sender)
    End Sub

    Private Sub Line_PivotAnchorChanged(ByVal sender As Object)
        'Bubble the PivotAnchorChanged event to manage it centrally
        OnPivotAnchorChanged(sender)
    End Sub

    Private Sub Line_PivotDockChanged(ByVal sender As Object)
        'Bubble the PivotDockChanged event to manage it centrally
        OnPivotDockChanged(sender)
    End Sub

    Private Sub Line_PivotInvalid(ByVal sender As Object)
        'Bubble the PivotInvalid event to manage it centrally
        OnPivotInvalid(sender)
    End Sub

    Private Sub Line_PivotLocationChanged(ByVal sender As Object)
        'Bubble the PivotLocationChanged event to manage it centrally
        OnPivotLocationChanged(sender)
    End Sub

    Private Sub Line_AnnotationSelectedChanged(ByVal sender As Object)
        'Bubble the AnnotationSelectedChanged event to manage it centrally
        OnAnnotationSelectedChanged(sender)
    End Sub

    Private Sub Line_AnnotationTextChanged(ByVal sender As Object)
        'Bubble the AnnotationTextChanged event to manage it centrally
        OnAnnotationTextChanged(sender)
    End Sub

    Private Sub Line_AnnotationInvalid(ByVal sender As Object)
        'Bubble the AnnotationInvalid event to manage it centrally
        OnAnnotationInvalid(sender)
    End Sub

#End Region

#Region "ISerializable Interface"

    ''' <summary>
    ''' Stores the same XML that Serialize returns under "Data", which the serialization constructor
    ''' reads back.
    ''' </summary>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        info.AddValue("Data", GetString)
    End Sub

#End Region

#Region "ICloneable Interface"
    'Create a new lines collection containing all the items in the current collection
    Public Overrides Function Clone() As Object
        'Create a new collection that references the original objects
        Dim Lines As New Lines
        Dim de As DictionaryEntry

        'Add all the same line objects to this collection
        Dim denum As IDictionaryEnumerator = Me.GetEnumerator
        While denum.MoveNext
            de = denum.Current
            Dim Line As Line = de.Value
            ' Add attaches the clone's handlers to each shared line and restamps its key with
            ' Line.Key, so the original lines report to both collections; the clone's LineAdded
            ' fires before anything can subscribe to it.
            Lines.Add(Line.Key, Line)
        End While

        Return Lines
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Each line writes its own fragment given its table key; the fragments are concatenated and
    ''' parsed as the inner XML of one Lines root, so a malformed fragment makes the InnerXml
    ''' assignment throw. Fragment order follows Hashtable enumeration, which has no defined order.
    ''' </summary>
    Private Function GetString() As String

        'Create a new document and element to load the lines string into
        Dim Builder As New System.Text.StringBuilder
        Dim Document As New XmlDocument
        Dim Content As XmlElement
        Dim de As DictionaryEntry

        Content = Document.CreateElement("Lines")

        Dim denum As IDictionaryEnumerator = Me.GetEnumerator
        While denum.MoveNext
            de = denum.Current
            Dim Line As Line = de.Value
            Builder.Append(Line.Serialize(de.Key))
        End While

        'Append the lines to the XML
        Content.InnerXml = Builder.ToString
        Document.AppendChild(Content)

        Return Document.OuterXml

    End Function

    ''' <summary>
    ''' The XML is parsed here and parsed again by ReconnectPivots; LoadXml throws on malformed
    ''' input before any line is added.
    ''' </summary>
    Private Sub Deserialize(ByVal XML As String, ByVal Shapes As Shapes)

        'Load the lines XML
        Dim Doc As New XmlDocument
        Doc.LoadXml(XML)

        'Deserialise each line and add the line object
        Dim SubDocument As XmlNode = Doc.SelectSingleNode("//Lines")
        ' //Lines matches the first Lines element anywhere in the document; when there is none, no
        ' lines are added but ReconnectPivots still runs.
        If Not SubDocument Is Nothing Then
            For Each Element As XmlNode In SubDocument.ChildNodes
                ' Each line is stored under the key its own markup carries, not under a newly
                ' generated one.
                Dim Line As New Line(Element.OuterXml, Shapes)
                Add(Line.Key, Line)
            Next
        End If

        'Reconnect any pivots
        ReconnectPivots(XML, Shapes)

    End Sub

    ''' <summary>
    ''' For each Line element, walks its Pivots children in document order, relying on that order
    ''' matching the order of the owner line's Pivots list.
    ''' </summary>
    Private Function ReconnectPivots(ByVal XML As String, ByVal Shapes As Shapes) As String

        'Load the lines XML
        Dim Doc As New XmlDocument
        Doc.LoadXml(XML)

        'Reconnect the pivots of each line
        Dim SubDocument As XmlNode = Doc.SelectSingleNode("//Lines")

        If Not SubDocument Is Nothing Then
            ' The //Line path is absolute, so it matches Line elements anywhere in the document,
            ' not only under SubDocument.
            For Each LineElement As XmlNode In SubDocument.SelectNodes("//Line")

                'Connect any shape pivots
                Dim Key As XmlAttribute = LineElement.Attributes.GetNamedItem("key")
                ' The line whose pivots are rebuilt is looked up by its own key attribute;
                ' OwnerKey is then reused for each pivot's owner.
                Dim OwnerKey As String = CType(LineElement.Attributes.GetNamedItem("key"), XmlAttribute).Value
                Dim Owner As Line = Me(OwnerKey)
                ' Docking stays suspended while pivots are swapped and is resumed after the last
                ' pivot node.
                Owner.SuspendDock()

                Dim PivotNodes As XmlNode = LineElement.SelectSingleNode("./Pivots")
                Dim Index As Integer = 0

                For Each PivotNode As XmlNode In PivotNodes.ChildNodes

                    ' Only pivots with an owner attribute are shared; an owner not in the table,
                    ' or no pivot at the saved location, leaves the deserialised pivot in place.
                    If Not CType(PivotNode.Attributes.GetNamedItem("owner"), XmlAttribute) Is Nothing Then
                        'Find the owner
                        OwnerKey = CType(PivotNode.Attributes.GetNamedItem("owner"), XmlAttribute).Value
                        If ContainsKey(OwnerKey) Then
                            Dim Line As Line = Me(OwnerKey)
                            ' The shared pivot is found on its owning line by the saved X and Y
                            ' coordinates; CInt throws if either attribute is not numeric.
                            Dim LocationNode As XmlNode = PivotNode.SelectSingleNode("./Location")

                            'Find the pivot
                            Dim Pivot As Pivot = Line.PivotFromLocation(CInt(LocationNode.Attributes.GetNamedItem("X").Value), CInt(LocationNode.Attributes.GetNamedItem("Y").Value))
                            If Not Pivot Is Nothing Then
                                'Reconnect it - remember that the redirection pivot has already been added
                                Pivot.Owner = Line
                                ' AddPivot inserts the shared pivot at Index and RemoveAt drops
                                ' the placeholder that slid to Index + 1. With pivots [p0, p1, p2]
                                ' and a match at Index 1, the list becomes [p0, shared, p1, p2]
                                ' and then [p0, shared, p2].
                                Owner.AddPivot(Index, Pivot)
                                Owner.Pivots.RemoveAt(Index + 1)
                                Owner.Update()
                            End If
                        End If
                    End If
                    ' Advanced for every node, owned or not, so Index keeps matching the pivot's
                    ' position in Owner.Pivots.
                    Index += 1
                Next
                Owner.ResumeDock()
            Next
        End If

    End Function

    ''' <summary>
    ''' Subscribes the collection to ten of the line's events; it runs on every add, so a line added
    ''' under two keys has its handlers attached twice and each event is bubbled twice.
    ''' </summary>
    Private Sub AddHandlers(ByVal Line As Line)
        AddHandler Line.LineInvalid, AddressOf Line_LineInvalid
        AddHandler Line.SelectedChanged, AddressOf Line_SelectedChanged
        AddHandler Line.PivotAnchorChanged, AddressOf Line_PivotAnchorChanged
        AddHandler Line.PivotDockChanged, AddressOf Line_PivotDockChanged
        AddHandler Line.PivotInvalid, AddressOf Line_PivotInvalid
        AddHandler Line.PivotLocationChanged, AddressOf Line_PivotLocationChanged
        AddHandler Line.PivotAdded, AddressOf Line_PivotAdded

        'Add annotation handlers
        AddHandler Line.AnnotationInvalid, AddressOf Line_AnnotationInvalid
        AddHandler Line.AnnotationSelectedChanged, AddressOf Line_AnnotationSelectedChanged
        AddHandler Line.AnnotationTextChanged, AddressOf Line_AnnotationTextChanged
    End Sub

    ''' <summary>
    ''' Searches downward from Count for the highest lineN with N no greater than Count, then counts
    ''' upward to the first unused lineN. With keys line1, line2 and line5 (Count 3): line3 is
    ''' absent and line2 present, so i is 2; line2 is taken and line3 free, giving "line3". Keys not
    ''' of the lineN form are never matched.
    ''' </summary>
    Private Function GetNewKey() As Object
        Dim i As Integer

        For i = Me.Count To 1 Step -1
            If ContainsKey("line" & i.ToString) Then Exit For
        Next

        ' The loop ran out with i at 0: none of line1 to lineCount exist, so line1 is free,
        ' including when the table is empty.
        If i <= 0 Then
            Return "line1"
        End If

        ' Steps past any run of taken numbers, so the returned key is never already in the table.
        Do Until Not ContainsKey("line" & i.ToString)
            i += 1
        Loop

        Return "line" & i.ToString
    End Function

#End Region

End Class
