' Builds flowchart symbols on top of Shape: every FlowShapeType except Custom selects a
' GraphicsPath outline and default settings for a "Text" annotation, scaled to a given width and
' height. The constructors add the Text annotation and store the type before calling DrawShape.
' DrawShape records the size in psize, builds the path case by case, replaces the inherited
' GraphicsPath and then calls Insert. Setting Type redraws at the current Rectangle size.
' SerializeFlowShape wraps the base shape's XML in a FlowShape element together with the type
' number and psize, and Deserialize reads both back except when the stored type is Custom.
Imports System.Xml
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Namespace FlowCharting
    Partial Public Class FlowShape
        Inherits Shape

#Region " Private Data "

        'Flow shape
        Private pftype As FlowShapeType
        ''' <summary>
        ''' Width and height last passed to DrawShape, kept apart from the inherited Rectangle.
        ''' SerializeFlowShape writes it, Deserialize restores it for non-Custom types, and the
        ''' prototype constructor reads it from another instance, which is why it is Friend. It
        ''' keeps its earlier value when the type is Custom, because DrawShape exits before
        ''' assigning it.
        ''' </summary>
        Friend psize As Size
        ''' <summary>
        ''' False until the first DrawShape call that gets past the Custom check. Process2 and
        ''' RoundedRectangle read it so that their default text and text rectangle are set only on
        ''' that first draw, and later redraws keep whatever text is already there.
        ''' </summary>
        Private bolInitialized As Boolean

#End Region

