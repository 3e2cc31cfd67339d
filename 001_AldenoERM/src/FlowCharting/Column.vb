' Holds the display settings of one table column (size, border, background and gradient colors,
' gradient mode and opacity) together with an Annotation for its title, and raises ColumnInvalid
' when they change. Property setters and the Annotation's own events all feed OnColumnInvalid.
' ApplyOpacity folds the opacity into the alpha of the background and gradient colors, so the
' stored colors already carry it. GetXml and Deserialize turn the column into a Column element
' with a ColumnAnnotation child and back, and both Clone and binary serialization go through that
' XML.
Imports System.Xml
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace FlowCharting

    'Column can be used to group entries in tables
    Public Class Column
        Implements ISerializable
        Implements ICloneable

        ''' <summary>
        ''' Raised with the column itself as sender for visual changes, including changes reported
        ''' by its Annotation.
        ''' </summary>
        Public Event ColumnInvalid(ByVal sender As Object)

        'Member variables for the class
        Private WithEvents mobjAnnotation As New Annotation

        'Constructors and Destructors
        Public Sub New(ByVal Size As Integer)

            MyBase.New()

            Me.mintSize = Size
            ' The title text rectangle spans the column width and is 30 units tall; the annotation
            ' keeps its font family but the size is set to 12.
            Me.mobjAnnotation.TextRectangle = New RectangleF(0, 0, Size, 30)
            Me.mobjAnnotation.Font = New Font(Me.mobjAnnotation.Font.FontFamily, 12)

        End Sub

        Public Sub New(ByVal Prototype As Column)

            MyBase.New()
            ' Copies settings through the property setters; the Annotation is not copied, so the
            ' new column keeps its own default one.
            Me.FromPrototype(Prototype)

        End Sub

        Public Sub New(ByVal XML As String)

            MyBase.New()
            ' Rebuilds the column from XML in the form GetXml writes; errors during parsing are
            ' skipped instead of thrown.
            Me.Deserialize(XML)

        End Sub

        ''' <summary>
        ''' Any text, selection or validity change in the title annotation is passed on as
        ''' ColumnInvalid for this column.
        ''' </summary>
        Private Sub mobjAnnotation_Changed(ByVal sender As Object) Handles mobjAnnotation.TextChanged, mobjAnnotation.SelectedChanged, mobjAnnotation.AnnotationInvalid
            Me.OnColumnInvalid()
        End Sub

        'Properties
        <Description("The color used to render the column lines.")>
        Public Overridable Property BorderColor() As Color
            Get
                Return Me.mclrBorder
            End Get
            Set(ByVal Value As Color)

                ' Only a real change raises ColumnInvalid, so assigning the same color again
                ' causes no event.
                If Not Value.Equals(Me.mclrBorder) Then

                    Me.mclrBorder = Value
                    Me.OnColumnInvalid()

                End If

            End Set
        End Property

        <Description("Sets or retrieves the dash style used to draw the border.")>
        Public Overridable Property BorderStyle() As DashStyle
            Get
                Return Me.menmBorderStyle
            End Get
            Set(ByVal Value As DashStyle)

                If Not Value.Equals(Me.menmBorderStyle) Then
                    Me.menmBorderStyle = Value
                    Me.OnColumnInvalid()
                End If

            End Set
        End Property

        <Description("The color used to draw the shape's background.")>
        Public Overridable Property BackColor() As Color
            Get
                Return Me.mclrBrush
            End Get
            Set(ByVal Value As Color)
                If Not Value.Equals(Me.mclrBrush) Then
                    Me.mclrBrush = Value
                    ' Replaces the alpha of the color just stored with the current opacity, so a
                    ' fully opaque input comes out at the column's transparency.
                    Me.ApplyOpacity()
                    Me.OnColumnInvalid()
                End If
            End Set
        End Property

        <Description("The color used to combine with the background color when drawing the backgound gradient effect.")>
        Public Overridable Property GradientColor() As Color
            Get
                Return Me.mclrGradient
            End Get
            Set(ByVal Value As Color)
                ' There is no equality check here, so every assignment reapplies opacity and
                ' raises ColumnInvalid.
                Me.mclrGradient = Value
                Me.ApplyOpacity()
                Me.OnColumnInvalid()
            End Set
        End Property

        <Description("The mode used when drawing the background gradient effect.")>
        Public Overridable Property GradientMode() As LinearGradientMode
            Get
                Return Me.menmGradientMode
            End Get
            Set(ByVal Value As LinearGradientMode)
                Me.menmGradientMode = Value
                Me.OnColumnInvalid()
            End Set
        End Property

        <Description("Determines whether the gradient color is used to render the column gradient.")>
        Public Overridable Property ShowGradient() As Boolean
            Get
                Return Me.mblnShowGradient
            End Get
            Set(ByVal Value As Boolean)
                If Me.mblnShowGradient <> Value Then
                    Me.mblnShowGradient = Value
                    Me.OnColumnInvalid()
                End If
            End Set
        End Property

        <Description("Determines whether the border is rendered for this column.")>
        Public Overridable Property ShowBorder() As Boolean
            Get
                Return Me.mblnShowBorder
            End Get
            Set(ByVal Value As Boolean)
                If Me.mblnShowBorder <> Value Then
                    Me.mblnShowBorder = Value
                    Me.OnColumnInvalid()
                End If
            End Set
        End Property

        <Description("Gets or sets the annotation object for this column.")>
        Public Property Annotation() As Annotation
            Get
                Return Me.mobjAnnotation
            End Get
            Set(ByVal Value As Annotation)
                ' mobjAnnotation is declared WithEvents, so assigning it moves the TextChanged,
                ' SelectedChanged and AnnotationInvalid handlers from the old annotation to the
                ' new one.
                Me.mobjAnnotation = Value
                Me.OnColumnInvalid()
            End Set
        End Property

        <Description("Gets or sets the size of this column.")>
        Public Overridable Property Size() As Integer
            Get
                Return Me.mintSize
            End Get
            Set(ByVal Value As Integer)
                If Me.mintSize <> Value Then
                    Me.mintSize = Value
                    OnColumnInvalid()
                End If
            End Set
        End Property

        <Description("Defines the percentage opacity for the background of this column.")>
        Public Overridable Property Opacity() As Byte
            Get
                Return Me.mbytOpacity
            End Get
            Set(ByVal Value As Byte)
                ' Opacity is a percentage; ApplyOpacity caps it at 100 before it recomputes the
                ' alpha of both colors.
                If Me.mbytOpacity <> Value Then
                    Me.mbytOpacity = Value
                    Me.ApplyOpacity()
                    Me.OnColumnInvalid()
                End If
            End Set
        End Property

        'Methods
        <Description("Serializes the Column as xml.")>
        Public Overridable Function Serialize() As String
            Return Me.GetXml
        End Function

        <Description("Raises the ColumnInvalid Event.")>
        Protected Overridable Sub OnColumnInvalid()
            RaiseEvent ColumnInvalid(Me)
        End Sub

        'Interface Implementations
        Public Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

            ' Binary serialization stores the whole column as one XML string under the key "Data".
            info.AddValue("Data", Me.GetXml)

        End Sub


        Public Overridable Function Clone() As Object Implements System.ICloneable.Clone

            ' The copy is made by a round trip through XML, so it gets its own Annotation rebuilt
            ' from the serialized form and does not share this one.
            Return New Column(Me.GetXml)

        End Function

        <Description("Sets the properties of this object from a prototype.")>
        Protected Overridable Sub FromPrototype(ByVal Prototype As Column)

            With Me
                ' The colors are assigned before Opacity, and Opacity reapplies the alpha only
                ' when its value differs from the new column's current one.
                .BackColor = Prototype.BackColor
                .BorderColor = Prototype.BorderColor
                .BorderStyle = Prototype.BorderStyle
                .GradientColor = Prototype.GradientColor
                .GradientMode = Prototype.GradientMode
                .Opacity = Prototype.Opacity
                .ShowBorder = Prototype.ShowBorder
                .ShowGradient = Prototype.ShowGradient
                .Size = Prototype.Size
            End With

        End Sub

        'Serialization
        Private Function GetXml() As String

            Dim objXml As New XmlConvert
            Dim objDoc As New XmlDocument
            Dim elmNode As XmlElement
            Dim elmChild As XmlElement

            elmNode = objDoc.CreateElement("Column")
            ' Colors are written as signed ARGB integers, so the alpha set by ApplyOpacity is
            ' saved and Deserialize restores it without recomputing it.
            elmNode.SetAttribute("BorderColor", Me.mclrBorder.ToArgb.ToString)
            elmNode.SetAttribute("BorderStyle", CInt(Me.menmBorderStyle).ToString)
            elmNode.SetAttribute("BackColor", Me.mclrBrush.ToArgb.ToString)
            elmNode.SetAttribute("GradientColor", Me.mclrGradient.ToArgb.ToString)
            elmNode.SetAttribute("GradientMode", CInt(Me.menmGradientMode).ToString)
            elmNode.SetAttribute("Size", Me.mintSize.ToString)
            elmNode.SetAttribute("Opacity", Me.mbytOpacity.ToString)
            ' CInt of a Boolean gives -1 for True and 0 for False; CBool reads "-1" back as True.
            elmNode.SetAttribute("ShowGradient", CInt(Me.mblnShowGradient).ToString)
            elmNode.SetAttribute("ShowBorder", CInt(Me.mblnShowBorder).ToString)
            objDoc.AppendChild(elmNode)

            'Create the annotation element and append it to the xml tree
            elmChild = objDoc.CreateElement("ColumnAnnotation")
            ' The annotation's own XML is parsed into this child element through InnerXml, so it
            ' has to be well-formed.
            elmChild.InnerXml = Me.Annotation.Serialize
            elmNode.AppendChild(elmChild)

            ' No declaration node is created, so the result is the bare Column element, which lets
            ' Columns concatenate several of these strings inside its own root.
            Return objDoc.OuterXml

        End Function

        Private Function Deserialize(ByVal XML As String) As String

            ' A missing attribute or a bad value leaves that field at its default while the
            ' remaining lines still run; if LoadXml fails, every later line fails too and all
            ' fields keep their defaults.
            On Error Resume Next

            Dim objDoc As New XmlDocument
            Dim objXml As New XmlConvert
            Dim elmNode As XmlNode
            Dim elmChild As XmlNode
            Dim attrValue As XmlAttribute

            objDoc.LoadXml(XML)
            ' "//Column" finds the first Column element anywhere in the document.
            elmNode = objDoc.SelectSingleNode("//Column")

            With elmNode

                ' Colors and opacity are written straight into the fields and bypass the setters,
                ' so ApplyOpacity does not run and the saved alpha is kept as it is.
                Me.mclrBorder = Color.FromArgb(CInt(CType(elmNode, XmlElement).GetAttribute("BorderColor")))
                Me.menmBorderStyle = CType(CInt(CType(elmNode, XmlElement).GetAttribute("BorderStyle")), DashStyle)
                Me.mclrBrush = Color.FromArgb(CInt(CType(elmNode, XmlElement).GetAttribute("BackColor")))
                Me.mclrGradient = Color.FromArgb(CInt(CType(elmNode, XmlElement).GetAttribute("GradientColor")))
                Me.menmGradientMode = CType(CInt(CType(elmNode, XmlElement).GetAttribute("GradientMode")), LinearGradientMode)
                Me.mbytOpacity = CByte(CType(elmNode, XmlElement).GetAttribute("Opacity"))
                ' These two go through the property setters, which raise ColumnInvalid when the
                ' value changes.
                Me.ShowGradient = CBool(CType(elmNode, XmlElement).GetAttribute("ShowGradient"))
                Me.ShowBorder = CBool(CType(elmNode, XmlElement).GetAttribute("ShowBorder"))
                attrValue = CType(elmNode, XmlElement).GetAttributeNode("Size")
                ' Size is optional; when the attribute is absent, a column built from XML keeps a
                ' size of 0.
                If Not attrValue Is Nothing Then Me.Size = CInt(attrValue.Value)

                ' The "//" path searches from the document root, not only under this element, and
                ' returns the first ColumnAnnotation it finds.
                elmChild = elmNode.SelectSingleNode("//ColumnAnnotation")

                If Not elmChild Is Nothing Then
                    ' The annotation is replaced only when the child exists; otherwise the default
                    ' created with the field stays.
                    Me.Annotation = New Annotation(elmChild.InnerXml)
                End If

            End With

        End Function

        'Apply the opacity to all colors with an alpha byte and determine the current title brush.
        Private Sub ApplyOpacity()

            Dim intAlpha As Integer

            ' Values above 100 are clamped in the field itself, so Opacity then reads back as 100.
            If Me.mbytOpacity > 100 Then Me.mbytOpacity = 100
            ' Maps the percentage onto 0 to 255: the default 10 gives 25.5, which CInt rounds to
            ' the even 26; 50 gives 128 and 100 gives 255.
            intAlpha = CInt(2.55 * Me.mbytOpacity)
            ' Only alpha changes; red, green and blue are kept.
            Me.mclrBrush = Color.FromArgb(intAlpha, CInt(mclrBrush.R), CInt(mclrBrush.G), CInt(mclrBrush.B))
            Me.mclrGradient = Color.FromArgb(intAlpha, CInt(mclrGradient.R), CInt(mclrGradient.G), CInt(mclrGradient.B))

        End Sub

        'Constants
        Private Const cintDefaultOpacity As Integer = 10

        'Member variables for the class
        Private mintSize As Integer
        ''' <summary>
        ''' Background and gradient start as opaque white; their alpha is set only when BackColor,
        ''' GradientColor or Opacity is assigned, or when saved values are loaded.
        ''' </summary>
        Private mclrBrush As Color = Color.White
        Private mclrGradient As Color = Color.White
        Private mclrBorder As Color = Color.Black
        Private menmGradientMode As LinearGradientMode = LinearGradientMode.Horizontal
        Private menmBorderStyle As DashStyle = DashStyle.Solid
        Private mblnShowGradient As Boolean = False
        Private mblnShowBorder As Boolean = False
        ''' <summary>
        ''' Default opacity of 10 percent.
        ''' </summary>
        Private mbytOpacity As Byte = cintDefaultOpacity

    End Class

End Namespace
