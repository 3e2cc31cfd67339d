' Implements a flowchart control on top of the base model control. It creates flow shapes,
' connecting lines, loops, decisions and multi-way fan-outs, keeps a layout tree of nodes in step
' with the shapes collection, and draws columns through a custom renderer. AddProcess places a new
' shape one Spacing step beyond its parent along the current Orientation, links its node under the
' parent's node and joins the two with a docked line. When AutoLayout is on, the layout tree then
' repositions the shapes. Orientation is shared state read by every placement and docking helper,
' so InternalAddDecision flips it briefly. Serialization wraps the base model xml with flowchart
' attributes, spacing, shapes, lines, groups and columns.
Option Strict On
Imports System.ComponentModel

Namespace FlowCharting

    ''' <summary>
    ''' Shapes, Lines, Grouping and suspension come from the base model class. This class adds
    ''' layout nodes, columns, orientation-aware placement and the flowchart xml format.
    ''' </summary>
    <ToolboxBitmap(GetType(Model), "model.gif"), LicenseProvider(GetType(LicenseProvider))> Public Class FlowChart

        ''' <summary>
        ''' Declared WithEvents so OnColumnInvalid and OnColumnAdded at the end of the class receive
        ''' this collection's events. The same instance is handed to the renderer, so both must be
        ''' replaced together, as the Columns setter does.
        ''' </summary>
        Private WithEvents mobjColumns As New Columns
        ''' <summary>
        ''' Installed as the control's Render in the constructor before the designer settings are
        ''' applied.
        ''' </summary>
        Private mobjFlowChartRender As New FlowChartRender
        ''' <summary>
        ''' False by default, so shapes keep the location computed when they are added until
        ''' DoLayout runs, or until a later change runs the layout with this flag on.
        ''' </summary>
        Private mblnAutoLayout As Boolean
        ''' <summary>
        ''' Read by placement (InternalAddProcess), docking (SetDocks, InternalAddToShapeLine),
        ''' multi-lines and layout. InternalAddDecision flips it briefly so the true branch goes on
        ''' the cross axis.
        ''' </summary>
        Private mintOrientation As Layouts.Layout.OrientationEnum = Layouts.Layout.OrientationEnum.Vertical
        ''' <summary>
        ''' Holds one node per shape, keyed by the shape key. The parent-child node links built by
        ''' InternalAddProcess are what LayoutFlow works from.
        ''' </summary>
        Private mobjInternalLayout As New Layouts.Layout
        ''' <summary>
        ''' Width is the gap used in a horizontal flow and Height the gap in a vertical one. For
        ''' example, a vertical child of a parent at Y=50 starts at Y=150.
        ''' </summary>
        Private mobjSpacing As New Size(200, 100)
        ''' <summary>
        ''' The column annotation under the pointer at the last mouse-down, or Nothing.
        ''' </summary>
        Private mobjMoveAnnotation As Annotation
        ''' <summary>
        ''' The column annotation under the pointer at the last mouse move. Each move compares
        ''' against it to raise enter and leave, and OnMouseUp reports to it.
        ''' </summary>
        Private mobjSelectAnnotation As Annotation

#Region "Constructors"

        ''' <summary>
        ''' Grid display and snapping are on by default. The custom renderer is wired to the shared
        ''' columns collection before InitializeComponent runs.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'Validate the license
            LicenseManager.IsValid(GetType(FlowShape))

            'Set some defaults
            Me.ShowGrid = True
            Me.AlignGrid = True

            'Use custom rendering
            Me.Render = mobjFlowChartRender
            mobjFlowChartRender.CustomRender = True
            ' The renderer gets the same Columns instance whose events the control handles, so
            ' column changes made through the control are what gets drawn.
            mobjFlowChartRender.Columns = mobjColumns

            ' The designer settings go to the flowchart renderer, so they come after it is set.
            InitializeComponent()

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Changing this flag moves nothing by itself. It only decides whether later Spacing,
        ''' Orientation, ColumnOrientation and AddProcess calls rerun the flow layout.
        ''' </summary>
        <Description("Determines whether a shape is automatically given a location when added to the flowchart."), Category("Behavior")> Public Overridable Property AutoLayout() As Boolean
            Get
                Return mblnAutoLayout
            End Get
            Set(ByVal Value As Boolean)
                mblnAutoLayout = Value
            End Set
        End Property

        <Description("Sets or returns the horizontal and vertical spacing between shapes as a size."), Category("Appearance")> Public Overridable Property Spacing() As Size
            Get
                Return mobjSpacing
            End Get
            Set(ByVal Value As Size)
                ' Shapes move only when AutoLayout is on. Otherwise the new spacing applies to
                ' shapes added afterwards and to the next DoLayout.
                mobjSpacing = Value
                DoAutoLayout()
            End Set
        End Property

        <Description("Sets or returns whether the flowchart is drawn vertically or horizontally."), Category("Behavior")> Public Overridable Property Orientation() As Layouts.Layout.OrientationEnum
            Get
                Return mintOrientation
            End Get
            Set(ByVal Value As Layouts.Layout.OrientationEnum)
                ' Existing shapes move only if AutoLayout is on. Existing lines keep their dock
                ' sides, because SetDocks runs only when a line is added.
                mintOrientation = Value
                DoAutoLayout()
            End Set
        End Property

        ''' <summary>
        ''' Separate from Orientation: this value is stored on the renderer and governs how columns
        ''' are drawn, not how shapes flow.
        ''' </summary>
        <Description("Sets or returns whether flwochart columns are drawn vertically or horizontally."), Category("Behavior")> Public Overridable Property ColumnOrientation() As Layouts.Layout.OrientationEnum
            Get
                Return mobjFlowChartRender.ColumnOrientation
            End Get
            Set(ByVal Value As Layouts.Layout.OrientationEnum)
                mobjFlowChartRender.ColumnOrientation = Value
                ' Realigns every existing column caption for the new orientation before the
                ' optional relayout.
                SetColumnDefaults(Value)
                DoAutoLayout()
            End Set
        End Property

        ''' <summary>
        ''' Replacing the layout does not carry nodes across. The new object must already hold a
        ''' node for every shape, or AddProcess throws because the parent node is missing.
        ''' </summary>
        <Description("Gets the internal layout object."), Browsable(False)> Public Property InternalLayout() As Layouts.Layout
            Get
                Return mobjInternalLayout
            End Get
            Set(ByVal Value As Layouts.Layout)
                mobjInternalLayout = Value
            End Set
        End Property

        <Description("Gets the columns array list."), Browsable(False)> Public Property Columns() As Columns
            Get
                Return mobjColumns
            End Get
            Set(ByVal Value As Columns)
                ' Reassigning the WithEvents field moves the column event handlers to the new
                ' collection. Pointing the renderer at it keeps the drawn and the stored columns
                ' the same.
                mobjColumns = Value
                mobjFlowChartRender.Columns = Value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Position follows the index rules of the columns collection. The model is rendered and
        ''' then drawn so the new column shows at once.
        ''' </summary>
        <Description("Adds a column to the flowchart.")> Public Overridable Function AddColumn(ByVal Position As Integer, ByVal Size As Integer) As Column
            Dim objColumn As New Column(Size)

            mobjColumns.Insert(Position, objColumn)

            'Force a redraw
            RenderModel()
            DrawModel()

            Return objColumn

        End Function

        ''' <summary>
        ''' Colour and caption are set before insertion, so the column is complete when it joins the
        ''' collection.
        ''' </summary>
        <Description("Adds a column to the flowchart.")> Public Overridable Function AddColumn(ByVal Position As Integer, ByVal Size As Integer, ByVal BackColor As Color, ByVal Text As String) As Column
            Dim objColumn As New Column(Size)

            objColumn.BackColor = BackColor
            objColumn.Annotation.Text = Text

            mobjColumns.Insert(Position, objColumn)

            'Force a redraw
            RenderModel()
            DrawModel()

            Return objColumn

        End Function

        <Description("Adds a column to the flowchart.")> Public Overridable Function AddColumn(ByVal Position As Integer, ByVal Column As Column) As Column
            mobjColumns.Insert(Position, Column)

            'Force a redraw
            RenderModel()
            DrawModel()

            Return Column

        End Function

        ''' <summary>
        ''' Appends at the end, unlike the positioned overloads.
        ''' </summary>
        <Description("Adds a column to the flowchart.")> Public Overridable Function AddColumn(ByVal Column As Column) As Column
            mobjColumns.Add(Column)

            'Force a redraw
            RenderModel()
            DrawModel()

            Return Column

        End Function

        ''' <summary>
        ''' Only size, back colour, border colour and border style are copied from the prototype.
        ''' The caption text comes from Text, and other caption settings of the prototype are not
        ''' copied.
        ''' </summary>
        <Description("Adds a column to the flowchart.")> Public Overridable Function AddColumn(ByVal Text As String, ByVal Prototype As Column) As Column
            Dim objColumn As New Column(Prototype.Size)

            With objColumn
                .Annotation.Text = Text
                .BackColor = Prototype.BackColor
                .BorderColor = Prototype.BorderColor
                .BorderStyle = Prototype.BorderStyle
            End With

            mobjColumns.Add(objColumn)

            'Force a redraw
            RenderModel()
            DrawModel()

            Return objColumn

        End Function

        ''' <summary>
        ''' Places the shape exactly at Location and creates no parent link in the layout tree,
        ''' unlike AddProcess.
        ''' </summary>
        <Description("Creates a new flowchart shape at the specified location.")> Public Overridable Function AddFlowShape(ByVal Key As Object, ByVal Location As Point, ByVal Type As FlowShape.FlowShapeType, ByVal Size As Size) As FlowShape
            Return InternalAddFlowShape(Key, Location, Type, Size, Nothing)
        End Function

        ''' <summary>
        ''' Size is passed as Nothing, which for the Size structure is an empty size.
        ''' InternalAddFlowShape ignores it when a prototype is given.
        ''' </summary>
        <Description("Creates a new flowchart shape at the specified location from a prototype flow shape .")> Public Overridable Function AddFlowShape(ByVal Key As Object, ByVal Location As Point, ByVal Type As FlowShape.FlowShapeType, ByVal ProtoType As FlowShape) As FlowShape
            Return InternalAddFlowShape(Key, Location, Type, Nothing, ProtoType)
        End Function

        ''' <summary>
        ''' Both checks are needed. The parent must be a chart shape and must also have a layout
        ''' node, because InternalAddProcess links the new node under it. This overload uses shape
        ''' type Process2 and a plain line.
        ''' </summary>
        <Description("Creates a new process shape at the specified location from a prototype flow shape .")> Public Overridable Function AddProcess(ByVal Key As Object, ByVal Parent As FlowShape, ByVal Size As Size) As Process
            If Shapes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Shape not found in flowchart. FlowShape could not be added.")
            End If

            If mobjInternalLayout.Nodes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Node was not found in layout. Node could not be added to layout.")
            End If

            Return InternalAddProcess(Key, Parent, FlowShape.FlowShapeType.Process2, Size, Nothing, Line.LineStyleEnum.Line)

        End Function

        ''' <summary>
        ''' Same preconditions. The new shape takes its appearance from ProtoType and its size is
        ''' ignored.
        ''' </summary>
        <Description("Creates a new process at the specified location from a prototype flow shape .")> Public Overridable Function AddProcess(ByVal Key As Object, ByVal Parent As FlowShape, ByVal ProtoType As FlowShape) As Process
            If Shapes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Shape not found in flowchart. FlowShape could not be added.")
            End If

            If mobjInternalLayout.Nodes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Node was not found in layout. Node could not be added to layout.")
            End If

            Return InternalAddProcess(Key, Parent, FlowShape.FlowShapeType.Process2, Nothing, ProtoType, Line.LineStyleEnum.Line)

        End Function

        <Description("Creates a new flowchart shape at the specified location from a prototype flow shape .")> Public Overridable Function AddProcess(ByVal Key As Object, ByVal Parent As FlowShape, ByVal Type As FlowShape.FlowShapeType, ByVal Size As Size, ByVal LineStyle As Line.LineStyleEnum) As Process
            If Shapes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Shape not found in flowchart. FlowShape could not be added.")
            End If

            If mobjInternalLayout.Nodes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Node was not found in layout. Node could not be added to layout.")
            End If

            Return InternalAddProcess(Key, Parent, Type, Size, Nothing, LineStyle)

        End Function

        ''' <summary>
        ''' Rejects a null parent with its own message before the collection checks read Parent.Key.
        ''' </summary>
        <Description("Creates a new flowchart shape at the specified location from a prototype flow shape .")> Public Overridable Function AddProcess(ByVal Key As Object, ByVal Parent As FlowShape, ByVal Type As FlowShape.FlowShapeType, ByVal ProtoType As FlowShape, ByVal LineStyle As Line.LineStyleEnum) As Process

            If Parent Is Nothing Then Throw New Exception("Parent Shape is a null reference. FlowShape could not be added.")

            If Shapes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Shape not found in flowchart. FlowShape could not be added.")
            End If

            If mobjInternalLayout.Nodes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Node was not found in layout. Node could not be added to layout.")
            End If

            Return InternalAddProcess(Key, Parent, Type, Nothing, ProtoType, LineStyle)

        End Function

        ''' <summary>
        ''' Shape-to-shape line. Dock sides are set from Orientation, then SetAutoDocks turns the
        ''' line into an elbow when the two shapes do not overlap on the cross axis.
        ''' </summary>
        <Description("Creates a new flowline between two existing flowshapes.")> Public Overridable Function AddFlowLine(ByVal Key As Object, ByVal Parent As FlowShape, ByVal Child As FlowShape, ByVal LineStyle As Line.LineStyleEnum) As FlowLine

            If Shapes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Shape not found in flowchart. FlowLine could not be added.")
            End If

            If Shapes.ContainsKey(Child.Key) = False Then
                Throw New Exception("Child Shape not found in flowchart. FlowLine could not be added")
            End If

            Dim objLine As New FlowLine(Parent, Child, LineStyle)
            Lines.Add(Key, CType(objLine, Line))

            'Set the start and end docks
            SetDocks(objLine)

            'Set the autodocks so the ends always connect to the appropriate shape
            SetAutoDocks(objLine)

            Return objLine

        End Function

        ''' <summary>
        ''' Appearance comes from ProtoType, but dock sides are still recomputed from the current
        ''' orientation.
        ''' </summary>
        <Description("Creates a new flowline between two existing flowshapes.")> Public Overridable Function AddFlowLine(ByVal Key As Object, ByVal Parent As FlowShape, ByVal Child As FlowShape, ByVal ProtoType As FlowLine) As FlowLine
            If Shapes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Shape not found in flowchart. FlowLine could not be added.")
            End If

            If Shapes.ContainsKey(Child.Key) = False Then
                Throw New Exception("Child Shape not found in flowchart. FlowLine could not be added.")
            End If

            Dim objLine As New FlowLine(Parent, Child, ProtoType)
            Lines.Add(Key, CType(objLine, Line))

            'Set the start and end docks
            SetDocks(objLine)

            'Set the autodocks so the ends always connect to the appropriate shape
            SetAutoDocks(objLine)

            Return objLine

        End Function

        <Description("Creates a new flowline between two existing flowshapes.")> Public Overridable Function AddFlowLine(ByVal Key As Object, ByVal Parent As FlowShape, ByVal Child As FlowShape, ByVal LineStyle As Line.LineStyleEnum, ByVal Text As String) As FlowLine

            If Shapes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Shape not found in flowchart. FlowLine could not be added.")
            End If

            If Shapes.ContainsKey(Child.Key) = False Then
                Throw New Exception("Child Shape not found in flowchart. FlowLine could not be added")
            End If

            Dim objLine As New FlowLine(Parent, Child, LineStyle)
            Lines.Add(Key, CType(objLine, Line))

            'Set the start and end docks
            SetDocks(objLine)

            'Set the autodocks so the ends always connect to the appropriate shape
            SetAutoDocks(objLine)

            ' The caption is applied only after the docks and any elbow are in place.
            objLine.Text = Text

            Return objLine

        End Function

        <Description("Creates a new flowline between two existing flowshapes.")> Public Overridable Function AddFlowLine(ByVal Key As Object, ByVal Parent As FlowShape, ByVal Child As FlowShape, ByVal ProtoType As FlowLine, ByVal Text As String) As FlowLine

            If Shapes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Shape not found in flowchart. FlowLine could not be added.")
            End If

            If Shapes.ContainsKey(Child.Key) = False Then
                Throw New Exception("Child Shape not found in flowchart. FlowLine could not be added.")
            End If

            Dim objLine As New FlowLine(Parent, Child, ProtoType)
            Lines.Add(Key, CType(objLine, Line))

            'Set the start and end docks
            SetDocks(objLine)

            'Set the autodocks so the ends always connect to the appropriate shape
            SetAutoDocks(objLine)

            objLine.Text = Text

            Return objLine

        End Function

        ''' <summary>
        ''' Line from a shape to an existing line. SetFlowLineDocks is used instead of SetAutoDocks,
        ''' so the middle pivot is anchored to the starting shape rather than placed from two
        ''' shapes.
        ''' </summary>
        <Description("Creates a new flowline between an existing flowshape and flowline.")> Public Overridable Function AddFlowLine(ByVal Key As Object, ByVal FlowShape As FlowShape, ByVal FlowLine As FlowLine, ByVal LineStyle As Line.LineStyleEnum) As FlowLine

            If Shapes.ContainsKey(FlowShape.Key) = False Then
                Throw New Exception("Flow Shape not found in flowchart. FlowLine could not be added.")
            End If

            If Lines.ContainsKey(FlowLine.Key) = False Then
                Throw New Exception("Flow Line not found in flowchart. FlowLine could not be added.")
            End If

            Dim objLine As New FlowLine(FlowShape, FlowLine, LineStyle)
            Lines.Add(Key, CType(objLine, Line))

            'Set the start and end docks
            SetDocks(objLine)

            'Set the middle pivot relative to the flow shape
            SetFlowLineDocks(objLine)

            Return objLine

        End Function

        <Description("Creates a new flowline between an existing flowshape and flowline.")> Public Overridable Function AddFlowLine(ByVal Key As Object, ByVal FlowShape As FlowShape, ByVal FlowLine As FlowLine, ByVal ProtoType As FlowLine) As FlowLine

            If Shapes.ContainsKey(FlowShape.Key) = False Then
                Throw New Exception("Flow Shape not found in flowchart. FlowLine could not be added.")
            End If

            If Lines.ContainsKey(FlowLine.Key) = False Then
                Throw New Exception("Flow Line not found in flowchart. FlowLine could not be added.")
            End If

            Dim objLine As New FlowLine(FlowShape, FlowLine, ProtoType)
            Lines.Add(Key, CType(objLine, Line))

            'Set the start and end docks
            SetDocks(objLine)

            'Set the middle pivot relative to the flow shape
            SetFlowLineDocks(objLine)

            Return objLine

        End Function

        ''' <summary>
        ''' Line from a shape to a free point, docked and given an elbow the same way as a line to a
        ''' line.
        ''' </summary>
        <Description("Creates a new flowline between an existing flowshape and flowline.")> Public Overridable Function AddFlowLine(ByVal Key As Object, ByVal FlowShape As FlowShape, ByVal Location As Point, ByVal LineStyle As Line.LineStyleEnum) As FlowLine

            If Shapes.ContainsKey(FlowShape.Key) = False Then
                Throw New Exception("Flow Shape not found in flowchart. FlowLine could not be added.")
            End If

            Dim objLine As New FlowLine(FlowShape, Location, LineStyle)
            Lines.Add(Key, CType(objLine, Line))

            'Set the start and end docks
            SetDocks(objLine)

            'Set the middle pivot relative to the flow shape
            SetFlowLineDocks(objLine)

            Return objLine

        End Function

        <Description("Creates a new flowline between an existing flowshape and flowline.")> Public Overridable Function AddFlowLine(ByVal Key As Object, ByVal FlowShape As FlowShape, ByVal Location As Point, ByVal ProtoType As FlowLine) As FlowLine

            If Shapes.ContainsKey(FlowShape.Key) = False Then
                Throw New Exception("Flow Shape not found in flowchart. FlowLine could not be added.")
            End If

            Dim objLine As New FlowLine(FlowShape, Location, ProtoType)
            Lines.Add(Key, CType(objLine, Line))

            'Set the start and end docks
            SetDocks(objLine)

            'Set the middle pivot relative to the flow shape
            SetFlowLineDocks(objLine)

            Return objLine

        End Function

        ''' <summary>
        ''' Point-to-point line. If its first pivot carries no shape, SetFlowLineDocks returns at
        ''' once and only the dock sides from SetDocks apply.
        ''' </summary>
        <Description("Creates a new flowline between an existing flowshape and flowline.")> Public Overridable Function AddFlowLine(ByVal Key As Object, ByVal StartLocation As Point, ByVal EndLocation As Point, ByVal LineStyle As Line.LineStyleEnum) As FlowLine
            Dim objLine As New FlowLine(StartLocation, EndLocation, LineStyle)
            Lines.Add(Key, CType(objLine, Line))

            'Set the start and end docks
            SetDocks(objLine)

            'Set the middle pivot relative to the flow shape
            SetFlowLineDocks(objLine)

            Return objLine

        End Function

        <Description("Creates a new flowline between an existing flowshape and flowline.")> Public Overridable Function AddFlowLine(ByVal Key As Object, ByVal StartLocation As Point, ByVal EndLocation As Point, ByVal ProtoType As FlowLine) As FlowLine
            Dim objLine As New FlowLine(StartLocation, EndLocation, ProtoType)
            Lines.Add(Key, CType(objLine, Line))

            'Set the start and end docks
            SetDocks(objLine)

            'Set the middle pivot relative to the flow shape
            SetFlowLineDocks(objLine)

            Return objLine

        End Function

        ''' <summary>
        ''' All loop overloads share InternalAddToShapeLine. An Outdent of 0 means one grid step
        ''' beyond the end with the smaller Left (vertical flow) or smaller Top (horizontal flow),
        ''' snapped to the grid.
        ''' </summary>
        <Description("Creates a new loop line between two existing flowshapes.")> Public Overridable Function AddLoop(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal ToShape As FlowShape) As FlowLine

            'Call the internal Add to Shape Line Method
            If Shapes.ContainsKey(FromShape.Key) = False Then
                Throw New Exception("From Shape was not found in flowchart. FlowLine could not be added.")
            End If

            If Shapes.ContainsKey(ToShape.Key) = False Then
                Throw New Exception("To Shape was not found in flowchart. FlowLine could not be added.")
            End If

            ' An empty Text means no caption, because InternalAddToShapeLine sets Text only when
            ' it is non-empty.
            Return InternalAddToShapeLine(Key, FromShape, ToShape, Nothing, "", 0)

        End Function

        <Description("Creates a new loop line between two existing flowshapes.")> Public Overridable Function AddLoop(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal ToShape As FlowShape, ByVal Text As String) As FlowLine

            'Call the internal Add to Shape Line Method
            If Shapes.ContainsKey(FromShape.Key) = False Then
                Throw New Exception("From Shape was not found in flowchart. FlowLine could not be added.")
            End If

            If Shapes.ContainsKey(ToShape.Key) = False Then
                Throw New Exception("To Shape was not found in flowchart. FlowLine could not be added.")
            End If

            Return InternalAddToShapeLine(Key, FromShape, ToShape, Nothing, Text, 0)

        End Function

        ''' <summary>
        ''' A non-zero Outdent is subtracted as given, with no grid snapping. For example, a from
        ''' shape at X=130 with Outdent 40 in a vertical flow gives a return run at X=90.
        ''' </summary>
        <Description("Creates a new loop line between two existing flowshapes.")> Public Overridable Function AddLoop(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal ToShape As FlowShape, ByVal Outdent As Integer) As FlowLine

            'Call the internal Add to Shape Line Method
            If Shapes.ContainsKey(FromShape.Key) = False Then
                Throw New Exception("From Shape was not found in flowchart. FlowLine could not be added.")
            End If

            If Shapes.ContainsKey(ToShape.Key) = False Then
                Throw New Exception("To Shape was not found in flowchart. FlowLine could not be added.")
            End If

            Return InternalAddToShapeLine(Key, FromShape, ToShape, Nothing, "", Outdent)

        End Function

        <Description("Creates a new loop line between two existing flowshapes.")> Public Overridable Function AddLoop(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal ToShape As FlowShape, ByVal Text As String, ByVal Outdent As Integer) As FlowLine

            'Call the internal Add to Shape Line Method
            If Shapes.ContainsKey(FromShape.Key) = False Then
                Throw New Exception("From Shape was not found in flowchart. FlowLine could not be added.")
            End If

            If Shapes.ContainsKey(ToShape.Key) = False Then
                Throw New Exception("To Shape was not found in flowchart. FlowLine could not be added.")
            End If

            Return InternalAddToShapeLine(Key, FromShape, ToShape, Nothing, Text, Outdent)

        End Function

        ''' <summary>
        ''' Loop to a line: the route ends level with the target line's middle pivot instead of a
        ''' shape's middle, and the last pivot keeps its original dock.
        ''' </summary>
        <Description("Creates a new loop line between an existing flowshape and flowline.")> Public Overridable Function AddLoop(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal ToLine As FlowLine) As FlowLine

            'Call the internal Add to Shape Line Method
            If Shapes.ContainsKey(FromShape.Key) = False Then
                Throw New Exception("From Shape was not found in flowchart. FlowLine could not be added.")
            End If

            If Lines.ContainsKey(ToLine.Key) = False Then
                Throw New Exception("To Line was not found in flowchart. FlowLine could not be added.")
            End If

            Return InternalAddToShapeLine(Key, FromShape, Nothing, ToLine, "", 0)

        End Function

        <Description("Creates a new loop line between an existing flowshape and flowline.")> Public Overridable Function AddLoop(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal ToLine As FlowLine, ByVal Text As String) As FlowLine

            'Call the internal Add to Shape Line Method
            If Shapes.ContainsKey(FromShape.Key) = False Then
                Throw New Exception("From Shape was not found in flowchart. FlowLine could not be added.")
            End If

            If Lines.ContainsKey(ToLine.Key) = False Then
                Throw New Exception("To Line was not found in flowchart. FlowLine could not be added.")
            End If

            Return InternalAddToShapeLine(Key, FromShape, Nothing, ToLine, Text, 0)

        End Function

        <Description("Creates a new loop line between an existing flowshape and flowline.")> Public Overridable Function AddLoop(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal ToLine As FlowLine, ByVal Outdent As Integer) As FlowLine

            'Call the internal Add to Shape Line Method
            If Shapes.ContainsKey(FromShape.Key) = False Then
                Throw New Exception("From Shape was not found in flowchart. FlowLine could not be added.")
            End If

            If Lines.ContainsKey(ToLine.Key) = False Then
                Throw New Exception("To Line was not found in flowchart. FlowLine could not be added.")
            End If

            Return InternalAddToShapeLine(Key, FromShape, Nothing, ToLine, "", Outdent)

        End Function

        <Description("Creates a new loop line between an existing flowshape and flowline.")> Public Overridable Function AddLoop(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal ToLine As FlowLine, ByVal Text As String, ByVal Outdent As Integer) As FlowLine

            'Call the internal Add to Shape Line Method
            If Shapes.ContainsKey(FromShape.Key) = False Then
                Throw New Exception("From Shape was not found in flowchart. FlowLine could not be added.")
            End If

            If Lines.ContainsKey(ToLine.Key) = False Then
                Throw New Exception("To Line was not found in flowchart. FlowLine could not be added.")
            End If

            Return InternalAddToShapeLine(Key, FromShape, Nothing, ToLine, Text, Outdent)

        End Function

        ''' <summary>
        ''' Creates a new decision shape under Parent, then its false and true branch shapes. A
        ''' Nothing DecisionKey gets a generated key.
        ''' </summary>
        <Description("Adds a decision to the current flowchart.")> Public Overridable Function AddDecision(ByVal Parent As FlowShape, ByVal DecisionKey As Object, ByVal Size As Size, ByVal TrueShapeKey As Object, ByVal TrueShapeType As FlowShape.FlowShapeType, ByVal FalseShapeKey As Object, ByVal FalseShapeType As FlowShape.FlowShapeType) As Decision
            If Shapes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Shape not found in flowchart. Decision could not be added.")
            End If

            Return InternalAddDecision(Parent, Nothing, DecisionKey, Size, Nothing, TrueShapeKey, TrueShapeType, FalseShapeKey, FalseShapeType)

        End Function

        <Description("Adds a decision to the current flowchart.")> Public Overridable Function AddDecision(ByVal Parent As FlowShape, ByVal DecisionKey As Object, ByVal Prototype As FlowShape, ByVal TrueShapeKey As Object, ByVal TrueShapeType As FlowShape.FlowShapeType, ByVal FalseShapeKey As Object, ByVal FalseShapeType As FlowShape.FlowShapeType) As Decision

            If Shapes.ContainsKey(Parent.Key) = False Then
                Throw New Exception("Parent Shape not found in flowchart. Decision could not be added.")
            End If

            Return InternalAddDecision(Parent, Nothing, DecisionKey, Nothing, Prototype, TrueShapeKey, TrueShapeType, FalseShapeKey, FalseShapeType)

        End Function

        ''' <summary>
        ''' Reuses an existing DecisionShape and adds only the two branches. DecisionLine is left
        ''' unset on the result in this case.
        ''' </summary>
        <Description("Adds a decision to the current flowchart.")> Public Overridable Function AddDecision(ByVal DecisionShape As FlowShape, ByVal Size As Size, ByVal TrueShapeKey As Object, ByVal TrueShapeType As FlowShape.FlowShapeType, ByVal FalseShapeKey As Object, ByVal FalseShapeType As FlowShape.FlowShapeType) As Decision

            If Shapes.ContainsKey(DecisionShape.Key) = False Then
                Throw New Exception("Decision Shape not found in flowchart. Decision could not be added.")
            End If

            Return InternalAddDecision(Nothing, DecisionShape, Nothing, Size, Nothing, TrueShapeKey, TrueShapeType, FalseShapeKey, FalseShapeType)

        End Function

        <Description("Adds a decision to the current flowchart.")> Public Overridable Function AddDecision(ByVal DecisionShape As FlowShape, ByVal Prototype As FlowShape, ByVal TrueShapeKey As Object, ByVal TrueShapeType As FlowShape.FlowShapeType, ByVal FalseShapeKey As Object, ByVal FalseShapeType As FlowShape.FlowShapeType) As Decision
            If Shapes.ContainsKey(DecisionShape.Key) = False Then
                Throw New Exception("Decision Shape not found in flowchart. Decision could not be added.")
            End If

            Return InternalAddDecision(Nothing, DecisionShape, Nothing, Nothing, Prototype, TrueShapeKey, TrueShapeType, FalseShapeKey, FalseShapeType)

        End Function

        ''' <summary>
        ''' Fans out from one shape into Branches separate lines. Fewer than 2 branches is rejected,
        ''' and without a Spacing argument the chart's Spacing is used.
        ''' </summary>
        <Description("Creates a new multi line to an existing flowshape.")> Public Overridable Function AddMultiLine(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal Branches As Integer) As Lines
            If Shapes.ContainsKey(FromShape.Key) = False Then
                Throw New Exception("From Shape was not found in flowchart. FlowLine could not be added.")
            End If

            If Branches < 2 Then
                Throw New Exception("A multiline requires at least 2 branches")
            End If

            ' Passing Nothing gives an empty Size, which InternalAddMultiLine replaces with the
            ' chart Spacing.
            Return InternalAddMultiLine(Key, FromShape, Branches, Nothing)
        End Function

        <Description("Creates a new multi line to an existing flowshape.")> Public Overridable Function AddMultiLine(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal Branches As Integer, ByVal Spacing As Size) As Lines
            If Shapes.ContainsKey(FromShape.Key) = False Then
                Throw New Exception("From Shape was not found in flowchart. FlowLine could not be added.")
            End If

            If Branches < 2 Then
                Throw New Exception("A multiline requires at least 2 branches")
            End If

            Return InternalAddMultiLine(Key, FromShape, Branches, Spacing)
        End Function

        ''' <summary>
        ''' Runs the flow layout even when AutoLayout is off.
        ''' </summary>
        <Description("Performs a flow layout of the flowchart.")> Public Overridable Sub DoLayout()
            DoAutoLayout(True)
        End Sub

#End Region

#Region "Events"

        ''' <summary>
        ''' Every shape added to the chart gets a layout node under the same key before the base
        ''' event is raised. AddProcess relies on this when it checks Nodes for the parent.
        ''' </summary>
        <Description("Raises the shapes ShapeAdd event")> Protected Overrides Sub OnShapeAdded(ByVal sender As Object)
            Dim objShape As Shape = DirectCast(sender, Shape)

            'Add to the layout
            mobjInternalLayout.Nodes.Add(objShape.Key, objShape)

            'Raise the event in the base class
            MyBase.OnShapeAdded(sender)

        End Sub

        ''' <summary>
        ''' Takes the shape out of the layout tree before the base raises ShapeRemoved. References
        ''' to it as a child are removed first, then its own node.
        ''' </summary>
        <Description("Raises the shapes ShapeRemoved event")> Protected Overrides Sub OnShapeRemoved(ByVal sender As Object)
            Dim objShape As Shape = DirectCast(sender, Shape)

            'Remove from all child nodes and the layout
            Dim objEntry As DictionaryEntry
            Dim objNode As Layouts.Node
            Dim objEnumerator As IDictionaryEnumerator = mobjInternalLayout.Nodes.GetEnumerator

            ' Removing entries from each node's ChildNodes during the enumeration changes only
            ' those child collections, not the Nodes dictionary being enumerated.
            Do While objEnumerator.MoveNext
                objEntry = CType(objEnumerator.Current, DictionaryEntry)
                objNode = DirectCast(objEntry.Value, Layouts.Node)

                If objNode.ChildNodes.ContainsKey(objShape.Key) Then
                    objNode.ChildNodes.Remove(objShape.Key)
                End If
            Loop

            If mobjInternalLayout.Nodes.ContainsKey(objShape.Key) Then mobjInternalLayout.Nodes.Remove(objShape.Key)

            'Raise the event in the base class
            MyBase.OnShapeRemoved(sender)

        End Sub

        ''' <summary>
        ''' Serialize with no argument includes children. Passing False writes only the Model
        ''' element with the flowchart attributes and spacing.
        ''' </summary>
        <Description("Serializes the model as xml.")> Public Overrides Function Serialize() As String
            Return InternalSerialize("", True)
        End Function

        <Description("Serializes the model as xml.")> Public Overrides Function Serialize(ByVal Children As Boolean) As String
            Return InternalSerialize("", Children)
        End Function

        ''' <summary>
        ''' With Children True, all shapes, lines and columns are replaced by those in the xml.
        ''' </summary>
        <Description("Deserializes xml as a new model.")> Public Overrides Sub DeSerialize(ByVal XML As String)
            InternalDeSerialize(XML, True)
        End Sub

        <Description("Deserializes xml as a new model.")> Public Overloads Sub DeSerialize(ByVal XML As String, ByVal Children As Boolean)
            InternalDeSerialize(XML, Children)
        End Sub

        ''' <summary>
        ''' Writes the full document, children included, to Path; the returned xml string is not
        ''' used.
        ''' </summary>
        <Description("Saves the model to the path and filename specified.")> Public Overrides Sub SaveModel(ByVal Path As String)
            InternalSerialize(Path, True)
        End Sub

        <Description("Opens a new model from the path specified.")> Public Overrides Sub LoadModel(ByVal Path As String)
            'Load and render the model
            Dim objXML As New Xml.XmlDocument
            ' With no resolver, external references in the file are not fetched while it loads.
            objXML.XmlResolver = Nothing

            objXML.Load(Path)
            ' Rendering and model updates are suspended around deserialization, and the control is
            ' refreshed once at the end.
            Render.SuspendRender()
            SuspendModel()
            Me.DeSerialize(objXML.OuterXml, True)
            ResumeModel()
            Refresh()

        End Sub

        ''' <summary>
        ''' Clearing the shapes collection also empties the layout nodes so that no node outlives
        ''' its shape. Clears raised by other senders leave the layout as it is.
        ''' </summary>
        <Description("Raises the Cleared event in the base class.")> Protected Overrides Sub OnCleared(ByVal sender As Object)

            'Clear the contained layouts
            If TypeOf sender Is Shapes Then mobjInternalLayout.Nodes.Clear()
            MyBase.OnCleared(sender)

        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' Column captions are hit-tested in model coordinates, so the mouse point is converted
            ' first. Only column annotations are found here.
            Dim objAnnotation As Annotation = GetAnnotation(PointToModel(e))

            If objAnnotation IsNot Nothing Then
                OnAnnotationMouseDown(objAnnotation, e)
                ' An editable caption becomes the edit target and editing starts at the click
                ' point. A click off every caption ends any edit in progress.
                If objAnnotation.AllowEdit Then
                    EditAnnotation = objAnnotation
                    StartAnnotationEdit(PointToModel(e))
                End If
            Else
                StopAnnotationEdit()
                EditAnnotation = Nothing
            End If

            ' Stored even when Nothing, so it always reflects the latest mouse-down.
            mobjMoveAnnotation = objAnnotation
            MyBase.OnMouseDown(e)

        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)

            Dim objAnnotation As Annotation = GetAnnotation(PointToModel(e))

            ' Leave for the previous caption is raised before Enter for the new one. Moving
            ' straight from caption A to caption B raises Leave(A) then Enter(B); moving within A
            ' raises neither.
            If mobjSelectAnnotation IsNot Nothing Then
                If mobjSelectAnnotation IsNot objAnnotation Then OnAnnotationLeave(mobjSelectAnnotation, e)
            End If

            If objAnnotation IsNot Nothing Then
                If objAnnotation IsNot mobjSelectAnnotation Then OnAnnotationEnter(objAnnotation, e)
            End If

            ' Updated on every move, including to Nothing when the pointer leaves all captions.
            mobjSelectAnnotation = objAnnotation

            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' Uses the caption found at the last mouse move, not a fresh hit test at the release
            ' point.
            If mobjSelectAnnotation IsNot Nothing Then OnAnnotationMouseUp(mobjSelectAnnotation, e)
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            ' The base handles the resize first, then the visible area is rendered again.
            ' DisplayRectangle's Left and Top are zero or negative when scrolled, so their
            ' absolute values give the scroll offset. For example, a view scrolled 300 to the
            ' right renders from X=300 across the control's width.
            MyBase.OnResize(e)

            'Recorrect the model location and draw
            Dim objRectangle As New Rectangle(Math.Abs(DisplayRectangle.Left), Math.Abs(DisplayRectangle.Top), Width, Height)

            'Render and Draw
            RenderModel(objRectangle)
            DrawModel()

        End Sub