#Region " New "

        ''' <summary>
        ''' The Text annotation must exist before DrawShape, because DrawShape looks it up by name
        ''' to set its alignment, default label and text rectangle. The type must also be stored
        ''' first: pftype starts at 0, which is Custom, and DrawShape would then return without
        ''' building a path. Width and Height become both the outline extent and psize.
        ''' </summary>
        <Description("Creates a new Flowchart shape at the specified location.")> _
        Public Sub New(ByVal Type As FlowShapeType, ByVal Font As System.Drawing.Font, ByVal Width As Integer, ByVal Height As Integer)
            MyBase.New()

            With Me.Annotations
                'Add custom text annotation
                .Add("Text", Font)
            End With

            'Store Type
            pftype = Type

            ' If Type is Custom this call returns at once, so the shape gets no outline and psize
            ' stays at its default size.
            DrawShape(Width, Height)


        End Sub

        ''' <summary>
        ''' Copies size, font and edit permission from an existing FlowShape but draws the outline
        ''' for the given Type, which need not match the prototype's type. The size comes from the
        ''' prototype's psize rather than its Rectangle, so a prototype that has since been switched
        ''' to Custom passes the psize it last held.
        ''' </summary>
        <Description("Creates a new Flowchart shape using a prototype shape.")> _
        Public Sub New(ByVal Type As FlowShapeType, ByVal ProtoType As FlowShape)
            MyBase.New(ProtoType)

            With Me.Annotations
                'Add custom text annotation
                .Add("Text", ProtoType.Annotations("Text").Font)
            End With

            'Store Type
            pftype = Type

            DrawShape(ProtoType.psize.Width, ProtoType.psize.Height)

            ' Only AllowEdit is copied from the prototype's annotation; its text is not, so the
            ' new shape starts with DrawShape's default label for Type.
            Me.Annotations("Text").AllowEdit = ProtoType.Annotations("Text").AllowEdit

        End Sub

        ''' <summary>
        ''' Builds the shape from XML that SerializeFlowShape produced. The base constructor
        ''' receives the whole string. The call below reaches the Deserialize override, because
        ''' Visual Basic names are case-insensitive, and reads the FlowShape type and size. No Text
        ''' annotation is added here and DrawShape is not called, unlike in the other two
        ''' constructors.
        ''' </summary>
        <Description("Creates a new Flowchart shape from previously saved XML.")> _
        Public Sub New(ByVal XML As String)
            'Call main constructor
            MyBase.New(XML)

            ' Deserialize runs MyBase.Deserialize again on the same string before it reads the
            ' FlowShape nodes.
            DeSerialize(XML)

        End Sub

#End Region

#Region " Class Interface "

        ''' <summary>
        ''' Shadows hides the base member of the same name. Setting a value rebuilds the path at the
        ''' inherited Rectangle's size, not at psize. For non-Custom types other than Process2 and
        ''' RoundedRectangle, the redraw also replaces the annotation text with that type's default
        ''' label. Setting Custom makes DrawShape return at once, so the previous outline stays.
        ''' </summary>
        <Description("Sets or gets the type of graphics path for this flowshape.")> _
        Public Overridable Shadows Property Type() As FlowShapeType
            Get
                Return pftype
            End Get
            Set(ByVal Value As FlowShapeType)
                'Set the member variable
                pftype = Value

                'Redraw the shape with same size
                DrawShape(Rectangle.Width, Rectangle.Height)
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the annotation stored under the key "Text", the same one every draw
        ''' fills with a default label; a later DrawShape call can overwrite what is set here.
        ''' </summary>
        <Description("Sets or gets the text for the default annotation.")> _
        Public Overridable Property Text() As String
            Get
                Return Annotations("Text").Text
            End Get
            Set(ByVal Value As String)
                Annotations("Text").Text = Value
            End Set
        End Property

        ''' <summary>
        ''' Passes straight through to the Text annotation's AllowEdit flag, the same flag the
        ''' prototype constructor copies.
        ''' </summary>
        <Description("Sets or gets whether the text is editable.")> _
        Public Overridable Property TextEdit() As Boolean
            Get
                Return Annotations("Text").AllowEdit
            End Get
            Set(ByVal Value As Boolean)
                Annotations("Text").AllowEdit = Value
            End Set
        End Property

#End Region

#Region " XML "

        ''' <summary>
        ''' Uses an empty key, which SerializeFlowShape hands unchanged to the base serializer.
        ''' </summary>
        <Description("Serializes this flowshape to XML.")> _
        Public Overrides Function Serialize() As String
            Return SerializeFlowShape(String.Empty)
        End Function

        ''' <summary>
        ''' Key is converted with ToString, so a Nothing key raises a NullReferenceException before
        ''' any XML is built.
        ''' </summary>
        <Description("Serializes this flowshape to XML.")> _
        Public Overrides Function Serialize(ByVal Key As Object) As String
            Return SerializeFlowShape(Key.ToString)
        End Function

        ''' <summary>
        ''' Returns one FlowShape element. Its inner XML is the base shape's serialization, followed
        ''' by a FlowShapeType element with a Type attribute and a FlowShapeSize element with Width
        ''' and Height attributes. A 100 by 50 Decision, for example, gives Type 3, Width 100 and
        ''' Height 50. Deserialize looks for exactly these element and attribute names.
        ''' </summary>
        Private Function SerializeFlowShape(ByVal Key As String) As String
            Dim curnode As XmlElement
            Dim rootnode As XmlNode
            Dim xmldoc As New XmlDocument

            'Create the root element
            rootnode = xmldoc.CreateElement("FlowShape")

            'Serialize the base
            rootnode.InnerXml = MyBase.Serialize(Key)

            'Create the flowshape type node
            curnode = xmldoc.CreateElement("FlowShapeType")
            ' The enum is written as its integer, so a Decision is stored as 3; the fixed
            ' numbering of FlowShapeType is what lets saved files load back as the same type.
            curnode.SetAttribute("Type", CInt(pftype).ToString)
            rootnode.AppendChild(curnode)

            'Create the flowshape size node
            curnode = xmldoc.CreateElement("FlowShapeSize")
            ' psize is written, not the Rectangle, so the saved size is the one DrawShape last
            ' used; for a Custom shape it is whatever psize held before.
            curnode.SetAttribute("Width", psize.Width.ToString)
            curnode.SetAttribute("Height", psize.Height.ToString)
            rootnode.AppendChild(curnode)

            'Return the XML
            Return rootnode.OuterXml

        End Function

        ''' <summary>
        ''' Restores the base shape first and the FlowShape fields after it. The whole document is
        ''' searched for the first FlowShape element, so the text may be wrapped in outer elements.
        ''' A missing FlowShape or FlowShapeType node leaves a Nothing reference and raises
        ''' NullReferenceException, and non-numeric attribute text makes CInt throw. DrawShape is
        ''' not called here; only psize and pftype are set.
        ''' </summary>
        Public Overrides Sub Deserialize(ByVal value As String)
            Dim rootnode, curnode As XmlNode
            Dim xmldoc As New XmlDocument
            Dim shapeType As FlowShapeType
            Dim shapeSize As Size

            ' The shape part first, so an undo point restores the whole flowshape.
            MyBase.Deserialize(value)

            'Load the data
            xmldoc.XmlResolver = Nothing
            xmldoc.LoadXml(value)
            rootnode = xmldoc.SelectSingleNode("//FlowShape")

            'Get the flowshape type
            curnode = rootnode.SelectSingleNode("./FlowShapeType")
            ' CType accepts any integer, so a number that matches no FlowShapeType name is kept as
            ' an unnamed value, and DrawShape's Select would then match no case.
            shapeType = CType(CInt(curnode.Attributes.GetNamedItem("Type").InnerText), FlowShapeType)

            'Get the size
            curnode = rootnode.SelectSingleNode("./FlowShapeSize")

            ' A stored Custom type changes neither psize nor pftype, so the instance keeps its
            ' current type and size. For any other type both values are taken from the XML; for
            ' example, Width 100 and Height 50 give a psize of 100 by 50.
            If shapeType <> FlowShapeType.Custom Then
                shapeSize = New Size(CInt(curnode.Attributes.GetNamedItem("Width").Value), CInt(curnode.Attributes.GetNamedItem("Height").Value))
                Me.psize = shapeSize
                pftype = shapeType
            End If

        End Sub

#End Region

#Region " Overrides "

        ''' <summary>
        ''' Rebuilds the outline for pftype inside the box from (0,0) to (intWidth,intHeight). It
        ''' gives the Text annotation a matching alignment, default label and text rectangle,
        ''' replaces the inherited GraphicsPath and calls Insert. Fractions of the size are assigned
        ''' to Integer variables and so are rounded, with halves going to the even number. For
        ''' example, a factor of 0.5 turns a width of 25 into 12 and a width of 35 into 18.
        ''' </summary>
        Protected Overrides Sub DrawShape(ByVal intWidth As Integer, ByVal intHeight As Integer)
            ' Custom shapes keep whatever path they already have; psize, the annotation and
            ' bolInitialized are also left untouched.
            If pftype = FlowShapeType.Custom Then Exit Sub

            ' Integer division truncates: a width of 101 gives halfx = 50 and a height of 51 gives
            ' halfy = 25.
            Dim halfx As Integer = intWidth \ 2
            Dim halfy As Integer = intHeight \ 2

            Dim smallx, smally As Integer
            Dim path As New GraphicsPath
            Dim RectShape As New Rectangle

            ' Recorded before the Select, so MultiDocument, which shrinks intWidth for a while,
            ' still stores the full size.
            psize = New Size(intWidth, intHeight)

            ' RectShape fills the whole box; the rectangle-based cases add it to the path, and
            ' MultiDocument reads its width back to undo its own shrinking of intWidth.
            RectShape.Width = intWidth
            RectShape.Height = intHeight

            Dim anno As Annotation
            anno = Annotations.Item("Text")
            ' AutoScale is set to Both on every draw, whatever the type.
            anno.AutoScale = Annotation.AutoScaleEnum.Both

            ' Redraw is cleared for every type; only the Process2 and RoundedRectangle cases set
            ' it back to True.
            Redraw = False

            Select Case pftype
                ' Triangle pointing down, in the left 80% of the width and the top 80% of the
                ' height. For 100 by 50, smallx and smally are both 40, so the corners are (0,0),
                ' (80,0) and (40,40), and the text box is 48 by 12 at (16,4).
                Case FlowShapeType.BottomTriangle
                    smallx = intWidth * 0.4
                    smally = intHeight * 0.8
                    With path
                        .AddLine(0, 0, smallx * 2, 0)
                        .AddLine(smallx * 2, 0, smallx, smally)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Bottom Triangle"
                        .TextRectangle = New RectangleF(smallx * 0.4, smally * 0.1, smallx * 1.2, smally * 0.3)
                    End With
                ' Rectangle with its top-left corner cut off; CloseFigure draws the cut from
                ' (0,smally) back to (smallx,0). For 100 by 50 the cut runs from (0,10) to (20,0).
                Case FlowShapeType.Card
                    smallx = intWidth * 0.2
                    smally = intHeight * 0.2
                    With path
                        .AddLine(smallx, 0, intWidth, 0)
                        .AddLine(intWidth, 0, intWidth, intHeight)
                        .AddLine(intWidth, intHeight, 0, intHeight)
                        .AddLine(0, intHeight, 0, smally)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Card"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.8, intHeight * 0.8)
                    End With
                ' Both ellipse dimensions come from smallx, so the outline is round whatever the
                ' height. For 100 by 50, smallx is 40 and smally is 20, which places an 80 by 80
                ' circle with its top-left corner at (40,20). The text rectangle also uses only
                ' smallx, giving 64 by 40 at (8,20).
                Case FlowShapeType.Circle
                    smallx = intWidth * 0.4
                    smally = intHeight * 0.4
                    path.AddEllipse(smallx, smally, smallx * 2, smallx * 2)
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Circle"
                        .TextRectangle = New RectangleF(smallx * 0.2, smallx * 0.5, smallx * 1.6, smallx)
                    End With
                ' Two triangles meeting at a point, drawn as four lines in the left 30% of the
                ' width with no CloseFigure. For 100 by 60 the path runs (0,0), (30,0), (0,60),
                ' (30,60) and back to (0,0), and the lines cross at (15,30). Each draw of this
                ' type sets MinimumSize to 16 by 32.
                Case FlowShapeType.Collate
                    smallx = intWidth * 0.3
                    Me.MinimumSize = New Size(16, 32)
                    With path
                        .AddLine(0, 0, smallx, 0)
                        .AddLine(smallx, 0, 0, intHeight)
                        .AddLine(0, intHeight, smallx, intHeight)
                        .AddLine(smallx, intHeight, 0, 0)
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Collate"
                        .TextRectangle = New RectangleF(smallx * 0.1, intHeight * 0.05, smallx * 0.8, intHeight * 0.3)
                    End With
                ' Built like Circle with 0.2 in place of 0.4: for 100 by 50, smallx is 20 and
                ' smally is 10, giving a 40 by 40 circle at (20,10) and a text box 32 by 20 at
                ' (4,10).
                Case FlowShapeType.Connector
                    smallx = intWidth * 0.2
                    smally = intHeight * 0.2
                    path.AddEllipse(smallx, smally, smallx * 2, smallx * 2)
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Connector"
                        .TextRectangle = New RectangleF(smallx * 0.2, smallx * 0.5, smallx * 1.6, smallx)
                    End With
                ' Parallelogram leaning right, offset by halfx \ 2. For 100 by 40, halfx is 50 and
                ' the offset is 25, so the corners are (25,0), (100,0), (75,40) and (0,40), and
                ' the text box is 50 by 32 at (25,4).
                Case FlowShapeType.Data
                    With path
                        .AddLine(halfx \ 2, 0, intWidth, 0)
                        .AddLine(intWidth, 0, halfx \ 2 + halfx, intHeight)
                        .AddLine(halfx \ 2 + halfx, intHeight, 0, intHeight)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Data"
                        .TextRectangle = New RectangleF(halfx / 2, intHeight * 0.1, halfx, intHeight * 0.8)
                    End With
                ' Diamond through the midpoints of the four box edges, for 100 by 50 the points
                ' (50,0), (100,25), (50,50) and (0,25), with the text in the central half of the
                ' box.
                Case FlowShapeType.Decision
                    With path
                        .AddLine(halfx, 0, intWidth, halfy)
                        .AddLine(intWidth, halfy, halfx, intHeight)
                        .AddLine(halfx, intHeight, 0, halfy)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Decision"
                        .TextRectangle = New RectangleF(intWidth * 0.25, intHeight * 0.25, intWidth * 0.5, intHeight * 0.5)
                    End With
                ' The arc is the right half of an ellipse whose box starts at 10% of the width and
                ' is 60% wide; it starts at the top (270 degrees) and sweeps 180 degrees clockwise
                ' to the bottom. The path then joins the arc's end to the bottom line and runs up
                ' the left side. For width 100 the curve reaches x 70.
                Case FlowShapeType.Delay
                    smallx = intWidth * 0.1
                    With path
                        .AddArc(smallx, 0, CSng(intWidth * 0.6), intHeight, 270, 180)
                        .AddLine(smallx, intHeight, 0, intHeight)
                        .AddLine(0, intHeight, 0, 0)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Delay"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.4, intHeight * 0.8)
                    End With
                ' Pointed left end and rounded right end. The arc is the right half of an ellipse
                ' boxed from 20% to 80% of the width, and the point sits at (0, intHeight \ 2).
                ' For 100 by 50, smallx is 15 and the point is (0,25).
                Case FlowShapeType.Display
                    smallx = intWidth * 0.15
                    With path
                        .AddArc(CSng(intWidth * 0.2), 0, CSng(intWidth * 0.6), intHeight, 270, 180)
                        .AddLine(CSng(intWidth * 0.2), intHeight, smallx, intHeight)
                        .AddLine(smallx, intHeight, 0, intHeight \ 2)
                        .AddLine(0, intHeight \ 2, smallx, 0)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Display"
                        .TextRectangle = New RectangleF(intWidth * 0.2, intHeight * 0.1, intWidth * 0.45, intHeight * 0.8)
                    End With
                ' Diamond in the left 60% of the width and the full height, drawn as four lines
                ' without CloseFigure. For 100 by 50, smallx 30 and smally 25 give corners (0,25),
                ' (30,0), (60,25) and (30,50). MinimumSize becomes 16 by 32.
                Case FlowShapeType.Diamond
                    smallx = intWidth * 0.3
                    smally = intHeight * 0.5
                    Me.MinimumSize = New Size(16, 32)
                    With path
                        .AddLine(0, smally, smallx, 0)
                        .AddLine(smallx, 0, smallx * 2, smally)
                        .AddLine(smallx * 2, smally, smallx, intHeight)
                        .AddLine(smallx, intHeight, 0, smally)
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Diamond"
                        .TextRectangle = New RectangleF(smallx * 0.5, smally * 0.5, smallx, smally)
                    End With
                ' Cylinder lying on its side: two half-ellipse ends, each 30% of the width wide,
                ' joined by top and bottom lines. A full ellipse is then added at the right end as
                ' a separate figure after CloseFigure, so its whole rim shows. For width 100 the
                ' ends are boxed at x 0 to 30 and 70 to 100.
                Case FlowShapeType.Direct
                    smallx = intWidth * 0.3
                    With path
                        .AddLine(CSng(intWidth * 0.7), intHeight, smallx, intHeight)
                        .AddArc(0, 0, smallx, intHeight, 90, 180)
                        .AddLine(smallx, 0, CSng(intWidth * 0.7), 0)
                        .AddArc(CSng(intWidth * 0.7), 0, smallx, intHeight, 270, -180)
                        .CloseFigure()
                        .AddEllipse(CSng(intWidth * 0.7), 0, smallx, intHeight)
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Direct"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.6, intHeight * 0.8)
                    End With
                ' Rectangle with a wavy bottom edge. AddCurve draws a cardinal spline through the
                ' four points: (0, 95% of height), (25%, bottom), (75%, 85%) and (width, 80%).
                ' Point coordinates are Integers, so each product is rounded. The figure starts at
                ' the top-left corner and closes back along the top edge.
                Case FlowShapeType.Document
                    Dim documentPath(3) As Point
                    documentPath(0).X = 0
                    documentPath(0).Y = intHeight * 0.95
                    documentPath(1).X = intWidth * 0.25
                    documentPath(1).Y = intHeight
                    documentPath(2).X = intWidth * 0.75
                    documentPath(2).Y = intHeight * 0.85
                    documentPath(3).X = intWidth
                    documentPath(3).Y = intHeight * 0.8
                    With path
                        .AddLine(New Point(0, 0), documentPath(0))
                        .AddCurve(documentPath)
                        .AddLine(documentPath(3), New Point(intWidth, 0))
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Document"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.8, intHeight * 0.7)
                    End With
                ' Ellipse three smallx wide and two smallx high, with both sizes taken from the
                ' width. For 100 by 50, smallx is 40, giving a 120 by 80 ellipse with its top-left
                ' corner at (40,20).
                Case FlowShapeType.Elipse
                    smallx = intWidth * 0.4
                    smally = intHeight * 0.4
                    path.AddEllipse(smallx, smally, smallx * 3, smallx * 2)
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Elipse"
                        .TextRectangle = New RectangleF(smallx * 0.2, smallx * 0.5, smallx * 2.5, smallx)
                    End With
                ' Triangle pointing up, in the left half of the width and the top 75% of the
                ' height. For 100 by 80 the apex is (25,0) and the base runs from (0,60) to
                ' (50,60).
                Case FlowShapeType.Extract
                    smallx = intWidth * 0.25
                    smally = intHeight * 0.75
                    With path
                        .AddLine(smallx, 0, smallx * 2, smally)
                        .AddLine(smallx * 2, smally, 0, smally)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Extract"
                        .TextRectangle = New RectangleF(smallx * 0.4, smally * 0.6, smallx * 1.2, smally * 0.3)
                    End With
                ' The full rectangle plus a vertical line at 15% of the width and a horizontal
                ' line at y = smallx, each closed as its own figure. Both offsets come from the
                ' width, so for 100 by 50 the lines sit at x 15 and y 15.
                Case FlowShapeType.InternalStorage
                    smallx = intWidth * 0.15
                    With path
                        .AddRectangle(RectShape)
                        .AddLine(smallx, 0, smallx, intHeight)
                        .CloseFigure()
                        .AddLine(0, smallx, intWidth, smallx)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Internal Storage"
                        .TextRectangle = New RectangleF(intWidth * 0.2, intHeight * 0.2, intWidth * 0.7, intHeight * 0.7)
                    End With
                ' Triangle pointing left, in the left half of the box: for 100 by 50 the corners
                ' are (50,0), (0,25) and (50,50), with smally * 2 reaching the bottom edge.
                Case FlowShapeType.LeftTriangle
                    smallx = intWidth * 0.5
                    smally = intHeight * 0.5
                    With path
                        .AddLine(smallx, 0, 0, smally)
                        .AddLine(0, smally, smallx, smally * 2)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Left Triangle"
                        .TextRectangle = New RectangleF(smallx * 0.4, smally * 0.5, smallx * 0.5, smally * 0.8)
                    End With
                ' Quadrilateral whose top edge rises from (0, 25% of height) to the top-right
                ' corner; the text box starts at 30% of the height, below the lowest point of that
                ' slope.
                Case FlowShapeType.ManualInput
                    smally = intHeight * 0.25
                    With path
                        .AddLine(0, smally, intWidth, 0)
                        .AddLine(intWidth, 0, intWidth, intHeight)
                        .AddLine(intWidth, intHeight, 0, intHeight)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Manual Input"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.3, intWidth * 0.8, intHeight * 0.6)
                    End With
                ' Trapezoid with a full-width top and a bottom inset 20% from each side: for 100
                ' by 50 the bottom edge runs from (80,50) to (20,50).
                Case FlowShapeType.ManualOperation
                    smallx = intWidth * 0.2
                    With path
                        .AddLine(0, 0, intWidth, 0)
                        .AddLine(intWidth, 0, intWidth - smallx, intHeight)
                        .AddLine(intWidth - smallx, intHeight, smallx, intHeight)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Manual Operation"
                        .TextRectangle = New RectangleF(intWidth * 0.2, intHeight * 0.1, intWidth * 0.6, intHeight * 0.7)
                    End With
                ' Front page drawn like Document, but shifted down to start at 20% of the height
                ' and confined to the left 80% of the width by shrinking intWidth. Two page
                ' outlines behind it are stepped up and to the right. For width 100 the front page
                ' spans x 0 to 80, the middle outline x 10 to 90 and the rear outline x 20 to 100.
                Case FlowShapeType.MultiDocument
                    Dim documentPath(3) As Point
                    intWidth = intWidth * 0.8
                    documentPath(0).X = 0
                    documentPath(0).Y = intHeight * 0.95
                    documentPath(1).X = intWidth * 0.25
                    documentPath(1).Y = intHeight
                    documentPath(2).X = intWidth * 0.75
                    documentPath(2).Y = intHeight * 0.85
                    documentPath(3).X = intWidth
                    documentPath(3).Y = intHeight * 0.8
                    With path
                        .AddLine(New Point(0, intHeight * 0.2), documentPath(0))
                        .AddCurve(documentPath)
                        .AddLine(documentPath(3), New Point(intWidth, intHeight * 0.2))
                        .CloseFigure()
                        ' Restores the full width from RectShape; the back outlines and the text
                        ' rectangle below are computed from it and would otherwise be scaled to
                        ' 80%.
                        intWidth = RectShape.Width
                        .AddLine(CSng(intWidth * 0.2), CSng(intHeight * 0.1), CSng(intWidth * 0.2), 0)
                        .AddLine(CSng(intWidth * 0.2), 0, intWidth, 0)
                        .AddLine(intWidth, 0, intWidth, CSng(intHeight * 0.6))
                        .AddLine(intWidth, CSng(intHeight * 0.6), CSng(intWidth * 0.9), CSng(intHeight * 0.6))
                        .AddLine(CSng(intWidth * 0.9), CSng(intHeight * 0.6), CSng(intWidth * 0.9), CSng(intHeight * 0.1))
                        .CloseFigure()
                        .AddLine(CSng(intWidth * 0.1), CSng(intHeight * 0.2), CSng(intWidth * 0.1), CSng(intHeight * 0.1))
                        .AddLine(CSng(intWidth * 0.1), CSng(intHeight * 0.1), CSng(intWidth * 0.9), CSng(intHeight * 0.1))
                        .AddLine(CSng(intWidth * 0.9), CSng(intHeight * 0.1), CSng(intWidth * 0.9), CSng(intHeight * 0.7))
                        .AddLine(CSng(intWidth * 0.9), CSng(intHeight * 0.7), CSng(intWidth * 0.8), CSng(intHeight * 0.7))
                        .AddLine(CSng(intWidth * 0.8), CSng(intHeight * 0.7), CSng(intWidth * 0.8), CSng(intHeight * 0.2))
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Multi Document"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.25, intWidth * 0.6, intHeight * 0.6)
                    End With
                ' Eight corners on a grid of 15% of the width and 25% of the height, so the figure
                ' is 60% of the width wide. For 100 by 80, x takes the values 0, 15, 45 and 60,
                ' and y takes 0, 20, 60 and 80.
                Case FlowShapeType.Octagon
                    smallx = intWidth * 0.15
                    smally = intHeight * 0.25
                    With path
                        .AddLine(smallx, 0, smallx * 3, 0)
                        .AddLine(smallx * 3, 0, smallx * 4, smally)
                        .AddLine(smallx * 4, smally, smallx * 4, smally * 3)
                        .AddLine(smallx * 4, smally * 3, smallx * 3, intHeight)
                        .AddLine(smallx * 3, intHeight, smallx, intHeight)
                        .AddLine(smallx, intHeight, 0, smally * 3)
                        .AddLine(0, smally * 3, 0, smally)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Octagon"
                        .TextRectangle = New RectangleF(smallx * 0.5, smally * 0.5, smallx * 3, smally * 3)
                    End With
                ' Pentagon pointing down, inset a quarter of the width from each side. For 100 by
                ' 80, smallx 25, smally 20 and halfx 50 give corners (25,0), (75,0), (75,40),
                ' (50,60) and (25,40). The text rectangle uses only smallx, here 40 by 25 at
                ' (5,7.5).
                Case FlowShapeType.OffPageConnector
                    smallx = intWidth * 0.25
                    smally = intHeight * 0.25
                    With path
                        .AddLine(smallx, 0, intWidth - smallx, 0)
                        .AddLine(intWidth - smallx, 0, intWidth - smallx, smally * 2)
                        .AddLine(intWidth - smallx, smally * 2, halfx, intHeight - smally)
                        .AddLine(halfx, intHeight - smally, smallx, smally * 2)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "OffPage Connector"
                        .TextRectangle = New RectangleF(smallx * 0.2, smallx * 0.3, smallx * 1.6, smallx)
                    End With
                Case FlowShapeType.PredefinedProcess
                    smallx = intWidth * 0.1
                    With path
                        .AddRectangle(RectShape)
                        .CloseFigure()
                        .AddLine(smallx, 0, smallx, intHeight)
                        .CloseFigure()
                        .AddLine(intWidth - smallx, 0, intWidth - smallx, intHeight)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Predefined Process"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.8, intHeight * 0.8)
                    End With
                ' Hexagon with points at the vertical middle of both sides and top and bottom
                ' edges inset 20%. For 100 by 50 the corners are (0,25), (20,0), (80,0), (100,25),
                ' (80,50) and (20,50).
                Case FlowShapeType.Preparation
                    smallx = intWidth * 0.2
                    With path
                        .AddLine(0, halfy, smallx, 0)
                        .AddLine(smallx, 0, intWidth - smallx, 0)
                        .AddLine(intWidth - smallx, 0, intWidth, halfy)
                        .AddLine(intWidth, halfy, intWidth - smallx, intHeight)
                        .AddLine(intWidth - smallx, intHeight, smallx, intHeight)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Preparation"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.8, intHeight * 0.8)
                    End With
                ' Plain rectangle filling the box, with the text in the central 80%.
                Case FlowShapeType.Process
                    path.AddRectangle(RectShape)
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Process"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.8, intHeight * 0.8)
                    End With
                ' Rectangle with rounded corners. The arc boxes are square, sized to the smaller
                ' of 20% of the width and 20% of the height; for 100 by 50 that is 20 against 10,
                ' so every corner arc is 10 by 10. The four 90-degree arcs run clockwise from the
                ' top-left, and the path joins each to the next with a straight edge.
                Case FlowShapeType.Process2
                    smallx = intWidth * 0.2
                    smally = intHeight * 0.2
                    If smallx < smally Then
                        smally = smallx
                    Else
                        smallx = smally
                    End If
                    With path
                        .AddArc(0, 0, smallx, smally, 180, 90)
                        .AddArc(intWidth - smallx, 0, smallx, smally, 270, 90)
                        .AddArc(intWidth - smallx, intHeight - smally, smallx, smally, 0, 90)
                        .AddArc(0, intHeight - smally, smallx, smally, 90, 90)
                        .CloseFigure()
                    End With
                    ' The default label and text rectangle are applied only when no earlier draw
                    ' has happened. A resize, or a later Type change to this type, therefore keeps
                    ' the existing text and text rectangle.
                    If Not bolInitialized Then
                        'Autoscale Text
                        With anno
                            .StringFormat.Alignment = StringAlignment.Center
                            .StringFormat.LineAlignment = StringAlignment.Center
                            .Text = "Process2"
                            .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.8, intHeight * 0.8)
                        End With
                    End If

                    Redraw = True
                ' Same outline and text rectangle as Process; only the default label differs.
                Case FlowShapeType.Rectangle
                    path.AddRectangle(RectShape)
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Rectangle"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.8, intHeight * 0.8)
                    End With
                ' Mirror of LeftTriangle, pointing right: for 100 by 50 the corners are (0,0),
                ' (50,25) and (0,50).
                Case FlowShapeType.RightTriangle
                    smallx = intWidth * 0.5
                    smally = intHeight * 0.5
                    With path
                        .AddLine(0, 0, smallx, smally)
                        .AddLine(smallx, smally, 0, smally * 2)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Right Triangle"
                        .TextRectangle = New RectangleF(smallx * 0.1, smally * 0.5, smallx * 0.5, smally * 0.8)
                    End With
                ' Same outline, first-draw-only text handling and Redraw setting as Process2; only
                ' the default label differs.
                Case FlowShapeType.RoundedRectangle
                    smallx = intWidth * 0.2
                    smally = intHeight * 0.2
                    If smallx < smally Then
                        smally = smallx
                    Else
                        smallx = smally
                    End If
                    With path
                        .AddArc(0, 0, smallx, smally, 180, 90)
                        .AddArc(intWidth - smallx, 0, smallx, smally, 270, 90)
                        .AddArc(intWidth - smallx, intHeight - smally, smallx, smally, 0, 90)
                        .AddArc(0, intHeight - smally, smallx, smally, 90, 90)
                        .CloseFigure()
                    End With

                    If Not bolInitialized Then
                        'Autoscale Text
                        With anno
                            .StringFormat.Alignment = StringAlignment.Center
                            .StringFormat.LineAlignment = StringAlignment.Center
                            .Text = "Rounded Rectangle"
                            .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.8, intHeight * 0.8)
                        End With
                    End If

                    Redraw = True
                ' Two outward-facing half-ellipses, each a quarter of the width wide and half the
                ' height tall, centred vertically; the path and CloseFigure join them with top and
                ' bottom lines. For 100 by 40, smallx 25 and smally 10 give arc boxes 25 by 20 at
                ' (0,10) and (75,10), so the outline spans y 10 to 30. MinimumSize becomes 32 by
                ' 16.
                Case FlowShapeType.Terminator
                    smallx = intWidth * 0.25
                    smally = intHeight * 0.25
                    Me.MinimumSize = New Size(32, 16)
                    With path
                        .AddArc(0, smally, smallx, smally * 2, 90, 180)
                        .AddArc(intWidth - smallx, smally, smallx, smally * 2, 270, 180)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Terminator"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.05, intWidth * 0.8, intHeight * 0.4)
                    End With
                ' The top and bottom edges are five-point cardinal splines. The bottom array is
                ' filled from right to left, with index 0 at the right edge. After the straight
                ' right-hand line from documentPath(4) to documentPath2(0), the path continues
                ' leftwards along the bottom, and CloseFigure forms the left edge.
                Case FlowShapeType.Tape
                    Dim documentPath(4), documentPath2(4) As Point
                    documentPath(0).X = 0
                    documentPath(0).Y = intHeight * 0.05
                    documentPath(1).X = intWidth * 0.25
                    documentPath(1).Y = intHeight * 0.1
                    documentPath(2).X = intWidth * 0.5
                    documentPath(2).Y = intHeight * 0.05
                    documentPath(3).X = intWidth * 0.75
                    documentPath(3).Y = 0
                    documentPath(4).X = intWidth
                    documentPath(4).Y = intHeight * 0.05
                    documentPath2(4).X = 0
                    documentPath2(4).Y = intHeight * 0.95
                    documentPath2(3).X = intWidth * 0.25
                    documentPath2(3).Y = intHeight
                    documentPath2(2).X = intWidth * 0.5
                    documentPath2(2).Y = intHeight * 0.95
                    documentPath2(1).X = intWidth * 0.75
                    documentPath2(1).Y = intHeight * 0.9
                    documentPath2(0).X = intWidth
                    documentPath2(0).Y = intHeight * 0.95
                    With path
                        .AddCurve(documentPath)
                        .AddLine(documentPath(4), documentPath2(0))
                        .AddCurve(documentPath2)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Tape"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.1, intWidth * 0.8, intHeight * 0.8)
                    End With
                ' Circle with a cross. The radius r is the larger of a quarter of the width and a
                ' quarter of the height. The circle is boxed from (r,r) with a diameter of 2r, and
                ' the two lines cross at its centre (2r,2r). For 100 by 60, r is 25, so the circle
                ' spans 25 to 75 and the lines meet at (50,50).
                Case FlowShapeType.Junction
                    Dim intRadius As Integer
                    smallx = intWidth * 0.25
                    smally = intHeight * 0.25
                    If smallx > smally Then
                        intRadius = smallx
                    Else
                        intRadius = smally
                    End If
                    With path
                        .AddEllipse(intRadius, intRadius, intRadius * 2, intRadius * 2)
                        .AddLine(intRadius * 2, intRadius, intRadius * 2, intRadius * 3)
                        .CloseFigure()
                        .AddLine(intRadius, intRadius * 2, intRadius * 3, intRadius * 2)
                    End With
                    'Rotate the shape
                    Dim transform As New System.Drawing.Drawing2D.Matrix(1, 0, 0, 1, 0, 0)
                    ' intRadius is doubled so that it holds the circle's centre coordinate.
                    ' Rotating about that point turns the cross into an X without moving the
                    ' circle. The text rectangle below is scaled from the doubled value: r 25
                    ' gives a centre of (50,50) and a text box 30 by 30 at (10,10).
                    intRadius = intRadius * 2
                    transform.RotateAt(45, New PointF(intRadius, intRadius))
                    path.Transform(transform)

                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Junction"
                        .TextRectangle = New RectangleF(intRadius * 0.2, intRadius * 0.2, intRadius * 0.6, intRadius * 0.6)
                    End With
                ' Same circle and cross as Junction but without the rotation, so the lines stay
                ' upright; intRadius is not doubled here, so r 25 gives a text box 35 by 35 at
                ' (7.5,7.5).
                Case FlowShapeType.LogicalOr
                    Dim intRadius As Integer
                    smallx = intWidth * 0.25
                    smally = intHeight * 0.25
                    If smallx > smally Then
                        intRadius = smallx
                    Else
                        intRadius = smally
                    End If
                    With path
                        .AddEllipse(intRadius, intRadius, intRadius * 2, intRadius * 2)
                        .AddLine(intRadius * 2, intRadius, intRadius * 2, intRadius * 3)
                        .CloseFigure()
                        .AddLine(intRadius, intRadius * 2, intRadius * 3, intRadius * 2)
                    End With

                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Logical Or"
                        .TextRectangle = New RectangleF(intRadius * 0.3, intRadius * 0.3, intRadius * 1.4, intRadius * 1.4)
                    End With
                ' Diamond in the left 30% of the width, built from a closed upper triangle and an
                ' open lower pair of lines that share the middle row. For 100 by 50, smallx 15 and
                ' smally 25 give corners (0,25), (15,0), (30,25) and (15,50). MinimumSize becomes
                ' 16 by 32.
                Case FlowShapeType.Sort
                    smallx = intWidth * 0.15
                    smally = intHeight * 0.5
                    Me.MinimumSize = New Size(16, 32)
                    With path
                        .AddLine(0, smally, smallx, 0)
                        .AddLine(smallx, 0, smallx * 2, smally)
                        .CloseFigure()
                        .AddLine(0, smally, smallx, intHeight)
                        .AddLine(smallx, intHeight, smallx * 2, smally)
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Sort"
                        .TextRectangle = New RectangleF(smallx * 0.5, smally * 0.5, smallx, smally)
                    End With
                ' Triangle pointing down, in the left half of the width and the top 75% of the
                ' height: for 100 by 80 the corners are (0,0), (50,0) and (25,60).
                Case FlowShapeType.Merge
                    smallx = intWidth * 0.25
                    smally = intHeight * 0.75
                    With path
                        .AddLine(0, 0, smallx * 2, 0)
                        .AddLine(smallx * 2, 0, smallx, smally)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Merge"
                        .TextRectangle = New RectangleF(smallx * 0.4, smally * 0.1, smallx * 1.2, smally * 0.3)
                    End With
                ' Two arcs from ellipses 30% of the width wide. The left arc takes the left half
                ' of its box at x 0. The right arc starts at the top and sweeps counter-clockwise
                ' (a negative sweep) through the left side of a box starting at 85% of the width,
                ' giving a hollowed right end. For width 100 that box spans x 85 to 115, and
                ' CloseFigure joins the two ends.
                Case FlowShapeType.StoredData
                    smallx = intWidth * 0.3
                    With path
                        .AddArc(0, 0, smallx, intHeight, 90, 180)
                        .AddArc(CSng(intWidth * 0.85), 0, smallx, intHeight, 270, -180)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Stored Data"
                        .TextRectangle = New RectangleF(intWidth * 0.2, intHeight * 0.1, intWidth * 0.6, intHeight * 0.8)
                    End With
                ' Circle with a tail at its lower right, sized to the smaller of width and height.
                ' The arc starts at 45 degrees and sweeps 315 degrees counter-clockwise, ending at
                ' the bottom (90 degrees). Lines then run to the box's bottom-right corner and up
                ' to 85% of its height before closing. For 100 by 60, intSmall is 60 and the tail
                ' runs from (30,60) to (60,60) and up to (60,51).
                Case FlowShapeType.Sequential
                    Dim intSmall As Integer
                    If intWidth > intHeight Then
                        intSmall = intHeight
                    Else
                        intSmall = intWidth
                    End If
                    With path
                        .AddArc(0, 0, intSmall, intSmall, 45, -315)
                        .AddLine(CSng(intSmall * 0.5), intSmall, intSmall, intSmall)
                        .AddLine(intSmall, intSmall, intSmall, CSng(intSmall * 0.85))
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Sequential"
                        .TextRectangle = New RectangleF(intSmall * 0.2, intSmall * 0.2, intSmall * 0.7, intSmall * 0.7)
                    End With
                ' Triangle pointing up, in the left 80% of the width and the top 80% of the
                ' height. For 100 by 50 the apex is (40,0) and the base runs from (0,40) to
                ' (80,40). The text box starts at 60% of smally, here y 24.
                Case FlowShapeType.TopTriangle
                    smallx = intWidth * 0.4
                    smally = intHeight * 0.8
                    With path
                        .AddLine(smallx, 0, smallx * 2, smally)
                        .AddLine(smallx * 2, smally, 0, smally)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Top Triangle"
                        .TextRectangle = New RectangleF(smallx * 0.4, smally * 0.6, smallx * 1.2, smally * 0.3)
                    End With
                ' Upright drum. The first figure joins the lower half of a top ellipse, two
                ' straight sides and the lower half of a bottom ellipse; each ellipse box spans
                ' the full width and smally * 2 of the height. The second figure repeats the top
                ' arc with a line across at y = smallY. For 100 by 50, smally is 10, the top box
                ' covers y 0 to 20 and the bottom box y 30 to 50.
                Case FlowShapeType.Magnetic
                    smally = intHeight * 0.2
                    With path
                        .AddArc(0, 0, intWidth, smally * 2, 0, 180)
                        .AddLine(intWidth, smally, intWidth, CSng(intHeight * 0.8))
                        .AddArc(0, CSng(intHeight * 0.6), intWidth, smally * 2, 0, 180)
                        .AddLine(0, CSng(intHeight * 0.6), 0, smally)
                        .CloseFigure()
                        .AddLine(0, smally, intWidth, smally)
                        .AddArc(0, 0, intWidth, smally * 2, 0, 180)
                        .CloseFigure()
                    End With
                    'Autoscale Text
                    With anno
                        .StringFormat.Alignment = StringAlignment.Center
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .Text = "Magnetic"
                        .TextRectangle = New RectangleF(intWidth * 0.1, intHeight * 0.25, intWidth * 0.8, intHeight * 0.5)
                    End With
            End Select

            ' Set after every non-Custom draw, whatever the type, so a first draw as any other
            ' type also stops Process2 and RoundedRectangle from applying their defaults later.
            bolInitialized = True

            ' The inherited GraphicsPath is reset before being replaced only when the new path has
            ' points; an unnamed type value matches no case and leaves path empty, and the old
            ' path is then replaced without a reset.
            If path.PointCount > 0 Then GraphicsPath.Reset()
            GraphicsPath = path

            ' Called last, once GraphicsPath holds the new outline and the annotation has its new
            ' settings.
            Insert()
        End Sub


