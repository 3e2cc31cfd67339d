' Holds a text label: its text, layout rectangle, font, colors, border and rotation, and a caret
' for editing the text in place. Setters that change appearance raise AnnotationInvalid so a host
' can redraw. Text edits raise TextChanged. Keystrokes arrive through the Send methods, whose
' private helpers splice _Text around _Caret. Mapping a point to the caret and moving it up or
' down rely on CharacterRectangles holding each character's rendered bounds, indexed like the
' text. The whole state round-trips through one XML element, which Clone, ISerializable and the
' string constructor all use.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports System.Xml

Public Class Annotation
    Implements ISerializable, ICloneable

    Public Event TextChanged(ByVal sender As Object)
    Public Event SelectedChanged(ByVal sender As Object)
    Public Event AnnotationInvalid(ByVal sender As Object)

    Friend _InternalRectangle As RectangleF
    Friend _InternalLocation As PointF
    ''' <summary>
    ''' Filled from the key attribute on deserialization. ToString and GetObjectData call ToString
    ''' on it, so both expect it to be set.
    ''' </summary>
    Friend _Key As Object
    Friend _Parent As Object
    Private _TextRectangle As RectangleF
    Private _Location As PointF
    Private _Text As String
    Private _StringFormat As StringFormat
    Private _Font As Font
    Private _ForeColor As Color
    Private _BackColor As Color
    Private _BorderStyle As DashStyle
    Private _TextRenderingHint As System.Drawing.Text.TextRenderingHint
    Private _TextRenderingContrast As Integer
    ''' <summary>
    ''' One rectangle per character, at the same index as the caret position before that character.
    ''' </summary>
    Private _CharacterRectangles As RectangleF()
    Private _AllowEdit As Boolean
    Private _Selected As Boolean
    Private _ShowBorder As Boolean
    Private _ShowBackcolor As Boolean
    Private _Visible As Boolean
    Private _AutoScale As AutoScaleEnum
    ''' <summary>
    ''' Count of characters before the insertion point, from 0 to Len(_Text). _Text starts as
    ''' Nothing, for which Len returns 0.
    ''' </summary>
    Private _Caret As Integer
    Private _Hyperlink As String
    Private _Rotation As Single

    ''' <summary>
    ''' Width and Height are separate bits, so Both (3) equals Width Or Height (1 Or 2).
    ''' </summary>
    Public Enum AutoScaleEnum
        None = 0
        Width = 1
        Height = 2
        Both = 3
    End Enum