#End Region

#Region "Private Members"

        ''' <summary>
        ''' Starts from the base model xml without children, renames its Class attribute and adds
        ''' the flowchart fields to the same Model element, which is where InternalDeSerialize reads
        ''' them back.
        ''' </summary>
        Private Function InternalSerialize(ByVal Path As String, ByVal Children As Boolean) As String

            Dim objOutput As New Xml.XmlDocument
            objOutput.LoadXml(MyBase.Serialize(False))

            'Select the model node and set the type
            Dim objNode As Xml.XmlNode = objOutput.SelectSingleNode("//Model")
            objNode.Attributes.GetNamedItem("Class").Value = "Flowchart"

            'Write the model properties
            Dim objProperty As Xml.XmlAttribute
            Dim objElement As Xml.XmlElement

            '<Model AutoLayout="True" />
            objProperty = objOutput.CreateAttribute("AutoLayout")
            ' CInt of a Boolean gives -1 for True and 0 for False, so True is written as "-1".
            ' CBool in InternalDeSerialize turns "-1" back into True.
            objProperty.Value = CInt(mblnAutoLayout).ToString
            objNode.Attributes.Append(objProperty)

            '<Model Orientation="Landscape />
            objProperty = objOutput.CreateAttribute("Orientation")
            ' The orientation is stored as the enum's integer value and cast back to the enum on
            ' load.
            objProperty.Value = CInt(mintOrientation).ToString
            objNode.Attributes.Append(objProperty)

            '<Spacing Width="" Height="" />
            objElement = objOutput.CreateElement("Spacing")
            objElement.SetAttribute("Width", mobjSpacing.Width.ToString)
            objElement.SetAttribute("Height", mobjSpacing.Height.ToString)
            objNode.AppendChild(objElement)

            ' Children are appended as raw xml in the order shapes, lines, grouping, columns.
            ' InternalDeSerialize finds each block by its element name, not by its position.
            If Children Then

                'Append the child xml
                objNode.InnerXml &= SerializeShapes()
                objNode.InnerXml &= SerializeLines()
                objNode.InnerXml &= Grouping.Serialize
                objNode.InnerXml &= mobjColumns.Serialize

            End If

            ' An empty Path means serialize only; otherwise the whole document is also saved to
            ' the file. Either way only the Model element's xml is returned.
            If Path <> "" Then
                objOutput.Save(Path)
            End If

            Return objNode.OuterXml

        End Function

        Private Sub InternalDeSerialize(ByVal XML As String, ByVal Children As Boolean)

            Dim objOutput As New Xml.XmlDocument
            objOutput.XmlResolver = Nothing
            objOutput.LoadXml(XML)

            ' Model must be the document element, because this relative path does not search
            ' deeper.
            Dim objModel As Xml.XmlNode = objOutput.SelectSingleNode("./Model")

            'Set the model properties
            If objModel.Attributes.GetNamedItem("AutoLayout") IsNot Nothing Then mblnAutoLayout = CBool(objModel.Attributes.GetNamedItem("AutoLayout").InnerText)
            ' A missing attribute leaves the current value in place, so xml without these
            ' attributes keeps this control's AutoLayout and Orientation.
            If objModel.Attributes.GetNamedItem("Orientation") IsNot Nothing Then mintOrientation = CType(CInt(objModel.Attributes.GetNamedItem("Orientation").Value), Layouts.Layout.OrientationEnum)

            'Get the spacing
            Dim objNode As Xml.XmlNode
            objNode = objModel.SelectSingleNode("./Spacing")
            ' When a Spacing element is present, both its Width and Height attributes must be
            ' present.
            If objNode IsNot Nothing Then mobjSpacing = New Size(CInt(objNode.Attributes.GetNamedItem("Width").Value), CInt(objNode.Attributes.GetNamedItem("Height").Value))

            'Set the children
            If Children Then
                ' Existing shapes, lines and columns are cleared first. With Children True, the
                ' Shapes, Lines and Columns blocks must each be present in the xml.
                Shapes.Clear()
                Lines.Clear()
                Columns.Clear()

                'Get the shapes
                objNode = objOutput.SelectSingleNode("//Shapes")
                ' Shapes are loaded before lines because DeserializeLines resolves line ends
                ' against the Shapes collection.
                DeserializeShapes(objNode.OuterXml)

                'Get the lines
                objNode = objOutput.SelectSingleNode("//Lines")
                DeserializeLines(objNode.OuterXml, Shapes)

                objNode = objOutput.SelectSingleNode("//Columns")
                ' Assigned through the Columns property so the renderer and the WithEvents
                ' handlers switch to the loaded collection.
                Columns = New Columns(objNode.OuterXml)

            End If

            'DeSerialize the model properties and custom properties
            MyBase.DeSerialize(XML, False)

        End Sub

        ''' <summary>
        ''' Builds a Shapes wrapper whose content is each shape's own xml, written with its
        ''' dictionary key. Every entry must be a FlowShape or the DirectCast fails.
        ''' </summary>
        Private Function SerializeShapes() As String

            Dim objShape As DictionaryEntry
            Dim xmlNode As Xml.XmlElement

            Dim objBuilder As New System.Text.StringBuilder
            Dim xmlDoc As New Xml.XmlDocument

            xmlNode = xmlDoc.CreateElement("Shapes")
            Dim objShapes As IDictionaryEnumerator = Shapes.GetEnumerator

            While objShapes.MoveNext
                objShape = CType(objShapes.Current, DictionaryEntry)
                objBuilder.Append(DirectCast(objShape.Value, FlowShape).Serialize(objShape.Key))
            End While

            xmlNode.InnerXml = objBuilder.ToString
            xmlDoc.AppendChild(xmlNode)

            Return xmlDoc.OuterXml.ToString

        End Function

        ''' <summary>
        ''' Each child element becomes a FlowShape, added with its stored key and z-order. A missing
        ''' Shapes element adds nothing.
        ''' </summary>
        Private Sub DeserializeShapes(ByVal XML As String)

            Dim objShape As FlowShape
            Dim xmlShape As Xml.XmlNode

            Dim xmlDoc As New Xml.XmlDocument
            xmlDoc.LoadXml(XML)

            Dim xmlNode As Xml.XmlNode = xmlDoc.SelectSingleNode("//Shapes")

            If xmlNode IsNot Nothing Then
                For Each xmlShape In xmlNode.ChildNodes
                    objShape = New FlowShape(xmlShape.OuterXml)
                    Shapes.Add(objShape.Key, objShape, objShape.Zorder)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Same wrapping pattern for lines; every entry must be a FlowLine.
        ''' </summary>
        Private Function SerializeLines() As String

            Dim objLine As DictionaryEntry
            Dim xmlNode As Xml.XmlElement

            Dim objBuilder As New System.Text.StringBuilder
            Dim xmlDoc As New Xml.XmlDocument

            xmlNode = xmlDoc.CreateElement("Lines")
            Dim objLines As IDictionaryEnumerator = Lines.GetEnumerator

            While objLines.MoveNext
                objLine = CType(objLines.Current, DictionaryEntry)
                objBuilder.Append(DirectCast(objLine.Value, FlowLine).Serialize(objLine.Key))
            End While

            xmlNode.InnerXml = objBuilder.ToString
            xmlDoc.AppendChild(xmlNode)

            Return xmlDoc.OuterXml

        End Function

        ''' <summary>
        ''' Each line is built against the given shapes and added under its own key. Reconnect runs
        ''' only after every line has been added, so it sees all of them. The function returns no
        ''' value.
        ''' </summary>
        Private Function DeserializeLines(ByVal XML As String, ByVal Shapes As Shapes) As String

            Dim objLine As FlowLine

            Dim objXML As New Xml.XmlDocument
            objXML.LoadXml(XML)

            Dim objNodes As Xml.XmlNode
            objNodes = objXML.SelectSingleNode("//Lines")

            Dim objNode As Xml.XmlNode
            If objNodes IsNot Nothing Then
                For Each objNode In objNodes.ChildNodes
                    objLine = New FlowLine(objNode.OuterXml, Shapes)
                    Lines.Add(objLine.Key, objLine)
                Next
            End If

            Lines.Reconnect(XML, Shapes)

        End Function

        ''' <summary>
        ''' Without a prototype, the shape is built from Type, the control's Font and Size; with
        ''' one, Size is ignored. Location is set after construction, and once the shape is added,
        ''' OnShapeAdded gives it a layout node.
        ''' </summary>
        Private Function InternalAddFlowShape(ByVal Key As Object, ByVal Location As Point, ByVal Type As FlowShape.FlowShapeType, ByVal Size As Size, ByVal Prototype As FlowShape) As FlowShape
            Dim objFlowShape As FlowShape

            'Calculate the size and set the locations
            If Prototype Is Nothing Then
                objFlowShape = New FlowShape(Type, Font, Size.Width, Size.Height)
            Else
                objFlowShape = New FlowShape(Type, Prototype)
            End If
            objFlowShape.Location = Location

            Shapes.Add(Key, objFlowShape)

            'Force a redraw
            objFlowShape.Invalidate()

            Return objFlowShape

        End Function

        'Internal method to handle adding a line and shape to a layout
        Private Function InternalAddProcess(ByVal Key As Object, ByVal Parent As FlowShape, ByVal Type As FlowShape.FlowShapeType, ByVal Size As Size, ByVal ProtoType As FlowShape, ByVal LineStyle As Line.LineStyleEnum) As Process

            'Calculate the next location from the parent location and the spacing
            Dim objLocation As System.Drawing.Point
            ' Example with spacing (200,100) and the parent at (100,50): a vertical flow gives
            ' (100,150), a horizontal flow gives (300,50).
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                objLocation = New System.Drawing.Point(Parent.Location.X, Parent.Location.Y + mobjSpacing.Height)
            Else
                objLocation = New System.Drawing.Point(Parent.Location.X + mobjSpacing.Width, Parent.Location.Y)
            End If

            'Add the shape
            Dim objFlowShape As FlowShape
            If ProtoType Is Nothing Then
                objFlowShape = InternalAddFlowShape(Key, objLocation, Type, Size, Nothing)
            Else
                objFlowShape = InternalAddFlowShape(Key, objLocation, Type, Nothing, ProtoType)
            End If

            'Realign the shape to the parent
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                ' Centres the child on the parent across the flow. With a parent 120 wide and a
                ' child 80 wide, X becomes 100 + 40\2 = 120. A wider child gets a negative offset
                ' and starts left of the parent's edge.
                objFlowShape.Location = New Point(objLocation.X + (Parent.Rectangle.Width - objFlowShape.Rectangle.Width) \ 2, objLocation.Y)
            Else
                objFlowShape.Location = New Point(objLocation.X, objLocation.Y + (Parent.Rectangle.Height - objFlowShape.Rectangle.Height) \ 2)
            End If

            'Add the node to the layout
            Dim objParentNode As Layouts.Node = mobjInternalLayout.Nodes(Parent.Key)
            ' The child's node is looked up by Key, having been created when the shape was added.
            ' It is linked both ways: into the parent's ChildNodes and back through Parent.
            Dim objNode As Layouts.Node = objParentNode.ChildNodes.Add(mobjInternalLayout.Nodes(Key))
            objNode.Parent = objParentNode

            ' Layout runs before the line is created, so the line is docked against the final
            ' positions.
            DoAutoLayout()

            'Add the line
            Dim objFlowLine As FlowLine
            ' The connecting line gets a generated key. Its docks follow the current orientation,
            ' which is why InternalAddDecision switches orientation before adding the true branch.
            objFlowLine = AddFlowLine(Lines.CreateKey, Parent, objFlowShape, LineStyle)

            'Update so the pivots are in the correct location
            objFlowLine.Update()

            ' The result pairs the new shape with its incoming line.
            Dim objProcess As New Process
            objProcess.FlowLine = objFlowLine
            objProcess.FlowShape = objFlowShape

            Return objProcess

        End Function

        ''' <summary>
        ''' Builds a loop connector that leaves FromShape sideways, runs along an outdent column
        ''' outside both ends and re-enters the target from the same side. It joins Lines only after
        ''' it is fully built.
        ''' </summary>
        Private Function InternalAddToShapeLine(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal ToShape As FlowShape, ByVal ToLine As FlowLine, ByVal Text As String, ByVal Outdent As Integer) As FlowLine
            Dim objLine As FlowLine

            'Create a line to the shape, or to the line if one is given
            If ToLine Is Nothing Then
                objLine = New FlowLine(FromShape, ToShape, Line.LineStyleEnum.Line)
            Else
                objLine = New FlowLine(FromShape, ToLine, Line.LineStyleEnum.Line)
            End If

            'Get the coordinates for the auto line start so the current pivot locations can be overriden and replaced by what we want
            'Work out the start based on the first shape that is the most to the left and top for a vertical layout, and most to the right and bottom for a horizontal layout
            Dim objStartPoint As Point
            Dim objFromRectangle As Rectangle = FromShape.Rectangle
            Dim objToRectangle As Rectangle

            If ToLine Is Nothing Then
                'Shape
                objToRectangle = ToShape.Rectangle
            Else
                'Line
                objToRectangle = ToLine.Rectangle
            End If

            ' Vertical flow: start from the end with the smaller Left, with ties going to the
            ' target. Horizontal flow: the end with the smaller Top.
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                If objFromRectangle.Left < objToRectangle.Left Then
                    objStartPoint = objFromRectangle.Location
                Else
                    objStartPoint = objToRectangle.Location
                End If
            Else
                If objFromRectangle.Top < objToRectangle.Top Then
                    objStartPoint = objFromRectangle.Location
                Else
                    objStartPoint = objToRectangle.Location
                End If
            End If

            'Add the outdent
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                ' Example with a grid of 20: a left edge of 130 gives 110, then 110\20 = 5, times
                ' 20 gives 100, one step out and on the grid. Integer division truncates toward
                ' zero, so a negative value snaps rightward (-30 becomes -20).
                If Outdent = 0 Then
                    'The point is equal to the top left shape minus the gridsize rounded to the nearest grid point
                    objStartPoint.X -= GridSize.Width
                    objStartPoint.X = objStartPoint.X \ GridSize.Width
                    objStartPoint.X *= GridSize.Width
                Else
                    objStartPoint.X -= Outdent
                End If
            Else
                If Outdent = 0 Then
                    'The point is equal to the top left shape minus the gridsize rounded to the nearest grid point
                    objStartPoint.Y -= GridSize.Height
                    objStartPoint.Y = objStartPoint.Y \ GridSize.Height
                    objStartPoint.Y *= GridSize.Height
                Else
                    objStartPoint.Y -= Outdent
                End If
            End If

            'Change the start dock and end docks
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                ' Both ends dock on the outer side. A line target keeps its last pivot's dock.
                objLine.FirstPivot.Dock = Pivot.DockEnum.Left
                If ToLine Is Nothing Then objLine.LastPivot.Dock = Pivot.DockEnum.Left
            Else
                objLine.FirstPivot.Dock = Pivot.DockEnum.Top
                If ToLine Is Nothing Then objLine.LastPivot.Dock = Pivot.DockEnum.Top
            End If

            'Reconfigure the pivot locations
            Dim objPivot As Pivot = DirectCast(objLine.Pivots(1), Pivot)
            ' The existing pivot at index 1 is moved onto the outdent column and keeps its other
            ' coordinate.
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                objPivot.Location = New Point(objStartPoint.X, objPivot.Location.Y)
            Else
                objPivot.Location = New Point(objPivot.Location.X, objStartPoint.Y)
            End If

            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                ' The new pivot at index 1 sits on the outdent column, level with the from shape's
                ' middle. It is tied to FromShape with an anchor on the axis that follows that
                ' shape.
                objPivot = objLine.AddPivot(1, New Point(objStartPoint.X, FromShape.Location.Y + (FromShape.Rectangle.Height \ 2)))
            Else
                objPivot = objLine.AddPivot(1, New Point(FromShape.Location.X + FromShape.Rectangle.Width \ 2, objStartPoint.Y))
            End If
            objPivot.Shape = FromShape
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                objPivot.Anchor = Pivot.AnchorEnum.Y
            Else
                objPivot.Anchor = Pivot.AnchorEnum.X
            End If

            'Get the coordinates for the auto line middle pivot. If the parameters are a shape and a line then the pivot is relative to the line, otherwise it's relative to the shape
            If ToLine Is Nothing Then
                'Shape - This is the last pivot and a key part of every connector
                If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                    ' The pivot inserted at index 3 brings the route back level with the target
                    ' shape's middle and is tied to ToShape in the same way.
                    objPivot = objLine.AddPivot(3, New Point(objStartPoint.X, ToShape.Location.Y + (ToShape.Rectangle.Height \ 2)))
                Else
                    objPivot = objLine.AddPivot(3, New Point(ToShape.Location.X + ToShape.Rectangle.Width \ 2, objStartPoint.Y))
                End If
                objPivot.Shape = ToShape

                If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                    objPivot.Anchor = Pivot.AnchorEnum.Y
                Else
                    objPivot.Anchor = Pivot.AnchorEnum.X
                End If
            Else
                'Middle pivot of line
                Dim objMiddlePivot As Pivot = ToLine.MiddlePivot
                If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                    ' For a line target, the route returns level with that line's middle pivot,
                    ' and this pivot has no shape attached.
                    objPivot = objLine.AddPivot(3, New Point(objStartPoint.X, objMiddlePivot.Location.Y))
                Else
                    objPivot = objLine.AddPivot(3, New Point(objMiddlePivot.Location.X, objStartPoint.Y))
                End If
            End If

            ' The caption is set only for non-empty text.
            If Text <> "" Then objLine.Text = Text

            ' Added last, so the loop is in Lines only if every step above succeeded. Neither
            ' SetDocks nor SetAutoDocks runs for it, so the docks chosen here stay.
            Lines.Add(Key, CType(objLine, Line))
            Return objLine

        End Function

        ''' <summary>
        ''' Optionally adds a new decision shape under Parent, then a false branch along the flow
        ''' and a true branch on the cross axis. Both branch shapes take the decision shape as their
        ''' prototype.
        ''' </summary>
        Private Function InternalAddDecision(ByVal Parent As FlowShape, ByVal DecisionShape As FlowShape, ByVal DecisionKey As Object, ByVal Size As Size, ByVal DecisionPrototype As FlowShape, ByVal TrueShapeKey As Object, ByVal TrueShapeType As FlowShape.FlowShapeType, ByVal FalseShapeKey As Object, ByVal FalseShapeType As FlowShape.FlowShapeType) As Decision

            'Create the decision object
            Dim objDecision As New Decision

            'Turn off layout and resize
            Dim blnLayout As Boolean = mblnAutoLayout
            ' Records whether the model was already suspended; if it was, resuming is left to the
            ' caller.
            Dim blnResize As Boolean = Suspended
            ' AutoLayout is switched off so the AddProcess calls do not each run the layout. The
            ' earlier value is restored at the end without running a layout.
            mblnAutoLayout = False

            SuspendModel()

            Dim objProcess As Process

            'Add the decision shape and connector
            If DecisionShape Is Nothing Then
                If DecisionKey Is Nothing Then DecisionKey = Shapes.CreateKey()

                If DecisionPrototype Is Nothing Then
                    objProcess = AddProcess(DecisionKey, Parent, FlowShape.FlowShapeType.Decision, Size, Line.LineStyleEnum.Line)
                Else
                    objProcess = AddProcess(DecisionKey, Parent, FlowShape.FlowShapeType.Decision, DecisionPrototype, Line.LineStyleEnum.Line)
                End If
                ' A newly created decision also records the line from Parent in DecisionLine.
                objDecision.DecisionShape = objProcess.FlowShape
                objDecision.DecisionLine = objProcess.FlowLine
            Else
                'Use the existing decision shape
                objDecision.DecisionShape = DecisionShape
            End If

            'Add the false shape and line
            objProcess = AddProcess(FalseShapeKey, objDecision.DecisionShape, FalseShapeType, objDecision.DecisionShape, Line.LineStyleEnum.Line)
            ' The false branch follows the current orientation, below a vertical decision or to
            ' the right of a horizontal one.
            objDecision.FalseShape = objProcess.FlowShape
            objDecision.FalseLine = objProcess.FlowLine

            'Switch the orientation for the true shape and line
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                ' Flipping the orientation makes AddProcess place the true shape beside the
                ' decision and dock its line on matching sides. In a vertical flow, the true shape
                ' goes Spacing.Width to the right and its line leaves the decision's right side.
                mintOrientation = Layouts.Layout.OrientationEnum.Horizontal
            Else
                mintOrientation = Layouts.Layout.OrientationEnum.Vertical
            End If

            'Add the true shape and line
            objProcess = AddProcess(TrueShapeKey, objDecision.DecisionShape, TrueShapeType, objDecision.DecisionShape, Line.LineStyleEnum.Line)

            'Force back to normal
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                ' Toggling again restores the orientation that was in force on entry.
                mintOrientation = Layouts.Layout.OrientationEnum.Horizontal
            Else
                mintOrientation = Layouts.Layout.OrientationEnum.Vertical
            End If

            objDecision.TrueShape = objProcess.FlowShape
            objDecision.TrueLine = objProcess.FlowLine

            'Reset autolayout and resiziing
            mblnAutoLayout = blnLayout
            ' Resumes, renders and draws only if the model was not suspended on entry, so an outer
            ' caller that suspended it decides when to resume.
            If blnResize = False Then
                ResumeModel()
                RenderModel()
                DrawModel()
            End If

            Return objDecision

        End Function

        ''' <summary>
        ''' Builds a fan-out: a stub line from FromShape ending at a free hub point, then Branches
        ''' short lines that all start from that hub pivot. The returned collection holds only the
        ''' branches, while the stub and the branches all go into the chart's Lines.
        ''' </summary>
        Private Function InternalAddMultiLine(ByVal Key As Object, ByVal FromShape As FlowShape, ByVal Branches As Integer, ByVal Spacing As Size) As Lines

            Dim i As Integer
            Dim intOffset As Integer
            Dim intSize As Integer
            Dim intSpace As Integer
            Dim objPivot As Pivot
            Dim objLine As FlowLine

            Dim objLines As New Lines

            ' An empty Size (0,0) selects the chart spacing.
            If Spacing.IsEmpty Then Spacing = mobjSpacing

            'First add a line to the middle of the shape from and off the bottom of the from shape
            'If in landscape then middle of the right hand side
            Dim PointLocation As Point
            Dim strKey As String

            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                ' Example with spacing (200,100) in a vertical flow: intSpace is 33, so the hub
                ' sits 33 below the shape's bottom at its centre X, and each branch is 33 long.
                intSpace = Spacing.Height \ 3
                PointLocation = New Point(FromShape.X + (FromShape.Rectangle.Width \ 2), FromShape.Rectangle.Bottom + intSpace)
            Else
                intSpace = Spacing.Width \ 3
                PointLocation = New Point(FromShape.Rectangle.Right + intSpace, FromShape.Y + (FromShape.Rectangle.Height \ 2))
            End If
            objLine = New FlowLine(FromShape, PointLocation, Line.LineStyleEnum.Line)
            Lines.Add(Key, CType(objLine, Line))

            'Remove the end cap
            objLine.EndCap = Drawing2D.LineCap.Flat
            objLine.CustomEndCap = Nothing

            objPivot = objLine.LastPivot
            ' The hub pivot is movable and owned by the stub line, although every branch also
            ' starts from it.
            objPivot.AllowMove = True
            objPivot.Owner = objLine

            Select Case Branches
                Case 2
                    If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                        ' Two branches sit a full Spacing.Width apart, centred on the hub. With
                        ' the hub at X=300 and width 200, they fall at 200 and 400.
                        intSize = Spacing.Width
                        intOffset = objPivot.Location.X - (intSize \ 2)
                    Else
                        intSize = Spacing.Height
                        intOffset = objPivot.Location.Y - (intSize \ 2)
                    End If

                Case Else
                    If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                        ' Three or more branches are a third of the spacing apart, centred on the
                        ' hub. Width 200 gives 66: four branches fall at hub -99, -33, +33 and
                        ' +99, and three at -66, 0 and +66.
                        intSize = Spacing.Width \ 3
                        intOffset = objPivot.Location.X - CInt(((Branches - 1) / 2 * intSize))
                    Else
                        intSize = Spacing.Height \ 3
                        intOffset = objPivot.Location.Y - CInt(((Branches - 1) / 2 * intSize))
                    End If
            End Select

            'start from the left and work right
            For i = 1 To Branches
                ' Branch keys are the base key's text with the branch number appended: "M" gives
                ' "M1", "M2", "M3".
                strKey = Key.ToString & i.ToString

                If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                    ' Each branch starts as a straight free line at its offset, level with the hub
                    ' and one intSpace long.
                    objLine = AddFlowLine(strKey, New Point(intOffset, objPivot.Location.Y), New Point(intOffset, objPivot.Location.Y + intSpace), Line.LineStyleEnum.Line)
                Else
                    objLine = AddFlowLine(strKey, New Point(objPivot.Location.X, intOffset), New Point(objPivot.Location.X + intSpace, intOffset), Line.LineStyleEnum.Line)
                End If

                'Add a link to the pivot and remove the un-required pivot
                objLine.AddPivot(0, objPivot)
                ' The shared hub pivot goes in at the front and the line's own start pivot, now at
                ' index 1, is removed, so every branch begins at the same hub object.
                objLine.Pivots.RemoveAt(1)

                'Change the anchor points
                objLine.MiddlePivot.Anchor = Pivot.AnchorEnum.None
                ' The middle pivot is freed and placed level with the hub at this branch's offset.
                ' This forms an elbow that runs sideways from the hub and then along the flow.
                If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                    objLine.MiddlePivot.Location = New Point(intOffset, objPivot.Location.Y)
                Else
                    objLine.MiddlePivot.Location = New Point(objPivot.Location.X, intOffset)
                End If

                'Remove the middle pivot if it is in the same line as the from pivot and to pivot
                If mintOrientation = Layouts.Layout.OrientationEnum.Vertical And objLine.MiddlePivot.Location.X = objPivot.Location.X Or _
                    mintOrientation = Layouts.Layout.OrientationEnum.Horizontal And objLine.MiddlePivot.Location.Y = objPivot.Location.Y Then

                    'Remove the unnecessary pivot
                    objLine.Pivots.RemoveAt(1)
                End If

                ' The check above removes the elbow for a branch lying on the hub's own axis,
                ' which is the centre branch of an odd count. In that condition And binds tighter
                ' than Or, so it reads as (vertical and same X) or (horizontal and same Y).
                objLines.Add(strKey, CType(objLine, Line))
                ' The next branch moves one intSize along the cross axis.
                intOffset += intSize

            Next

            Return objLines

        End Function

        'Method that does a layout flow
        Private Sub DoAutoLayout(Optional ByVal Force As Boolean = False)
            ' Runs only when AutoLayout is on or the call forces it. LayoutFlow computes positions
            ' from the spacing and orientation, and ApplyLayout then applies them.
            If mblnAutoLayout Or Force Then
                mobjInternalLayout.LayoutFlow(mobjSpacing.Width, mobjSpacing.Height, mintOrientation)
                mobjInternalLayout.ApplyLayout()
            End If
        End Sub

        Private Function GetAnnotation(ByVal Point As Point) As Annotation
            ' Returns the first column whose caption rectangle contains the point. If none does,
            ' the function ends without a Return and yields Nothing.
            For Each objColumn As Column In mobjColumns
                If objColumn.Annotation._InternalRectangle.Contains(Point.X, Point.Y) Then
                    Return objColumn.Annotation
                End If
            Next
        End Function

        ''' <summary>
        ''' Column captions are centred both ways for the vertical value, and near-aligned but
        ''' vertically centred for the horizontal value.
        ''' </summary>
        Private Sub SetColumnDefaults(ByVal Value As Layouts.Layout.OrientationEnum)
            For Each objColumn As Column In mobjColumns
                If Value = Layouts.Layout.OrientationEnum.Vertical Then
                    objColumn.Annotation.StringFormat.Alignment = StringAlignment.Center
                    objColumn.Annotation.StringFormat.LineAlignment = StringAlignment.Center
                Else
                    objColumn.Annotation.StringFormat.Alignment = StringAlignment.Near
                    objColumn.Annotation.StringFormat.LineAlignment = StringAlignment.Center
                End If
            Next
        End Sub

        'Method to set the autodocks for a line when it is added
        Private Sub SetAutoDocks(ByVal FlowLine As FlowLine)

            'Proceed if the parent and child connect to shapes
            Dim objFirstShape As Shape = FlowLine.FirstPivot.Shape
            Dim objLastShape As Shape = FlowLine.LastPivot.Shape
            Dim objPivot As Pivot = FlowLine.MiddlePivot

            ' Only lines with shapes at both ends and a middle pivot are changed. Other lines keep
            ' the docks SetDocks gave them.
            If objFirstShape Is Nothing Then Exit Sub
            If objLastShape Is Nothing Then Exit Sub
            If objPivot Is Nothing Then Exit Sub

            'If the alignment is so that the line can be shortened by shortening the end then proceed, otherwise exit
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                ' In a vertical flow, continue only if the shapes are separated horizontally by a
                ' gap. Shapes whose spans overlap or exactly touch keep the straight docked line.
                ' A horizontal flow applies the same test vertically.
                If objFirstShape.Location.X < objLastShape.Location.X Then
                    'Need to check if the first shape is to the left of the last shape, and the last shape is to the right of the first shape
                    'Allow for overlaps - only shorten the line if the ends don't overlap
                    If objFirstShape.Rectangle.Right < objLastShape.Location.X Then
                    Else
                        Exit Sub
                    End If
                Else
                    'Check if the last shape is to the left of the first shape, and the first shape is to the right of the last shape
                    'Allow for overlaps - only shorten the line if the ends don't overlap
                    If objLastShape.Rectangle.Right < objFirstShape.Location.X Then
                    Else
                        Exit Sub
                    End If
                End If

            Else
                If objFirstShape.Location.Y < objLastShape.Location.Y Then
                    'Need to check if the first shape is above the last shape, and the last shape is below the first shape
                    'Allow for overlaps - only shorten the line if the ends don't overlap
                    If objFirstShape.Rectangle.Bottom < objLastShape.Location.Y Then
                    Else
                        Exit Sub
                    End If
                Else
                    'Check if the last shape is above the first shape, and the first shape is below the last shape
                    'Allow for overlaps - only shorten the line if the ends don't overlap
                    If objLastShape.Rectangle.Bottom < objFirstShape.Location.Y Then
                    Else
                        Exit Sub
                    End If
                End If
            End If

            'Now we can modify the middle pivot
            objPivot.Anchor = Pivot.AnchorEnum.None
            ' The middle pivot is freed from its anchor and dock so it can be placed at an elbow.
            objPivot.Dock = Pivot.DockEnum.None
            objPivot.AllowMove = True

            'Modify the location of the middle pivot
            If objFirstShape.Y < objLastShape.Y Then
                ' The second assignment in each branch sets the elbow. It goes at the first
                ' pivot's X and last pivot's Y when the first shape is higher, otherwise at the
                ' last pivot's X and first pivot's Y.
                objPivot.Location = New Point(objFirstShape.X + objFirstShape.Rectangle.Width \ 2, objLastShape.Y + objLastShape.Rectangle.Height \ 2)
                objPivot.Location = New Point(FlowLine.FirstPivot.Location.X, FlowLine.LastPivot.Location.Y)
            Else
                objPivot.Location = New Point(objLastShape.X + objLastShape.Rectangle.Width \ 2, objFirstShape.Y + objFirstShape.Rectangle.Height \ 2)
                objPivot.Location = New Point(FlowLine.LastPivot.Location.X, FlowLine.FirstPivot.Location.Y)
            End If

            ' Example in a vertical flow: the first shape is at (0,0) and 100 wide, the last at
            ' (300,200). 100 < 300 passes and the first is higher, so the line leaves the bottom,
            ' turns at the last shape's height and, ending right of its start, enters the left
            ' side.
            If FlowLine.LastPivot.Location.X < FlowLine.FirstPivot.Location.X Then
                FlowLine.LastPivot.Dock = Pivot.DockEnum.Right
            Else
                FlowLine.LastPivot.Dock = Pivot.DockEnum.Left
            End If

        End Sub

        'Method to set the middle pivot for a flow line when it is added
        Private Sub SetFlowLineDocks(ByVal FlowLine As FlowLine)
            ' Used for lines that end at another line or a point. Only the first end needs a
            ' shape.
            Dim objFirstShape As Shape = FlowLine.FirstPivot.Shape
            Dim objLastPivot As Pivot = FlowLine.LastPivot
            Dim objPivot As Pivot = FlowLine.MiddlePivot

            If objFirstShape Is Nothing Then Exit Sub
            If objLastPivot Is Nothing Then Exit Sub
            If objPivot Is Nothing Then Exit Sub

            'Modify the pivot
            objPivot.Anchor = Pivot.AnchorEnum.None
            objPivot.Dock = Pivot.DockEnum.None
            objPivot.AllowMove = True
            ' AutoDocks is turned on, then Update runs so the pivot locations are refreshed before
            ' the elbow is placed from them.
            FlowLine.AutoDocks = True

            'Update the line
            FlowLine.Update()

            'Modify the location of the middle pivot
            If objFirstShape.Y < objLastPivot.Location.Y Then
                ' Same elbow rule as SetAutoDocks, but measured against the last pivot directly.
                ' Afterwards the pivot is anchored on X to the first shape.
                objPivot.Location = New Point(objFirstShape.X + objFirstShape.Rectangle.Width \ 2, objLastPivot.Location.Y)
                objPivot.Location = New Point(FlowLine.FirstPivot.Location.X, objLastPivot.Location.Y)
            Else
                objPivot.Location = New Point(objLastPivot.Location.X, objFirstShape.Y + objFirstShape.Rectangle.Height \ 2)
                objPivot.Location = New Point(objLastPivot.Location.X, FlowLine.FirstPivot.Location.Y)
            End If

            objPivot.Anchor = Pivot.AnchorEnum.X
            objPivot.Shape = objFirstShape

        End Sub

        'Method to set the dock sides for a flow line when it is added
        Private Sub SetDocks(ByVal FlowLine As FlowLine)

            'Change the start dock and end docks
            If mintOrientation = Layouts.Layout.OrientationEnum.Vertical Then
                ' Vertical flows leave the bottom of the source and enter the top of the target;
                ' horizontal flows leave the right side and enter the left.
                FlowLine.FirstPivot.Dock = Pivot.DockEnum.Bottom
                FlowLine.LastPivot.Dock = Pivot.DockEnum.Top
            Else
                FlowLine.FirstPivot.Dock = Pivot.DockEnum.Right
                FlowLine.LastPivot.Dock = Pivot.DockEnum.Left
            End If
        End Sub

        'Method to set all line widths
        Private Sub SetLineWidth(ByVal Width As Integer)

            ' The suspended state is saved so a caller that already suspended the model stays in
            ' charge of resuming it.
            Dim blnResize As Boolean = Suspended
            SuspendModel()

            'Update all the line widths for the lines in this flowchart
            Dim objLines As IDictionaryEnumerator = Lines.GetEnumerator
            Dim objLineEntry As DictionaryEntry

            Do While objLines.MoveNext
                objLineEntry = DirectCast(objLines.Current, DictionaryEntry)

                ' Every entry in Lines must be a Line for the DirectCast.
                DirectCast(objLineEntry.Value, Line).Width = Width
            Loop

            'Resume resize
            If blnResize = False Then ResumeModel()
        End Sub

#End Region

#Region "Event Handlers"

        Private Sub OnColumnInvalid(ByVal sender As Object) Handles mobjColumns.ColumnInvalid
            ' Any column reporting itself invalid triggers a full render and draw.
            RenderModel()
            DrawModel()
        End Sub

        Private Sub OnColumnAdded(ByVal sender As Object) Handles mobjColumns.ColumnAdded
            ' New columns get caption alignment from the flow Orientation field.
            SetColumnDefaults(mintOrientation)
        End Sub

#End Region

    End Class

End Namespace