#End Region

#Region " Enumerations "

        ''' <summary>
        ''' These integers are what SerializeFlowShape writes and Deserialize converts back, so
        ''' renumbering a member changes what existing saved shapes load as. Custom (0) is also the
        ''' starting value of pftype and makes DrawShape do nothing.
        ''' </summary>
        Public Enum FlowShapeType As Integer
            Custom = 0
            Process = 1
            Process2 = 2
            Decision = 3
            Data = 4
            PredefinedProcess = 5
            InternalStorage = 6
            Document = 7
            MultiDocument = 8
            Terminator = 9
            Preparation = 10
            ManualInput = 11
            ManualOperation = 12
            Connector = 13
            OffPageConnector = 14
            Card = 15
            Tape = 16
            Junction = 17
            LogicalOr = 18
            Collate = 19
            Sort = 20
            Extract = 21
            Merge = 22
            StoredData = 23
            Delay = 24
            Sequential = 25
            Magnetic = 26
            Direct = 27
            Display = 28
            Rectangle = 29
            RoundedRectangle = 30
            Elipse = 31
            Circle = 32
            Diamond = 33
            TopTriangle = 34
            BottomTriangle = 35
            LeftTriangle = 36
            RightTriangle = 37
            Octagon = 38
        End Enum

#End Region

    End Class
End Namespace