#Region " Constructors "

    ''' <summary>
    ''' An annotation in the default control font.
    ''' </summary>
    Public Sub New()
        Me.New(Control.DefaultFont)
    End Sub

    ''' <summary>
    ''' A visible annotation in the given font, black text and a default StringFormat.
    ''' </summary>
    Public Sub New(ByVal Font As Font)
        _Font = Font
        _StringFormat = New StringFormat
        _ForeColor = Color.Black
        _Visible = True
    End Sub

    ''' <summary>
    ''' Copies only style and layout from the prototype, not its text, key, hyperlink or selection.
    ''' A Nothing prototype leaves the defaults.
    ''' </summary>
    Public Sub New(ByVal Prototype As Annotation)
        Me.New()
        FromPrototype(Prototype)
    End Sub

    ''' <summary>
    ''' The defaults are set first, so any value Deserialize skips after an error keeps its default.
    ''' </summary>
    Public Sub New(ByVal Xml As String)
        Me.New()
        Deserialize(Xml)
    End Sub

    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Reads the XML string that GetObjectData stored under "Data".
        Me.New(info.GetString("Data"))
    End Sub

#End Region

#Region " Properties "

    <Description("Returns the parent shape or pivot object for this pivot, if any.")> _
    Public ReadOnly Property Parent() As Object
        Get
            Return _Parent
        End Get
    End Property

    <Description("Returns the key for this object when contained in a collection.")> _
    Public ReadOnly Property Key() As Object
        Get
            Return _Key
        End Get
    End Property

    <Description("Indicates whether the Annotation is visible and rendered during drawing operations.")> _
    Public Overridable Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            ' The event fires only on an actual change. Setters such as BorderStyle and BackColor
            ' raise it on every assignment.
            If _Visible <> value Then
                _Visible = value
                OnAnnotationInvalid()
            End If
        End Set
    End Property

    <Description("Determines whether an Annotation is scaled when contained in a shaped that changes size.")> _
    Public Property AutoScale() As AutoScaleEnum
        Get
            Return _AutoScale
        End Get
        Set(ByVal value As AutoScaleEnum)
            _AutoScale = value
        End Set
    End Property

    <Description("Sets or retrieves the line style used to draw the annotation's border.")> _
    Public Overridable Property BorderStyle() As DashStyle
        Get
            Return _BorderStyle
        End Get
        Set(ByVal value As DashStyle)
            _BorderStyle = value
            OnAnnotationInvalid()
        End Set
    End Property

    <Description("Sets or retrieves the color used to draw the annotation text.")> _
    Public Overridable Property BackColor() As Color
        Get
            Return _BackColor
        End Get
        Set(ByVal value As Color)
            _BackColor = value
            OnAnnotationInvalid()
        End Set
    End Property

    <Description("Sets or retrieves the color used to draw the annotation text.")> _
    Public Overridable Property ForeColor() As Color
        Get
            Return _ForeColor
        End Get
        Set(ByVal value As Color)
            _ForeColor = value
            OnAnnotationInvalid()
        End Set
    End Property

    <Description("Sets or retrieves the text rendered within the text rectangle.")> _
    Public Overridable Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            ' In Visual Basic, Nothing compares equal to "". Assigning "" to a new annotation
            ' therefore raises no TextChanged.
            If value <> _Text Then
                _Text = value
                OnTextChanged()
            End If
        End Set
    End Property

    <Description("The rectangle which bounds the area used to render text.")> _
    Public Overridable Property TextRectangle() As RectangleF
        Get
            Return _TextRectangle
        End Get
        Set(ByVal value As RectangleF)
            If Not _TextRectangle.Equals(value) Then
                _TextRectangle = value
                ' Keeps _Location equal to the rectangle's top-left corner.
                _Location = New PointF(value.X, value.Y)
                OnAnnotationInvalid()
            End If
        End Set
    End Property

    <Description("Sets or gets the relative location of the text.")> _
    Public Property Location() As PointF
        Get
            Return _Location
        End Get
        Set(ByVal value As PointF)
            If Not _Location.Equals(value) Then
                _Location = value
                ' Moves the rectangle and keeps its size. For example, (10, 20, 100, 30) moved to
                ' (5, 5) becomes (5, 5, 100, 30).
                _TextRectangle = New RectangleF(value, _TextRectangle.Size)
                OnAnnotationInvalid()
            End If
        End Set
    End Property

    <Description("Specifys the rotation of the annotation in degrees.")> _
    Public Overridable Property Rotation() As Single
        Get
            Return _Rotation
        End Get
        Set(ByVal value As Single)
            _Rotation = value
            ' Editing is cleared on every assignment, even to 0. To make text editable again, set
            ' Rotation to 0 first and then AllowEdit to True.
            _AllowEdit = False
            OnAnnotationInvalid()
        End Set
    End Property

    <Description("Encapsulates text layout information for this annotation.")> _
    Public Property StringFormat() As StringFormat
        Get
            Return _StringFormat
        End Get
        Set(ByVal value As StringFormat)
            _StringFormat = value
            OnAnnotationInvalid()
        End Set
    End Property

    <Description("Determines the quality at which this annotation is rendered.")> _
    Public Overridable Property TextRenderingHint() As System.Drawing.Text.TextRenderingHint
        Get
            Return _TextRenderingHint
        End Get
        Set(ByVal value As System.Drawing.Text.TextRenderingHint)
            _TextRenderingHint = value
        End Set
    End Property

    <Description("Determines the quality at which this annotation is rendered.")> _
    Public Overridable Property TextRenderingContrast() As Integer
        Get
            Return _TextRenderingContrast
        End Get
        Set(ByVal value As Integer)
            ' Values outside 0 to 12 are ignored without an error, and the old value stays.
            If value >= 0 And value <= 12 Then
                _TextRenderingContrast = value
            End If
        End Set
    End Property

    <Description("Defines the font face, size, and style attributes for this annotation.")> _
    Public Overridable Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal value As Font)
            _Font = value
            OnAnnotationInvalid()
        End Set
    End Property

    <Description("Determines whether this annotation is editable in a model.")> _
    Public Overridable Property AllowEdit() As Boolean
        Get
            Return _AllowEdit
        End Get
        Set(ByVal value As Boolean)
            ' Turning editing on is refused while the rotation is nonzero. Turning it off always
            ' succeeds.
            If value And Not (Rotation = 0) Then Exit Property
            _AllowEdit = value
        End Set
    End Property

    <Description("Determines whether the annotation is rendered with a border.")> _
    Public Overridable Property ShowBorder() As Boolean
        Get
            Return _ShowBorder
        End Get
        Set(ByVal value As Boolean)
            If value <> _ShowBorder Then
                _ShowBorder = value
                OnAnnotationInvalid()
            End If
        End Set
    End Property

    <Description("Determines whether the annotation is rendered with a background color.")> _
    Public Overridable Property ShowBackcolor() As Boolean
        Get
            Return _ShowBackcolor
        End Get
        Set(ByVal value As Boolean)
            If value <> _ShowBackcolor Then
                _ShowBackcolor = value
                OnAnnotationInvalid()
            End If
        End Set
    End Property

    <Description("Determines whether this annotation is selected.")> _
    Public Overridable Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal value As Boolean)
            If _Selected <> value Then
                _Selected = value
                If Not _Selected Then
                    ' On deselection, the array becomes a single empty rectangle (upper bound 0),
                    ' not an empty array, and the caret returns to the start.
                    _CharacterRectangles = New RectangleF(0) {}
                    _Caret = 0
                End If
                OnSelectedChanged()
            End If
        End Set
    End Property

    <Description("Gets or sets the position of the caret in the text.")> _
    Public Overridable Property Caret() As Integer
        Get
            Return _Caret
        End Get
        Set(ByVal value As Integer)
            ' Positions outside 0 to Len(_Text) are ignored. On a new annotation with no text,
            ' only 0 is accepted.
            If value >= 0 And value <= Len(_Text) Then
                _Caret = value
            End If
        End Set
    End Property

    <Description("Gets or sets the rectangle array holding each character's rendered rectangle.")> _
    Public Property CharacterRectangles() As RectangleF()
        Get
            Return _CharacterRectangles
        End Get
        Set(ByVal value As RectangleF())
            _CharacterRectangles = value
        End Set
    End Property

    <Description("Gets or sets the hyperlink for this annotation when used in an SVG model.")> _
    Public Overridable Property Hyperlink() As String
        Get
            Return _Hyperlink
        End Get
        Set(ByVal value As String)
            _Hyperlink = value
        End Set
    End Property

#End Region

#Region " Public Methods "

    <Description("Returns a string that represents the current object.")> _
    Public Overrides Function ToString() As String
        Return _Key.ToString()
    End Function

    <Description("Rotates the annotation by a specified angle.")> _
    Public Overridable Sub Rotate(ByVal Angle As Single)
        ' The angle accumulates. For example, 30 followed by Rotate(-30) gives 0, but AllowEdit is
        ' not turned back on; it is only cleared while the result is nonzero.
        _Rotation += Angle
        If _Rotation <> 0 Then
            _AllowEdit = False
        End If
        OnAnnotationInvalid()
    End Sub

    <Description("Sets the position of the caret in the string from a set of co-ordinates.")> _
    Public Overridable Sub SetCaret(ByVal x As Integer, ByVal y As Integer)
        ' The caret becomes the index of the character rectangle containing the point, or an end
        ' of the text when no rectangle contains it.
        SetCaretFromPoint(x, y)
    End Sub

    <Description("Sets the position of the caret in the string from a set of co-ordinates.")> _
    Public Overridable Sub SetCaret(ByVal Location As Point)
        SetCaretFromPoint(Location.X, Location.Y)
    End Sub

    <Description("Sends a character to the current caret position in the annotation text.")> _
    Public Overridable Sub SendCharacter(ByVal Value As Char)
        ' The helper writes _Text directly, bypassing the Text setter, so the event is raised here
        ' instead.
        InsertCharacter(Value)
        OnTextChanged()
    End Sub

    <Description("Sends a delete character to the current caret position in the annotation text.")> _
    Public Overridable Sub SendDelete()
        DeleteCharacter()
        OnTextChanged()
    End Sub

    <Description("Sends a backspace character to the current caret position in the annotation text.")> _
    Public Overridable Sub SendBackSpace()
        BackspaceCharacter()
        OnTextChanged()
    End Sub

    <Description("Sends an arrow character to the annotation.")> _
    Public Overridable Sub SendArrow(ByVal Key As Keys)
        ' Only Left, Right, Up and Down move the caret; any other key is ignored.
        MoveCaret(Key)
    End Sub

    <Description("Sends an end keystroke to the annotation.")> _
    Public Overridable Sub SendEnd()
        MoveCaretEnd()
    End Sub

    <Description("Sends a home keystroke to the annotation.")> _
    Public Overridable Sub SendHome()
        MoveCaretHome()
    End Sub

    <Description("Serializes the annotation as xml.")> _
    Public Overridable Function Serialize() As String
        ' The key is passed as empty, so no key attribute is written.
        Return SerializeAnnotation("")
    End Function

    <Description("Serializes the annotation as xml.")> _
    Public Overridable Function Serialize(ByVal Key As Object) As String
        Return SerializeAnnotation(Key.ToString())
    End Function

    Public Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        ' The whole XML form is stored as one string, which the serialization constructor reads
        ' back.
        info.AddValue("Data", SerializeAnnotation(_Key.ToString()))
    End Sub

    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        ' The clone is rebuilt from XML written without a key, so it has no Key and no Parent. It
        ' also gets its own Font and StringFormat objects.
        Return New Annotation(SerializeAnnotation(""))
    End Function

#End Region

#Region " Protected Methods "

    <Description("Raises the SelectedChanged event.")> _
    Protected Overridable Sub OnSelectedChanged()
        RaiseEvent SelectedChanged(Me)
    End Sub

    <Description("Raises the TextChanged event.")> _
    Protected Overridable Sub OnTextChanged()
        RaiseEvent TextChanged(Me)
    End Sub

    <Description("Raises the AnnotationInvalid event.")> _
    Protected Overridable Sub OnAnnotationInvalid()
        RaiseEvent AnnotationInvalid(Me)
    End Sub

    Protected Overridable Sub FromPrototype(ByVal Prototype As Annotation)
        ' This is used by the prototype constructor after the defaults are in place.
        If Prototype Is Nothing Then Exit Sub

        With Prototype
            ' Font and StringFormat are reference types. The copy shares the prototype's objects.
            Font = .Font
            AllowEdit = .AllowEdit
            AutoScale = .AutoScale
            BackColor = .BackColor
            BorderStyle = .BorderStyle
            ForeColor = .ForeColor
            ShowBackcolor = .ShowBackcolor
            ShowBorder = .ShowBorder
            StringFormat = .StringFormat
            TextRenderingHint = .TextRenderingHint
            TextRectangle = .TextRectangle
            Visible = .Visible
            ' Rotation is assigned last, and its setter clears _AllowEdit. The copy therefore ends
            ' with AllowEdit False whatever the prototype had.
            Rotation = .Rotation
        End With
    End Sub

#End Region

#Region " Implementation "

    ''' <summary>
    ''' Writes an Annotation root with TextRectangle, StringFormat and Font child elements and
    ''' returns the root's outer XML. Enums and booleans are written as integers; CInt(True) is -1,
    ''' which CBool reads back as True. Colors are written as signed ARGB integers. Singles go
    ''' through XmlConvert, so the output does not depend on the culture.
    ''' </summary>
    Private Function SerializeAnnotation(ByVal key As String) As String
        Dim element, root As XmlElement
        Dim document As New XmlDocument

        root = document.CreateElement("Annotation")

        If key <> "" Then root.SetAttribute("key", key)
        root.SetAttribute("TextRenderingHint", CInt(_TextRenderingHint).ToString())
        root.SetAttribute("ForeColor", _ForeColor.ToArgb().ToString())
        root.SetAttribute("BackColor", _BackColor.ToArgb().ToString())
        root.SetAttribute("BorderStyle", CInt(_BorderStyle).ToString())
        root.SetAttribute("AutoScale", CInt(_AutoScale).ToString())
        root.SetAttribute("Selected", CInt(_Selected).ToString())
        root.SetAttribute("Visible", CInt(_Visible).ToString())
        root.SetAttribute("ShowBorder", CInt(_ShowBorder).ToString())
        root.SetAttribute("ShowBackcolor", CInt(_ShowBackcolor).ToString())
        root.SetAttribute("AllowEdit", CInt(_AllowEdit).ToString())
        root.SetAttribute("Text", _Text)
        ' Hyperlink and Rotation appear only when set. Deserialize reads each of them only if
        ' present.
        If _Hyperlink <> "" Then root.SetAttribute("Hyperlink", _Hyperlink)
        If _Rotation <> 0 Then root.SetAttribute("Rotation", XmlConvert.ToString(_Rotation))
        document.AppendChild(root)

        element = document.CreateElement("TextRectangle")
        element.SetAttribute("X", XmlConvert.ToString(_TextRectangle.X))
        element.SetAttribute("Y", XmlConvert.ToString(_TextRectangle.Y))
        element.SetAttribute("Width", XmlConvert.ToString(_TextRectangle.Width))
        element.SetAttribute("Height", XmlConvert.ToString(_TextRectangle.Height))
        root.AppendChild(element)

        element = document.CreateElement("StringFormat")
        element.SetAttribute("Alignment", CInt(_StringFormat.Alignment).ToString())
        element.SetAttribute("FormatFlags", CInt(_StringFormat.FormatFlags).ToString())
        element.SetAttribute("LineAlignment", CInt(_StringFormat.LineAlignment).ToString())
        element.SetAttribute("Trimming", CInt(_StringFormat.Trimming).ToString())
        root.AppendChild(element)

        element = document.CreateElement("Font")
        element.SetAttribute("Name", _Font.Name)
        element.SetAttribute("Size", XmlConvert.ToString(_Font.Size))
        element.SetAttribute("Style", CInt(_Font.Style).ToString())
        element.SetAttribute("Units", CInt(_Font.Unit).ToString())
        element.SetAttribute("GdiCharSet", _Font.GdiCharSet.ToString())
        element.SetAttribute("GdiVerticalFont", CInt(_Font.GdiVerticalFont).ToString())
        root.AppendChild(element)

        Return root.OuterXml
    End Function

    Private Sub Deserialize(ByVal xml As String)
        ' Any failing statement is skipped and the next one runs. A missing attribute or element
        ' leaves that value at its default, and parsing carries on.
        On Error Resume Next

        Dim node, root As XmlNode
        Dim document As New XmlDocument

        document.LoadXml(xml)
        ' The XPath // finds the first Annotation element at any depth, so the element may also
        ' sit inside a larger document.
        root = document.SelectSingleNode("//Annotation")

        If root.Attributes.GetNamedItem("key") IsNot Nothing Then _Key = root.Attributes.GetNamedItem("key").Value
        If root.Attributes.GetNamedItem("Hyperlink") IsNot Nothing Then _Hyperlink = root.Attributes.GetNamedItem("Hyperlink").Value
        ' _Rotation is set directly before AllowEdit is assigned below. A stored nonzero rotation
        ' therefore makes the AllowEdit setter refuse True.
        If root.Attributes.GetNamedItem("Rotation") IsNot Nothing Then _Rotation = XmlConvert.ToSingle(root.Attributes.GetNamedItem("Rotation").Value)

        node = root.SelectSingleNode("./Font")
        ' The font is rebuilt from its name, size, style, unit and character set.
        _Font = New Font(node.Attributes.GetNamedItem("Name").InnerText, XmlConvert.ToSingle(node.Attributes.GetNamedItem("Size").InnerText), CType(CInt(node.Attributes.GetNamedItem("Style").Value), FontStyle), CType(CInt(node.Attributes.GetNamedItem("Units").InnerText), GraphicsUnit), CByte(node.Attributes.GetNamedItem("GdiCharSet").InnerText))

        ' A fresh StringFormat is created before reading, so this annotation never shares one with
        ' the source of the XML.
        _StringFormat = New StringFormat
        node = root.SelectSingleNode("./StringFormat")
        _StringFormat.Alignment = CType(CInt(node.Attributes.GetNamedItem("Alignment").Value), StringAlignment)
        _StringFormat.FormatFlags = CType(CInt(node.Attributes.GetNamedItem("FormatFlags").Value), StringFormatFlags)
        _StringFormat.LineAlignment = CType(CInt(node.Attributes.GetNamedItem("LineAlignment").Value), StringAlignment)
        _StringFormat.Trimming = CType(CInt(node.Attributes.GetNamedItem("Trimming").Value), StringTrimming)

        ' These go through the property setters and raise their events. During construction no
        ' handlers are attached yet.
        ForeColor = Color.FromArgb(CInt(root.Attributes.GetNamedItem("ForeColor").InnerText))
        BackColor = Color.FromArgb(CInt(root.Attributes.GetNamedItem("BackColor").InnerText))
        BorderStyle = CType(CInt(root.Attributes.GetNamedItem("BorderStyle").InnerText), DashStyle)
        ' Assigning True leaves the character rectangles and caret untouched; only deselection
        ' resets them.
        Selected = CBool(root.Attributes.GetNamedItem("Selected").InnerText)
        AllowEdit = CBool(root.Attributes.GetNamedItem("AllowEdit").InnerText)
        Visible = CBool(root.Attributes.GetNamedItem("Visible").InnerText)
        Text = root.Attributes.GetNamedItem("Text").InnerText
        TextRenderingHint = CType(CInt(root.Attributes.GetNamedItem("TextRenderingHint").InnerText), System.Drawing.Text.TextRenderingHint)
        AutoScale = CType(CInt(root.Attributes.GetNamedItem("AutoScale").Value), AutoScaleEnum)

        node = root.SelectSingleNode("./TextRectangle")
        ' The TextRectangle setter also updates _Location from X and Y.
        TextRectangle = New RectangleF(XmlConvert.ToSingle(node.Attributes.GetNamedItem("X").Value), XmlConvert.ToSingle(node.Attributes.GetNamedItem("Y").Value), XmlConvert.ToSingle(node.Attributes.GetNamedItem("Width").Value), XmlConvert.ToSingle(node.Attributes.GetNamedItem("Height").Value))

        ' These two attributes are read only when present.
        If root.Attributes.GetNamedItem("ShowBorder") IsNot Nothing Then ShowBorder = CBool(root.Attributes.GetNamedItem("ShowBorder").InnerText)
        If root.Attributes.GetNamedItem("ShowBackcolor") IsNot Nothing Then ShowBackcolor = CBool(root.Attributes.GetNamedItem("ShowBackcolor").InnerText)
    End Sub

    Private Sub SetCaretFromPoint(ByVal x As Integer, ByVal y As Integer)
        On Error GoTo ExitHandler

        ' -1 marks "no character hit" until the scan below finds one.
        _Caret = -1
        Dim index As Integer
        Dim origin As PointF

        If _CharacterRectangles IsNot Nothing Then
            ' Every rectangle is checked. If several contain the point, the highest index wins.
            For index = 0 To _CharacterRectangles.GetUpperBound(0)
                If _CharacterRectangles(index).Contains(CSng(x), CSng(y)) Then
                    _Caret = index
                End If
            Next
        End If

        ' With no hit, a point above the top of the text rectangle goes to 0, and any other point
        ' goes to the last rectangle's index. With five rectangles, a point below the text gives
        ' 4.
        If _Caret = -1 Then
            origin = _TextRectangle.Location
            If y < origin.Y Then
                _Caret = 0
            Else
                _Caret = _CharacterRectangles.GetUpperBound(0)
            End If
        End If

ExitHandler:
    End Sub

    Private Sub InsertCharacter(ByVal value As Char)
        Dim result As String

        ' Example: "abc" with the caret at 1 becomes "a" + "x" + "bc" = "axbc", and the caret
        ' moves to 2. At caret 0 the left part is skipped; at the end the right part is skipped.
        If _Caret > 0 Then result = Left(_Text, _Caret)
        result &= value.ToString()
        If _Caret < Len(_Text) Then result &= Mid(_Text, _Caret + 1)

        _Text = result
        _Caret += 1
    End Sub

    Private Sub DeleteCharacter()
        Dim result As String

        If _Caret > 0 Then result = Left(_Text, _Caret)
        ' This removes the character after the caret, and the caret stays put. Mid is 1-based, so
        ' Caret + 2 skips one character: "abc" at 1 gives "a" + "c" = "ac". At caret 0 it gives
        ' Mid(_Text, 2), which is "bc".
        If _Caret < Len(_Text) Then result &= Mid(_Text, _Caret + 2)

        _Text = result
    End Sub

    Private Sub BackspaceCharacter()
        ' At the start of the text there is nothing before the caret to remove.
        If _Caret = 0 Then Exit Sub

        ' Removes the character before the caret: "abc" at 2 gives "a" + "c" = "ac", and the caret
        ' moves to 1.
        Dim result As String = Left(_Text, _Caret - 1)
        If _Caret < Len(_Text) Then result &= Mid(_Text, _Caret + 1)

        _Text = result
        _Caret -= 1
    End Sub

    Private Sub MoveCaret(ByVal key As Keys)
        Dim index As Integer

        Select Case key
            Case Keys.Left
                If _Caret > 0 Then _Caret -= 1
            Case Keys.Right
                If _Caret < Len(_Text) Then _Caret += 1
            Case Keys.Down
                ' Scans forward for the first character whose rectangle spans the current
                ' character's X at its own Y. That is the first later character in the caret's
                ' column, normally on the next line. Without such a character, the caret stays
                ' where it is.
                For index = _Caret + 1 To Len(_Text) - 1
                    If _CharacterRectangles(index).Contains(_CharacterRectangles(_Caret).X, _CharacterRectangles(index).Y) Then
                        _Caret = index
                        Exit For
                    End If
                Next
            Case Keys.Up
                ' Scans backward the same way for the nearest earlier character in the same
                ' column.
                For index = _Caret - 1 To 0 Step -1
                    If _CharacterRectangles(index).Contains(_CharacterRectangles(_Caret).X, _CharacterRectangles(index).Y) Then
                        _Caret = index
                        Exit For
                    End If
                Next
        End Select
    End Sub

    Private Sub MoveCaretEnd()
        ' Places the caret after the last character.
        _Caret = Len(_Text)
    End Sub

    Private Sub MoveCaretHome()
        _Caret = 0
    End Sub

#End Region

End Class
