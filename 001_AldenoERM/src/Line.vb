' Models a connector drawn as a chain of Pivot objects. Index 0 is the start, the last index is
' the end, and only those two ends are docked, shared or auto-docked. Constructors create two
' pivots, attach them to points or shapes, and choose docks. They may copy appearance from a
' prototype line, then wire pivot and shape events and build the drawing path, handle paths and
' bounding rectangle, in that order. Shape and pivot events are routed through Validate, which
' re-docks the ends, updates every pivot and rebuilds the paths. XML from SerializeWithKey and
' DeserializeWithKey backs Serialize, Deserialize and ISerializable.
Option Strict On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports System.Text

''' <summary>
''' ISerializable is met by storing the whole line as one XML string under the "Data" entry, which
''' the SerializationInfo constructor reads back.
''' </summary>
Public Class Line
    Implements ISerializable, ICloneable

#Region "Declarations"
    Private Const StartTolerance As Single = 1.0!

    ''' <summary>
    ''' ToString and GetObjectData both call ToString on this value, so they need it to be
    ''' non-Nothing. DeserializeWithKey fills it from the optional "key" attribute; otherwise it
    ''' keeps whatever code in the same assembly assigned.
    ''' </summary>
    Friend m_key As Object

    'Line
    Private m_pivots As New Pivots
    ''' <summary>
    ''' Line-level flag. The setter copies it into the end pivots' mblnAutoDocks, and that per-pivot
    ''' flag is what UpdateDocks and Validate actually test.
    ''' </summary>
    Private m_autoDocks As Boolean
    Private m_selected As Boolean
    Private m_visible As Boolean = True
    Private m_allowExpand As Boolean = True
    Private m_showSelected As Boolean = True
    Private m_sharing As Boolean
    ''' <summary>
    ''' Returned by the GraphicsPath property and rebuilt in place by SetGraphicsPath through Reset
    ''' and add, so a caller holding the reference sees later rebuilds.
    ''' </summary>
    Private m_skipPath As New GraphicsPath()
    ''' <summary>
    ''' Holds the 6x6 handle ellipses for pivots whose AllowMove is True; pivots that cannot move go
    ''' into m_lockedPath instead.
    ''' </summary>
    Private m_selectionPath As New GraphicsPath
    Private m_lockedPath As New GraphicsPath
    ''' <summary>
    ''' Rounded bounds of m_skipPath, recomputed at the end of every SetGraphicsPath and sent with
    ''' each LineInvalid event, so it reflects the last path built rather than later unbuilt
    ''' changes.
    ''' </summary>
    Private m_rectangle As New Rectangle
    Private m_borderColor As Color = Color.Black
    Private m_startCap As LineCap
    Private m_endCap As LineCap
    Private m_customStartCap As CustomLineCap
    Private m_customEndCap As CustomLineCap
    Private m_borderStyle As DashStyle = DashStyle.Solid
    ''' <summary>
    ''' Only stored, returned and copied by FromPrototype; SerializeWithKey does not write it, so it
    ''' does not survive an XML round trip.
    ''' </summary>
    Private m_customPen As Pen
    Private m_style As LineStyleEnum = LineStyleEnum.Line
    Private m_lineJoin As LineJoin
    Private m_width As Single = 1.0!

    Private m_tag As Object = ""
    ''' <summary>
    ''' When True, Update skips UpdateDocks and Validate leaves the end docks unchanged, while
    ''' pivots are still updated and paths rebuilt.
    ''' </summary>
    Private m_suspendDock As Boolean
    ''' <summary>
    ''' Set while Validate runs so that pivot or shape events raised by the pivot updates inside it
    ''' do not start a nested Validate.
    ''' </summary>
    Private m_validating As Boolean
    Private m_tooltip As String

    ''' <summary>
    ''' These pivot and annotation events are re-raised with the original pivot or annotation as
    ''' sender, not this line.
    ''' </summary>
    Public Event PivotLocationChanged(ByVal sender As Object)
    Public Event PivotAnchorChanged(ByVal sender As Object)
    Public Event PivotDockChanged(ByVal sender As Object)

    Public Event PivotInvalid(ByVal sender As Object)
    Public Event PivotAdded(ByVal sender As Object)

    Public Event AnnotationSelectedChanged(ByVal sender As Object)
    Public Event AnnotationTextChanged(ByVal sender As Object)
    Public Event AnnotationInvalid(ByVal sender As Object)

    ''' <summary>
    ''' The numeric values are written to and read from the "Style" XML attribute, so changing them
    ''' would alter how stored lines load.
    ''' </summary>
    Public Enum LineStyleEnum As Integer
        Line = 0
        Curve = 1
        Bezier = 2
    End Enum

#End Region

#Region "Constructors"

    'Build an line starting at a point
    Public Sub New(ByVal StartLocation As Point, ByVal EndLocation As Point)
        ' Both pivots are added before their locations are set; each Update call afterwards lets
        ' the pivot settle at its new location before the paths are built.
        Dim objStart As Pivot
        Dim objEnd As Pivot

        'Create a start and end pivot
        objStart = New Pivot
        objEnd = New Pivot
        m_pivots.Add(objStart)
        m_pivots.Add(objEnd)

        'Set the defaults
        objStart.Location = StartLocation
        objStart.Update()
        objEnd.Location = EndLocation
        objEnd.Update()

        ' Wiring runs once both pivots are in the collection because SetEventHandlersWithKey walks
        ' m_pivots. The two path builds then give the line its first path, bounds and handles.
        SetEventHandlersWithKey()
        SetGraphicsPath()
        SetSelectionPath()
    End Sub

    'Build an line starting at a shape
    Public Sub New(ByVal StartShape As Shape, ByVal EndLocation As Point)
        ' The start pivot must be in the collection, along with the end, before GetDock runs,
        ' since GetDock returns None for fewer than two pivots and finds the neighbour by index.
        Dim objStart As Pivot
        Dim objEnd As Pivot

        'Create a start and end pivot
        objStart = New Pivot
        objEnd = New Pivot

        'Set the defaults
        objStart.Shape = StartShape
        m_pivots.Add(objStart)
        objEnd.Location = EndLocation
        m_pivots.Add(objEnd)

        ' The shape centre is compared with the free end. A shape at (0,0) of size 100x50 has
        ' centre (50,25); an end at (300,40) gives dx=250 and dy=15, and |dx|>|dy| with dx>0
        ' yields Right.
        objStart.Dock = GetDock(objStart)
        objStart.Update()
        objEnd.Update()

        SetEventHandlersWithKey()
        SetGraphicsPath()
        SetSelectionPath()
    End Sub

    'Build an line connected at both ends
    Public Sub New(ByVal StartShape As Shape, ByVal EndShape As Shape)
        ' Both ends are attached to shapes before either dock is chosen, so each GetDock can use
        ' the other end's shape centre when that pivot has no anchor.
        Dim objStart As Pivot
        Dim objEnd As Pivot

        'Create a start and end pivot
        objStart = New Pivot
        objEnd = New Pivot

        'Set the defaults
        objStart.Shape = StartShape
        m_pivots.Add(objStart)
        objEnd.Shape = EndShape
        m_pivots.Add(objEnd)

        objStart.Dock = GetDock(objStart)
        objStart.Update()
        ' For the end pivot GetDock uses m_pivots(Count-2) as the neighbour, which with two pivots
        ' is the start pivot.
        objEnd.Dock = GetDock(objEnd)
        objEnd.Update()

        SetEventHandlersWithKey()
        SetGraphicsPath()
        SetSelectionPath()
    End Sub

    'Build an line connected at both ends
    Public Sub New(ByVal StartShape As Shape, ByVal EndShape As Shape, ByVal StartDock As Pivot.DockEnum, ByVal EndDock As Pivot.DockEnum)
        ' The caller's docks are used as given, so GetDock is never consulted; each pivot is
        ' updated right after being added with its dock.
        Dim objStart As Pivot
        Dim objEnd As Pivot

        'Create a start and end pivot
        objStart = New Pivot
        objEnd = New Pivot

        'Set the defaults
        objStart.Shape = StartShape
        objStart.Dock = StartDock
        m_pivots.Add(objStart)
        objStart.Update()
        objEnd.Shape = EndShape
        objEnd.Dock = EndDock
        m_pivots.Add(objEnd)
        objEnd.Update()

        SetEventHandlersWithKey()
        SetGraphicsPath()
        SetSelectionPath()
    End Sub

    ''' <summary>
    ''' Same construction as the two-shape constructor, then appearance is taken from the prototype.
    ''' </summary>
    Public Sub New(ByVal StartShape As Shape, ByVal EndShape As Shape, _
                          ByVal ProtoType As Line)

        Dim objStart As Pivot
        Dim objEnd As Pivot

        'Create a start and end pivot
        objStart = New Pivot
        objEnd = New Pivot

        'Set the defaults
        objStart.Shape = StartShape
        m_pivots.Add(objStart)
        objEnd.Shape = EndShape
        m_pivots.Add(objEnd)

        objStart.Dock = GetDock(objStart)
        objStart.Update()
        objEnd.Dock = GetDock(objEnd)
        objEnd.Update()

        ' FromPrototype runs after both pivots exist because its AutoDocks and Sharing setters
        ' reach into m_pivots(0) and the last pivot. It runs before handler wiring, so the
        ' invalidations it raises happen before the paths are first built.
        FromPrototype(ProtoType)

        SetEventHandlersWithKey()
        SetGraphicsPath()
        SetSelectionPath()
    End Sub

    ''' <summary>
    ''' Shape-to-point construction followed by copying the prototype's appearance and docking
    ''' flags.
    ''' </summary>
    Public Sub New(ByVal StartShape As Shape, ByVal EndLocation As Point, _
        ByVal Prototype As Line)
        Dim objStart As Pivot
        Dim objEnd As Pivot

        'Create a start and end pivot
        objStart = New Pivot
        objEnd = New Pivot

        'Set the defaults
        objStart.Shape = StartShape
        m_pivots.Add(objStart)
        objEnd.Location = EndLocation
        m_pivots.Add(objEnd)

        objStart.Dock = GetDock(objStart)
        objStart.Update()
        objEnd.Update()

        ' As in the other prototype constructors, the prototype is applied only after both pivots
        ' exist, since its setters touch the end pivots.
        FromPrototype(Prototype)

        SetEventHandlersWithKey()
        SetGraphicsPath()
        SetSelectionPath()
    End Sub

    ''' <summary>
    ''' Point-to-point construction with prototype appearance; no GetDock call is made, since
    ''' neither end has a shape.
    ''' </summary>
    Public Sub New(ByVal StartLocation As Point, ByVal EndLocation As Point, _
        ByVal Prototype As Line)
        Dim objStart As Pivot
        Dim objEnd As Pivot

        'Create a start and end pivot
        objStart = New Pivot
        objEnd = New Pivot

        'Set the defaults
        m_pivots.Add(objStart)
        m_pivots.Add(objEnd)
        objStart.Location = StartLocation
        objStart.Update()
        objEnd.Location = EndLocation
        objEnd.Update()

        FromPrototype(Prototype)

        SetEventHandlersWithKey()
        SetGraphicsPath()
        SetSelectionPath()
    End Sub

    ''' <summary>
    ''' Explicit docks plus a prototype. FromPrototype can still change docks afterwards if the
    ''' prototype's AutoDocks differs, because that setter calls UpdateDocks.
    ''' </summary>
    Public Sub New(ByVal StartShape As Shape, ByVal EndShape As Shape, _
        ByVal StartDock As Pivot.DockEnum, ByVal EndDock As Pivot.DockEnum, _
        ByVal Prototype As Line)
        Dim objStart As Pivot
        Dim objEnd As Pivot

        'Create a start and end pivot
        objStart = New Pivot
        objEnd = New Pivot

        'Set the defaults
        objStart.Shape = StartShape
        objStart.Dock = StartDock
        m_pivots.Add(objStart)
        objStart.Update()
        objEnd.Shape = EndShape
        objEnd.Dock = EndDock
        m_pivots.Add(objEnd)
        objEnd.Update()

        FromPrototype(Prototype)

        SetEventHandlersWithKey()
        SetGraphicsPath()
        SetSelectionPath()
    End Sub

    'Creates this Line from the xml passed
    Public Sub New(ByVal XML As String, ByVal Shapes As Shapes)
        ' All state, including key, pivots and appearance, comes from the XML; Shapes is passed on
        ' to each Pivot for rebuilding its attachments.
        Deserialize(XML, Shapes)
    End Sub

    '<summary>
    'Constructor used for de-serialization to meet ISerializable contract
    '</summary>
    <Description("Create a new Line by deserialising it directly.")> Public Sub New(ByVal si As SerializationInfo, ByVal sc As StreamingContext)
        ' Reads the string written by GetObjectData. A new, empty Shapes collection is supplied,
        ' so pivots are rebuilt without access to the diagram's existing shapes.
        DeserializeWithKey(si.GetString("Data"), New Shapes)
    End Sub

#End Region

    <Description("Returns the key for this object when contained in a collection.")> Public ReadOnly Property Key() As Object
        Get
            Return m_key
        End Get
    End Property

    <Description("Sets or gets the tag for this object.")> Public Overridable Property Tag() As Object
        Get
            Return m_tag
        End Get
        Set(ByVal Value As Object)
            m_tag = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live path instance, not a copy, and the same instance is reset and refilled by
    ''' every SetGraphicsPath.
    ''' </summary>
    <Description("The path information which defines how the line is rendered during drawing operations.")> Public Overridable ReadOnly Property GraphicsPath() As GraphicsPath
        Get
            Return m_skipPath
        End Get
    End Property

    <Description("The path information which defines how the grab handles are rendered, when the line is selected, during drawing operations.")> Public Overridable ReadOnly Property SelectionPath() As GraphicsPath
        Get
            Return m_selectionPath
        End Get
    End Property

    <Description("The path information which defines how locked grab handles are rendered, when the line is selected, during drawing operations.")> Public Overridable ReadOnly Property LockedSelectionPath() As GraphicsPath
        Get
            Return m_lockedPath
        End Get
    End Property

    <Description("Indicates whether or not the line is currently selected and displays it's selection path.")> Public Overridable Property Selected() As Boolean
        Get
            Return m_selected
        End Get
        Set(ByVal Value As Boolean)
            ' SelectedChanged is raised only on an actual change, and neither path is rebuilt
            ' here.
            If m_selected <> Value Then
                m_selected = Value
                OnSelectedChanged()
            End If
        End Set
    End Property

    <Description("Determines whether the selection grab handles are rendered for this line.")> Public Overridable Property ShowSelected() As Boolean
        Get
            Return m_showSelected
        End Get
        Set(ByVal Value As Boolean)
            ' Invalidation is raised only on an actual change, so redundant assignments cause no
            ' redraw.
            If m_showSelected <> Value Then
                m_showSelected = Value
                OnLineInvalid()
            End If
        End Set
    End Property

    <Description("Indicates whether the user can interactively add pivots to the line.")> Public Overridable Property AllowExpand() As Boolean
        Get
            Return m_allowExpand
        End Get
        Set(ByVal Value As Boolean)
            ' Stores the flag without raising any event; it is written to and read from the
            ' "AllowExpand" attribute.
            If m_allowExpand <> Value Then m_allowExpand = Value
        End Set
    End Property

    <Description("Indicates whether the line can be moved by locking and unlocking or pivots.")> Public Overridable Property AllowMove() As Boolean
        Get
            Dim objPivot As Pivot

            ' The getter reports True if at least one pivot can move, so a partly locked line
            ' reads as movable; with no pivots it returns False.
            For Each objPivot In m_pivots
                If objPivot.AllowMove = True Then Return True
            Next

            Return False
        End Get
        Set(ByVal Value As Boolean)
            Dim objPivot As Pivot

            ' The setter applies the value to every pivot but does not rebuild the handle paths;
            ' handles move between the selection and locked paths on the next SetSelectionPath.
            For Each objPivot In Me.m_pivots
                objPivot.AllowMove = Value
            Next
        End Set
    End Property

    <Description("Sets or retrieves the dash style used to draw the Line.")> Public Overridable Property BorderStyle() As DashStyle
        Get
            Return m_borderStyle
        End Get
        Set(ByVal Value As DashStyle)
            ' Unlike the Boolean setters, this raises LineInvalid even when the value is
            ' unchanged.
            m_borderStyle = Value
            OnLineInvalid()
        End Set
    End Property

    <Description("Gets or sets the join style for the ends of two consecutive line segements.")> Public Overridable Property LineJoin() As LineJoin
        Get
            Return Me.m_lineJoin
        End Get
        Set(ByVal Value As LineJoin)
            ' Invalidation is raised only when the join changes; this value is not written by
            ' SerializeWithKey.
            If Value <> Me.m_lineJoin Then
                Me.m_lineJoin = Value
                Me.OnLineInvalid()
            End If
        End Set
    End Property

    <Description("Gets or sets a custom pen used for drawing this line.")> Public Overridable Property CustomPen() As Pen
        Get
            Return m_customPen
        End Get
        Set(ByVal Value As Pen)
            m_customPen = Value
            OnLineInvalid()
        End Set
    End Property

    <Description("Gets or sets the tooltip for this line.")> Public Overridable Property Tooltip() As String
        Get
            Return m_tooltip
        End Get
        Set(ByVal Value As String)
            ' No invalidation is raised; the tooltip is serialized only when non-empty.
            m_tooltip = Value
        End Set
    End Property

#Region "Properties"

    ''' <summary>
    ''' Replaces the whole ordered pivot collection, where index 0 is the start and Count-1 the end.
    ''' </summary>
    <Description("Gets or sets the line's list of pivots.")> Public Property Pivots() As Pivots
        'returns the current pivot collection
        Get
            Return m_pivots
        End Get
        'sets the list of pivots and refreshes the line
        Set(ByVal Value As Pivots)
            ' The order matters: docks are recomputed on the new ends first, then handlers are
            ' wired, the paths and bounds rebuilt, and only then is LineInvalid raised with the
            ' new rectangle.
            m_pivots = Value
            UpdateDocks()
            SetEventHandlersWithKey()
            SetGraphicsPath()
            SetSelectionPath()
            OnLineInvalid()
        End Set
    End Property

    <Description("Returns the first pivot in the line.")> Public ReadOnly Property FirstPivot() As Pivot
        Get
            ' Reads index 0 directly, so the collection must hold at least one pivot.
            Return CType(m_pivots(0), Pivot)
        End Get
    End Property

    <Description("Returns the last pivot in the line.")> Public ReadOnly Property LastPivot() As Pivot
        Get
            If m_pivots.Count > 0 Then
                ' Count-1 is the end pivot, the same index Validate, UpdateDocks and SetSharing
                ' treat as the end.
                Return CType(m_pivots(m_pivots.Count - 1), Pivot)
            Else
                Return CType(m_pivots(0), Pivot)
            End If
        End Get
    End Property

    <Description("Returns the middle pivot in the line.")> Public ReadOnly Property MiddlePivot() As Pivot
        Get
            If m_pivots.Count > 0 Then
                ' Integer division picks the upper middle: 2 pivots give index 1 (the end), 3 give
                ' 1, and 4 give 2.
                Return CType(m_pivots(m_pivots.Count \ 2), Pivot)
            Else
                Return CType(m_pivots(0), Pivot)
            End If
        End Get
    End Property

#End Region

#Region "Dock Properties"

    <Description("Gets or sets a value determining whether the line automatically Docks to the nearest side of each shape it is connected to.")> Public Overridable Property AutoDocks() As Boolean
        Get
            Return m_autoDocks
        End Get
        Set(ByVal Value As Boolean)
            ' SetUpdateDock pushes the flag to the end pivots, then UpdateDocks recomputes their
            ' docks at once. Turning it off leaves the current docks as they are, since
            ' UpdateDocks only changes pivots whose flag is True.
            If m_autoDocks <> Value Then
                m_autoDocks = Value
                SetUpdateDock(Value)
                UpdateDocks()
            End If
        End Set
    End Property

    <Description("Gets or sets a value determining whether the line automatically Docks to the nearest side of each shape it is connected to.")> Public Overridable Property Sharing() As Boolean
        Get
            Return m_sharing
        End Get
        Set(ByVal Value As Boolean)
            If m_sharing <> Value Then
                m_sharing = Value
                ' SetSharing reads m_pivots(0) directly, so a change needs at least one pivot in
                ' the collection.
                SetSharing(Value)
            End If
        End Set
    End Property

#End Region

#Region "Appearance Properties"

    <Description("The cap used at the start of the line.")> Public Overridable Property StartCap() As LineCap
        Get
            Return m_startCap
        End Get
        Set(ByVal Value As LineCap)
            ' Like the other appearance setters, this stores the value and raises LineInvalid
            ' without touching the path geometry.
            m_startCap = Value
            OnLineInvalid()
        End Set
    End Property

    <Description("The cap used at the end of the line.")> Public Overridable Property EndCap() As LineCap
        Get
            Return m_endCap
        End Get
        Set(ByVal Value As LineCap)
            m_endCap = Value
            OnLineInvalid()
        End Set
    End Property


    <Description("The custom cap used at the start of the line.")> Public Overridable Property CustomStartCap() As CustomLineCap
        Get
            Return m_customStartCap
        End Get
        Set(ByVal Value As CustomLineCap)
            m_customStartCap = Value
            OnLineInvalid()
        End Set
    End Property

    <Description("The cap used at the end of the line.")> Public Overridable Property CustomEndCap() As CustomLineCap
        Get
            Return m_customEndCap
        End Get
        Set(ByVal Value As CustomLineCap)
            m_customEndCap = Value
            OnLineInvalid()
        End Set
    End Property

    <Description("The color used to render the line during drawing operations.")> Public Overridable Property BorderColor() As Color
        Get
            Return m_borderColor
        End Get
        Set(ByVal Value As Color)
            m_borderColor = Value
            OnLineInvalid()
        End Set
    End Property

    <Description("Determines the appearance of the line when rendered")> Public Overridable Property Style() As LineStyleEnum
        Get
            Return m_style
        End Get
        Set(ByVal Value As LineStyleEnum)
            ' The path is not rebuilt here; the new style's shape appears once Update, Validate or
            ' the Pivots setter calls SetGraphicsPath.
            m_style = Value
            OnLineInvalid()
        End Set
    End Property

    <Description("The width of the pen used to render a line.")> Public Overridable Property Width() As Single
        Get
            Return m_width
        End Get
        Set(ByVal Value As Single)
            ' The width does not affect the path or bounds built here. It is serialized only when
            ' it differs from 1.
            m_width = Value
            OnLineInvalid()
        End Set
    End Property

    <Description("Indicates whether the line is currently visible and rendered during drawing operations.")> Public Overridable Property Visible() As Boolean
        Get
            Return m_visible
        End Get
        Set(ByVal Value As Boolean)
            If m_visible <> Value Then
                m_visible = Value
                OnLineInvalid()
            End If
        End Set
    End Property

#End Region

#Region "Line Methods"

    <Description("Returns a string that represents the current object.")> Public Overrides Function ToString() As String
        ' Returns the collection key, so it requires m_key to be set.
        Return m_key.ToString()
    End Function

    ''' <summary>
    ''' The pivot is inserted undocked at the caller's index. Update then re-docks the ends,
    ''' validates and rebuilds the paths before handlers are wired and PivotAdded and LineInvalid
    ''' are raised.
    ''' </summary>
    <Description("Adds a pivot to the line.")> Public Overridable Function AddPivot(ByVal Position As Integer, ByVal Location As Point) As Pivot
        Dim objPivot As Pivot

        objPivot = New Pivot
        objPivot.Location = Location
        objPivot.Dock = Pivot.DockEnum.None
        m_pivots.Insert(Position, objPivot)
        Me.Update()
        SetEventHandlersWithKey()
        OnPivotAdded(objPivot)
        OnLineInvalid()

        Return objPivot
    End Function

    ''' <summary>
    ''' The insertion index comes from GetPivotAfter, and 0 is treated as no segment found, so
    ''' Nothing is returned and nothing is added. With an empty collection intPosition stays 0 and
    ''' the pivot becomes the first one.
    ''' </summary>
    <Description("Adds a pivot to the line and calculates the position.")> Public Overridable Function AddPivot(ByVal Location As Point) As Pivot
        Dim objPivot As Pivot
        Dim intPosition As Integer

        objPivot = New Pivot
        If m_pivots.Count > 0 Then
            intPosition = GetPivotAfter(Location)
            If intPosition = 0 Then Return Nothing
        End If

        objPivot.Location = Location
        objPivot.Dock = Pivot.DockEnum.None
        m_pivots.Insert(intPosition, objPivot)
        Me.Update()
        SetEventHandlersWithKey()
        OnPivotAdded(objPivot)
        OnLineInvalid()

        Return objPivot
    End Function

    ''' <summary>
    ''' The anchor is set before insertion so the first Update and Validate already treat the pivot
    ''' as anchored to the shape.
    ''' </summary>
    <Description("Adds a pivot to the line anchored to a shape.")> Public Overridable Function AddPivot(ByVal Position As Integer, ByVal Location As Point, ByVal Shape As Shape, ByVal Anchor As Pivot.AnchorEnum) As Pivot
        Dim objPivot As Pivot

        objPivot = New Pivot
        objPivot.Location = Location
        objPivot.Shape = Shape
        objPivot.Dock = Pivot.DockEnum.None
        objPivot.Anchor = Anchor

        m_pivots.Insert(Position, objPivot)
        Me.Update()
        SetEventHandlersWithKey()
        OnPivotAdded(objPivot)
        OnLineInvalid()

        Return objPivot
    End Function

    <Description("Adds an existing pivot to the line.")> Public Overridable Sub AddPivot(ByVal Position As Integer, ByVal ExistingPivot As Pivot)

        ' Three preconditions are enforced in order: the pivot must exist, must have an Owner, and
        ' that Owner must be another line.
        If ExistingPivot Is Nothing Then Throw New Exception("Pivot is not set to an a valid object reference.")
        If ExistingPivot.Owner Is Nothing Then Throw New Exception("Pivot must have valid owner. Use the Owner property to set an owner line.")
        If ExistingPivot.Owner Is Me Then Throw New Exception("Existing pivot has to be from different line.")

        ' The instance is inserted as is; this method does not change its Owner.
        m_pivots.Insert(Position, ExistingPivot)
        Me.Update()
        SetEventHandlersWithKey()
        AddHandler ExistingPivot.LocationChanged, AddressOf LocationChangedEventHandler
        OnLineInvalid()
    End Sub

    <Description("Gets a pivot from a location.")> Public Overridable Function PivotFromLocation(ByVal x As Integer, ByVal y As Integer) As Pivot
        ' Returns the first pivot whose 6x6 handle box contains the point, or Nothing when none
        ' does.
        Return HitTest(x, y)
    End Function

    <Description("Gets a pivot from a location.")> Public Overridable Function PivotFromLocation(ByVal Location As Point) As Pivot
        Return HitTest(Location.X, Location.Y)
    End Function

    <Description("Updates the line's graphics path to reflect all changes made to it.")> Public Overridable Overloads Sub Update()
        ' UpdateDocks runs first unless docking is suspended. Validate then re-docks the ends
        ' again under the same conditions, updates every pivot and rebuilds both paths, so the
        ' final two calls rebuild them once more.
        If m_suspendDock = False Then UpdateDocks()
        Validate()
        SetGraphicsPath()
        SetSelectionPath()
    End Sub

    <Description("Suspends line auto-docking.")> Public Overridable Sub SuspendDock()
        ' Affects Update and Validate alike; the caller must call ResumeDock to restore end
        ' re-docking.
        m_suspendDock = True
    End Sub

    <Description("Resumes line auto-docking.")> Public Overridable Sub ResumeDock()
        m_suspendDock = False
    End Sub

    <Description("Calls the OnLineInvalidate sub which raises an event indicating that it should be redrawn")> Public Overridable Sub Invalidate()
        OnLineInvalid()
    End Sub

#End Region

#Region "Line Rectangle"

    ''' <summary>
    ''' Valid only as of the last SetGraphicsPath, and rounded to whole pixels.
    ''' </summary>
    <Description("Returns the rectangle object which fully bounds this line.")> Public Overridable ReadOnly Property Rectangle() As Rectangle
        Get
            Return m_rectangle
        End Get
    End Property

#End Region

#Region "Archiving Functions"

    <Description("Serializes the line as xml.")> Public Overridable Function Serialize() As String
        ' Writes no "key" attribute, since the empty default key is skipped.
        Return SerializeWithKey()
    End Function

    <Description("Serializes the line as xml.")> Public Overridable Function Serialize(ByVal Key As Object) As String
        ' Key.ToString is called, so a Nothing key fails here.
        Return SerializeWithKey(Key.ToString())
    End Function

    <Description("Deserializes the line from XML.")> Public Overridable Sub Deserialize(ByVal XML As String, ByVal Shapes As Shapes)
        ' Loads into this existing instance: present attributes overwrite current values and the
        ' pivot collection is cleared and rebuilt.
        DeserializeWithKey(XML, Shapes)
    End Sub

    <Description("Sets the event handlers for this line.")> Public Sub SetEventHandlers()
        SetEventHandlersWithKey()
    End Sub

#End Region

#Region "Line Events"

#Region "Invalidate"

    Public Event LineInvalid(ByVal sender As Object, ByVal Rect As Rectangle)

    ''' <summary>
    ''' The rectangle sent is m_rectangle as last computed, so raising this before a path rebuild
    ''' reports the earlier bounds.
    ''' </summary>
    <Description("Causes the LineInvalid event to be raised for this object.")> Protected Overridable Sub OnLineInvalid()
        'raise the LineInvalid event passing the source (passed in) and the line rectangle (instance variable)
        RaiseEvent LineInvalid(Me, m_rectangle)
    End Sub

#End Region

    Public Event SelectedChanged(ByVal sender As Object)

    <Description("Causes the SelectedChanged event to be raised for this object.")> Protected Overridable Sub OnSelectedChanged()
        RaiseEvent SelectedChanged(Me)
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

#Region "Line Events"

    ''' <summary>
    ''' Shape move, rotate and scale all lead to the same full Validate, which re-docks ends and
    ''' moves attached pivots with the shape.
    ''' </summary>
    Private Sub OnMove(ByVal sender As Object, ByVal p As System.Drawing.Point)
        If m_validating = False Then Validate()
    End Sub

    Private Sub OnRotate(ByVal sender As Object, ByVal angle As Single)
        If m_validating = False Then Validate()
    End Sub

    Private Sub OnScale(ByVal sender As Object, ByVal r As System.Drawing.Rectangle)
        If m_validating = False Then Validate()
    End Sub

    ''' <summary>
    ''' Validates before re-raising so that PivotDockChanged subscribers see the recomputed pivots
    ''' and paths.
    ''' </summary>
    Private Sub PivotDockChangedHandler(ByVal sender As Object)
        If m_validating = False Then Validate()
        OnPivotDockChanged(sender)
    End Sub

    Private Sub PivotAnchorChangedHandler(ByVal sender As Object)
        If m_validating = False Then Validate()
        OnPivotAnchorChanged(sender)
    End Sub

    ''' <summary>
    ''' Also attached directly by the existing-pivot AddPivot overload, in addition to the wiring in
    ''' SetEventHandlersWithKey.
    ''' </summary>
    Private Sub LocationChangedEventHandler(ByVal sender As Object)
        If m_validating = False Then Validate()
        OnPivotLocationChanged(sender)
    End Sub


#End Region

#Region "Pivot Events"

    Private Sub PivotInvalidHandler(ByVal sender As Object)
        If m_validating = False Then Validate()
    End Sub

    ''' <summary>
    ''' Wired to each pivot's PivotInvalid event; the line's own LineInvalid is raised before the
    ''' pivot-level event.
    ''' </summary>
    Private Sub PivotInvalidatedHandler(ByVal sender As Object)
        OnLineInvalid()
        OnPivotInvalid(sender)
    End Sub

#End Region

#Region "Annotation Events"

    ''' <summary>
    ''' Annotation events are forwarded unchanged with the annotation's sender.
    ''' </summary>
    Private Sub AnnotationSelectedChangedHandler(ByVal sender As Object)
        OnAnnotationSelectedChanged(sender)
    End Sub

    Private Sub AnnotationTextChangedHandler(ByVal sender As Object)
        OnAnnotationTextChanged(sender)
    End Sub

    Private Sub AnnotationInvalidHandler(ByVal sender As Object)
        OnAnnotationInvalid(sender)
    End Sub

#End Region

#End Region

#Region "Serialisation"

    Public Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        ' Stores the full XML, key included, as one string, matching what the SerializationInfo
        ' constructor reads; m_key must be set.
        info.AddValue("Data", SerializeWithKey(m_key.ToString()))
    End Sub

    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        Clone = New Shape(SerializeWithKey())
    End Function

#End Region

#Region "Archiving"

    ''' <summary>
    ''' Booleans are written as "-1" or "0" through IIf and ToString, which CType converts back to
    ''' True or False when loading. Colours are written as ARGB integers and enums as their integer
    ''' values.
    ''' </summary>
    Private Function SerializeWithKey(Optional ByVal Key As String = "") As String
        Dim doc As New XmlDocument()
        Dim converter As New XmlConvert()
        Dim elmChild As XmlElement
        Dim elmLine As XmlElement

        'create nodes and attributes for the document
        elmLine = doc.CreateElement("Line")
        ' An empty key leaves the attribute out, so DeserializeWithKey keeps the existing m_key.
        If Key <> "" Then elmLine.SetAttribute("key", Key)
        elmLine.SetAttribute("AutoDock", IIf(m_autoDocks = True, -1, 0).ToString)
        elmLine.SetAttribute("Selected", IIf(m_selected = True, -1, 0).ToString)
        elmLine.SetAttribute("AllowExpand", IIf(m_allowExpand = True, -1, 0).ToString)
        elmLine.SetAttribute("Visible", IIf(m_visible = True, -1, 0).ToString)
        ' ToArgb packs alpha, red, green and blue into one signed Int32; the default black becomes
        ' -16777216 because alpha 255 sets the sign bit.
        elmLine.SetAttribute("BorderColor", m_borderColor.ToArgb().ToString)
        elmLine.SetAttribute("BorderStyle", CType(m_borderStyle, Integer).ToString)
        elmLine.SetAttribute("StartCap", CType(m_startCap, Integer).ToString)
        elmLine.SetAttribute("EndCap", CType(m_endCap, Integer).ToString)
        elmLine.SetAttribute("Style", CType(m_style, Integer).ToString)
        elmLine.SetAttribute("ShowSelected", IIf(m_showSelected = True, -1, 0).ToString)
        If m_tooltip <> "" Then elmLine.SetAttribute("Tooltip", m_tooltip)
        ' XmlConvert writes the Single in culture-invariant form, matching XmlConvert.ToSingle
        ' when loading.
        If m_width <> 1.0! Then elmLine.SetAttribute("Width", XmlConvert.ToString(m_width))

        doc.AppendChild(elmLine)

        ' Only AdjustableArrowCap instances are written; any other CustomLineCap type is left out
        ' of the XML.
        If Not m_customStartCap Is Nothing Then
            If TypeOf m_customStartCap Is AdjustableArrowCap Then
                Dim cap As AdjustableArrowCap = CType(m_customStartCap, AdjustableArrowCap)
                elmChild = doc.CreateElement("CustomStartCap")
                elmChild.SetAttribute("Type", "AdjustableArrowCap")
                elmChild.SetAttribute("Filled", IIf(cap.Filled = True, -1, 0).ToString)
                elmChild.SetAttribute("Height", XmlConvert.ToString(cap.Height))
                elmChild.SetAttribute("MiddleInset", XmlConvert.ToString(cap.MiddleInset))
                elmChild.SetAttribute("Width", XmlConvert.ToString(cap.Width))
                elmChild.SetAttribute("WidthScale", XmlConvert.ToString(cap.WidthScale))
                cap = Nothing
                elmLine.AppendChild(elmChild)
            End If
        End If


        If Not m_customEndCap Is Nothing Then
            If TypeOf m_customEndCap Is AdjustableArrowCap Then
                Dim cap As AdjustableArrowCap = CType(m_customEndCap, AdjustableArrowCap)
                elmChild = doc.CreateElement("CustomEndCap")
                elmChild.SetAttribute("Type", "AdjustableArrowCap")
                elmChild.SetAttribute("Filled", IIf(cap.Filled = True, -1, 0).ToString)
                elmChild.SetAttribute("Height", XmlConvert.ToString(cap.Height))
                elmChild.SetAttribute("MiddleInset", XmlConvert.ToString(cap.MiddleInset))
                elmChild.SetAttribute("Width", XmlConvert.ToString(cap.Width))
                elmChild.SetAttribute("WidthScale", XmlConvert.ToString(cap.WidthScale))
                cap = Nothing
                elmLine.AppendChild(elmChild)
            End If
        End If

        ' Each pivot serializes itself given this line, and the fragments are joined in collection
        ' order, which DeserializeWithKey relies on to restore the start and end.
        If m_pivots.Count > 0 Then
            Dim pivot As Pivot
            Dim sb As New StringBuilder()

            elmChild = doc.CreateElement("Pivots")

            For Each pivot In m_pivots
                sb.Append(pivot.Serialize(Me))
            Next

            elmChild.InnerXml = sb.ToString
            elmLine.AppendChild(elmChild)
        End If

        ' The document has a single Line root and no XML declaration is added, so the output is
        ' just that element's markup.
        Return doc.OuterXml
    End Function

    ''' <summary>
    ''' Under On Error Resume Next, any failing statement is skipped and execution continues, so a
    ''' missing or malformed attribute leaves that property at its current value instead of
    ''' throwing.
    ''' </summary>
    Private Function DeserializeWithKey(ByVal XML As String, ByVal Shapes As Shapes) As String
        'Create objects used in the function and open the stream for reading
        On Error Resume Next
        Dim doc As New XmlDocument()
        Dim converter As New XmlConvert
        Dim objAttribute As XmlAttribute
        Dim elmRoot As XmlNode
        Dim elmChild As XmlNode
        Dim objPivot As Pivot

        ' With no resolver, LoadXml does not fetch external DTDs or entities referenced by the
        ' input.
        doc.XmlResolver = Nothing
        doc.LoadXml(XML)

        'Search the XMLdocument for the root node
        elmRoot = doc.SelectSingleNode("//Line")

        ' The key is optional; when it is absent m_key keeps its previous value.
        If Not elmRoot.Attributes.GetNamedItem("key") Is Nothing Then
            m_key = (elmRoot.Attributes.GetNamedItem("key").Value)
        End If


        objAttribute = CType(elmRoot.Attributes.GetNamedItem("AllowExpand"), XmlAttribute)
        ' AllowExpand is optional and converted from "-1" or "0" back to a Boolean.
        If Not objAttribute Is Nothing Then Me.AllowExpand = CType(CType(objAttribute.InnerText, Boolean), Boolean)

        ' These values go through the public setters, so each assignment raises LineInvalid.
        Me.BorderColor = Color.FromArgb(CInt(elmRoot.Attributes.GetNamedItem("BorderColor").InnerText))
        Me.BorderStyle = CType(elmRoot.Attributes.GetNamedItem("BorderStyle").InnerText, DashStyle)
        Me.StartCap = CType(elmRoot.Attributes.GetNamedItem("StartCap").InnerText, LineCap)
        Me.EndCap = CType(elmRoot.Attributes.GetNamedItem("EndCap").InnerText, LineCap)
        Me.Style = CType(elmRoot.Attributes.GetNamedItem("Style").InnerText, LineStyleEnum)

        ' Assigned to the field directly, so no event is raised.
        If Not elmRoot.Attributes.GetNamedItem("Tooltip") Is Nothing Then m_tooltip = (elmRoot.Attributes.GetNamedItem("Tooltip").Value)

        objAttribute = CType(elmRoot.Attributes.GetNamedItem("Width"), XmlAttribute)
        ' Width is optional; when absent the current width, 1 by default, is kept.
        If Not objAttribute Is Nothing Then Me.Width = XmlConvert.ToSingle(CType(objAttribute.Value, String))

        elmChild = elmRoot.SelectSingleNode("./CustomStartCap")
        If Not elmChild Is Nothing Then
            objAttribute = CType(elmChild.Attributes.GetNamedItem("Type"), XmlAttribute)
            If Not objAttribute Is Nothing Then
                If objAttribute.Value = "AdjustableArrowCap" Then
                    ' The arrow cap is built from its Width and Height, then its fill, middle
                    ' inset and width scale are applied to the new instance.
                    Me.CustomStartCap = New AdjustableArrowCap(XmlConvert.ToSingle(elmChild.Attributes.GetNamedItem("Width").Value), _
                                                          XmlConvert.ToSingle(elmChild.Attributes.GetNamedItem("Height").Value))
                    With CType(Me.CustomStartCap, AdjustableArrowCap)
                        .Filled = CType(CType(elmChild.Attributes.GetNamedItem("Filled").InnerText, Boolean), Boolean)
                        .MiddleInset = XmlConvert.ToSingle(elmChild.Attributes.GetNamedItem("MiddleInset").Value)
                        .WidthScale = XmlConvert.ToSingle(elmChild.Attributes.GetNamedItem("WidthScale").Value)
                    End With
                End If
            End If
        End If

        elmChild = elmRoot.SelectSingleNode("./CustomEndCap")
        If Not elmChild Is Nothing Then
            objAttribute = CType(elmChild.Attributes.GetNamedItem("Type"), XmlAttribute)
            If Not objAttribute Is Nothing Then
                If objAttribute.Value = "AdjustableArrowCap" Then
                    Me.CustomEndCap = New AdjustableArrowCap(XmlConvert.ToSingle(elmChild.Attributes.GetNamedItem("Width").Value), _
                                                          XmlConvert.ToSingle(elmChild.Attributes.GetNamedItem("Height").Value))
                    With CType(Me.CustomEndCap, AdjustableArrowCap)
                        .Filled = CType(CType(elmChild.Attributes.GetNamedItem("Filled").InnerText, Boolean), Boolean)
                        .MiddleInset = XmlConvert.ToSingle(elmChild.Attributes.GetNamedItem("MiddleInset").Value)
                        .WidthScale = XmlConvert.ToSingle(elmChild.Attributes.GetNamedItem("WidthScale").Value)
                    End With
                End If
            End If
        End If

        'Add Pivots to the line, no need to populate line defaults
        m_pivots.Clear()
        ' The //Pivots query searches the whole document. In the single-root layout
        ' SerializeWithKey writes, that is this line's Pivots element, and each child element
        ' becomes one Pivot resolved against Shapes.
        elmChild = elmRoot.SelectSingleNode("//Pivots")
        If Not elmChild Is Nothing Then
            Dim node As XmlNode
            For Each node In elmChild.ChildNodes
                objPivot = New Pivot(node.OuterXml, Shapes)
                If Not objPivot Is Nothing Then m_pivots.Add(objPivot)
            Next
        End If

        ' AutoDocks is set after the pivots load so SetUpdateDock reaches the restored ends. Its
        ' setter acts only when the value differs from the current one.
        Me.AutoDocks = CType(CType(elmRoot.Attributes.GetNamedItem("AutoDock").InnerText, Boolean), Boolean)
        Me.Visible = CType(CType(elmRoot.Attributes.GetNamedItem("Visible").InnerText, Boolean), Boolean)
        ' Restoring the selection raises SelectedChanged when the value changes.
        Me.Selected = CType(CType(elmRoot.Attributes.GetNamedItem("Selected").InnerText, Boolean), Boolean)
        If Not elmRoot.Attributes.GetNamedItem("ShowSelected") Is Nothing Then Me.ShowSelected = CType(CType(elmRoot.Attributes.GetNamedItem("ShowSelected").InnerText, Boolean), Boolean)

        ' Handlers and paths come last, once the pivots and style are restored.
        SetEventHandlersWithKey()
        SetGraphicsPath()
        SetSelectionPath()
    End Function

    ''' <summary>
    ''' Copies appearance and docking flags only. Pivots, tag, tooltip, selection, AllowExpand,
    ''' ShowSelected and LineJoin are not copied.
    ''' </summary>
    Protected Overridable Sub FromPrototype(ByVal Prototype As Line)
        If Prototype Is Nothing Then Return

        Dim objProto As Line = CType(Prototype, Line)
        ' AutoDocks goes first so its SetUpdateDock and UpdateDocks calls act on this line's
        ' existing end pivots.
        Me.AutoDocks = CType(objProto.AutoDocks, Boolean)
        Me.Sharing = CType(objProto.Sharing, Boolean)
        Me.BorderColor = CType(objProto.BorderColor, Color)
        Me.BorderStyle = CType(objProto.BorderStyle, DashStyle)
        Me.EndCap = CType(objProto.EndCap, LineCap)
        Me.StartCap = CType(objProto.StartCap, LineCap)
        ' The caps are assigned by reference, so this line and the prototype hold the same
        ' CustomLineCap objects.
        Me.CustomEndCap = CType(objProto.CustomEndCap, CustomLineCap)
        Me.CustomStartCap = CType(objProto.CustomStartCap, CustomLineCap)
        Me.Style = CType(objProto.Style, LineStyleEnum)
        Me.Visible = CType(objProto.Visible, Boolean)
        Me.Width = CType(objProto.Width, Single)
        ' The pen is taken only when the prototype has one, so a pen already set on this line is
        ' otherwise kept.
        If Not objProto.CustomPen Is Nothing Then Me.CustomPen = CType(objProto.CustomPen, Pen)
        objProto = Nothing
    End Sub

    ''' <summary>
    ''' Shape events and the anchor and dock events are wired only for pivots with a Shape.
    ''' Location, invalidation and annotation events are wired for every pivot in the collection.
    ''' </summary>
    Friend Sub SetEventHandlersWithKey()
        'Set handlers for Pivots
        Dim objPivot As Pivot

        For Each objPivot In m_pivots
            If objPivot.Shape Is Nothing = False Then
                AddHandler objPivot.Shape.ShapeMove, AddressOf OnMove
                AddHandler objPivot.Shape.ShapeRotate, AddressOf OnRotate
                AddHandler objPivot.Shape.ShapeScale, AddressOf OnScale

                AddHandler objPivot.AnchorChanged, AddressOf PivotAnchorChangedHandler
                AddHandler objPivot.DockChanged, AddressOf PivotDockChangedHandler
            End If

            AddHandler objPivot.LocationChanged, AddressOf LocationChangedEventHandler
            AddHandler objPivot.PivotInvalid, AddressOf PivotInvalidatedHandler
            AddHandler objPivot.AnnotationInvalid, AddressOf AnnotationInvalidHandler
            AddHandler objPivot.AnnotationSelectedChanged, AddressOf AnnotationSelectedChangedHandler
            AddHandler objPivot.AnnotationTextChanged, AddressOf AnnotationTextChangedHandler

        Next
    End Sub

#End Region

#Region "Shape Graphics"

    ''' <summary>
    ''' Resets the shared path and refills it according to m_style, then recomputes m_rectangle from
    ''' the result.
    ''' </summary>
    Private Function SetGraphicsPath() As GraphicsPath
        Dim objPivot As Pivot

        Dim path As GraphicsPath = m_skipPath
        path.Reset()

        Select Case m_style

            Case Line.LineStyleEnum.Line
                Dim p As Point
                Dim notFirst As Boolean

                For Each objPivot In m_pivots
                    ' Straight style joins consecutive pivots, so n pivots give n-1 segments and a
                    ' single pivot leaves the path empty.
                    If notFirst = True Then path.AddLine(p, objPivot.Location)
                    p = objPivot.Location
                    notFirst = True
                Next

            Case Line.LineStyleEnum.Curve
                ' The array is sized to the pivot count, and AddCurve draws a curve through every
                ' pivot location in order.
                Dim arrPoints((m_pivots.Count - 1)) As Point
                Dim i As Integer

                For Each objPivot In m_pivots
                    arrPoints(i) = objPivot.Location
                    i += 1
                Next

                path.AddCurve(arrPoints)

            Case Line.LineStyleEnum.Bezier
                ' Only the first four pivots are used and extra pivots are ignored. With two
                ' pivots the last two entries stay at the default Point (0,0).
                Dim arrPoints(3) As Point
                Dim i As Integer

                For Each objPivot In m_pivots
                    If i < 4 Then
                        arrPoints(i) = objPivot.Location
                        i += 1
                    End If
                Next

                path.AddBeziers(arrPoints)
        End Select

        ' Clears only the local reference; m_skipPath still holds the rebuilt path.
        path = Nothing

        ' Each bound is rounded, so GetBounds of (10.4, 20.6, 99.6, 50.2) becomes Rectangle (10,
        ' 21, 100, 50).
        m_rectangle = Rectangle.Round(m_skipPath.GetBounds())
    End Function

    ''' <summary>
    ''' Both handle paths are cleared and refilled, with each pivot's ellipse going to exactly one
    ''' of them according to its AllowMove value at this moment.
    ''' </summary>
    Protected Overridable Sub SetSelectionPath()
        Dim objPivot As Pivot
        Dim p As New Point
        Dim r As New Rectangle

        m_selectionPath.Reset()
        m_lockedPath.Reset()

        'Set handles on pivots
        Dim w As New Size(6, 6)

        ' Each handle is a 6x6 box centred on the pivot, so a pivot at (100,50) gets the box
        ' (97,47,6,6), the same box HitTest checks.
        r.Size = w
        For Each objPivot In m_pivots
            p = objPivot.Location
            p.X -= 3
            p.Y -= 3
            r.Location = p

            If objPivot.AllowMove = True Then
                m_selectionPath.AddEllipse(r)
            Else : m_lockedPath.AddEllipse(r)
            End If

        Next
    End Sub

#End Region

#Region "Docking"

    ''' <summary>
    ''' Only the first and last pivots are re-docked, and only when their own mblnAutoDocks flag is
    ''' set; middle pivots are never re-docked here.
    ''' </summary>
    Private Sub UpdateDocks()
        'sets the docks for the pivots
        If Me.m_pivots Is Nothing = False Then
            If Me.m_pivots.Count = 0 Then Exit Sub

            Dim objPivot As Pivot

            objPivot = CType(Me.m_pivots(0), Pivot)
            If objPivot.mblnAutoDocks = True Then objPivot.Dock = Me.GetDock(objPivot)
            If Me.m_pivots.Count > 1 Then
                objPivot = CType(Me.m_pivots(Me.m_pivots.Count - 1), Pivot)
                If objPivot.mblnAutoDocks = True Then objPivot.Dock = Me.GetDock(objPivot)
            End If
        End If
    End Sub

    ''' <summary>
    ''' With one pivot only index 0 is changed, since the first and last pivots are then the same
    ''' object.
    ''' </summary>
    Private Sub SetUpdateDock(ByVal Value As Boolean)
        If Me.m_pivots.Count = 0 Then Exit Sub

        Dim objPivot As Pivot

        objPivot = CType(Me.m_pivots(0), Pivot)
        objPivot.mblnAutoDocks = Value
        If Me.m_pivots.Count > 1 Then
            objPivot = CType(Me.m_pivots(Me.m_pivots.Count - 1), Pivot)
            objPivot.mblnAutoDocks = Value
        End If
    End Sub

    ''' <summary>
    ''' Chooses the side of the pivot's shape facing its neighbour along the line, which is index 1
    ''' for the start and Count-2 for the end. The shape centre is compared with the neighbour's
    ''' shape centre, or with the neighbour's own location when it has no shape or is anchored.
    ''' </summary>
    Protected Overridable Function GetDock(ByVal objPivot As Pivot) As Pivot.DockEnum
        Dim original As Point
        Dim neighbour As Point
        Dim objNeighbour As Pivot
        Dim intX As Integer
        Dim intY As Integer

        If m_pivots.Count < 2 Then Return Pivot.DockEnum.None 'then no shape present
        If objPivot.Shape Is Nothing = True Then Return Pivot.DockEnum.None

        If objPivot Is CType(Me.m_pivots(0), Pivot) Then
            objNeighbour = CType(m_pivots(1), Pivot)
        Else
            objNeighbour = CType(m_pivots(m_pivots.Count - 2), Pivot)
        End If

        With objPivot
            If .Shape Is Nothing = True Then
                original = .Location
            Else
                original = .Shape.Location
                ' Integer division gives the centre, so a shape at (10,10) sized 101x51 has centre
                ' (60,35).
                original.X += .Shape.Rectangle.Width \ 2
                original.Y += .Shape.Rectangle.Height \ 2
            End If
        End With

        With objNeighbour
            If .Shape Is Nothing Or .Anchor <> Pivot.AnchorEnum.None Then

                neighbour = .Location
            Else
                neighbour = .Shape.Location
                neighbour.X += .Shape.Rectangle.Width \ 2
                neighbour.Y += .Shape.Rectangle.Height \ 2
            End If
        End With

        intX = neighbour.X - original.X
        intY = neighbour.Y - original.Y


        'compare co-ordinate
        If Math.Abs(intY) > Math.Abs(intX) Then
            ' The vertical axis wins only when |dy| is strictly larger. A centre (50,25) with
            ' neighbour (60,-100) gives dx=10 and dy=-125, so Top.
            If intY > 0 Then
                Return Pivot.DockEnum.Bottom
            Else : Return Pivot.DockEnum.Top
            End If
        Else
            ' Ties go horizontal, and a zero offset in both axes falls through to Left.
            If intX > 0 Then
                Return Pivot.DockEnum.Right
            Else : Return Pivot.DockEnum.Left
            End If
        End If
    End Function

    ''' <summary>
    ''' Mirrors SetUpdateDock: only the end pivots receive the sharing flag.
    ''' </summary>
    Private Sub SetSharing(ByVal Value As Boolean)
        Dim objPivot As Pivot

        objPivot = CType(m_pivots(0), Pivot)
        objPivot.Sharing = Value
        If Me.m_pivots.Count > 1 Then
            objPivot = CType(Me.m_pivots(Me.m_pivots.Count - 1), Pivot)
            objPivot.Sharing = Value
        End If
    End Sub

#End Region

#Region "Point and Pivot Maths"

    ''' <summary>
    ''' Pivots are tested in collection order, so the first box that overlaps the point wins.
    ''' Rectangle.Contains includes the left and top edges but not the right and bottom ones, so a
    ''' pivot at (100,50) hits x 97 to 102 and y 47 to 52.
    ''' </summary>
    Private Function HitTest(ByVal x As Integer, ByVal y As Integer) As Pivot
        Dim objTestPivot As Pivot

        For Each objTestPivot In m_pivots
            Dim rect As New Rectangle(objTestPivot.Location.X - 3, objTestPivot.Location.Y - 3, 6, 6)
            Dim testRect As Rectangle = rect

            If testRect.Contains(x, y) = True Then
                Return objTestPivot
            End If
        Next
    End Function

    ''' <summary>
    ''' Picks the atan ratio by the point's quadrant around the centre, giving radians within that
    ''' quadrant. Single division gives infinity rather than an exception when a denominator is
    ''' zero.
    ''' </summary>
    Private Function GetAngle(ByVal X As Single, ByVal Y As Single, ByVal centerX As Single, ByVal centerY As Single) As Double
        If centerX >= X And centerY >= Y Then
            Return Math.Atan((centerX - X) / (centerY - Y))
        ElseIf Y >= centerY And centerX >= X Then
            Return Math.Atan((Y - centerY) / (centerX - X))
        ElseIf X > centerX And Y > centerY Then
            Return Math.Atan((X - centerX) / (Y - centerY))
        ElseIf centerY > Y And X > centerX Then
            Return Math.Atan((centerY - Y) / (X - centerX))
        End If
    End Function

    ''' <summary>
    ''' Adds a quadrant offset in degrees. Around (0,0), point (-10,-10) gives atan(1)=45, and
    ''' (10,10) gives 45+180=225.
    ''' </summary>
    Private Function GetPivotAngle(ByVal X As Single, ByVal Y As Single, ByVal centerX As Single, ByVal centerY As Single) As Double
        If centerX >= X And centerY >= Y Then
            Return GetDegrees(Math.Atan((centerX - X) / (centerY - Y)))
        ElseIf Y >= centerY And centerX >= X Then
            Return GetDegrees(Math.Atan((Y - centerY) / (centerX - X))) + 90
        ElseIf X > centerX And Y > centerY Then
            Return GetDegrees(Math.Atan((X - centerX) / (Y - centerY))) + 180
        ElseIf centerY > Y And X > centerX Then
            Return GetDegrees(Math.Atan((centerY - Y) / (X - centerX))) + 270
        End If
    End Function

    ''' <summary>
    ''' Radians to degrees: Math.PI gives 180.
    ''' </summary>
    Private Function GetDegrees(ByVal Radians As Double) As Double
        Return 180 / Math.PI * Radians
    End Function

    Private Function GetRadians(ByVal Degrees As Double) As Double
        Dim result As Double = Degrees * Math.PI / 180.0

        Return result
    End Function

#End Region

#Region "Validating"

    ''' <summary>
    ''' Needs at least two pivots. Only the two ends get ChangeAnchor and their mobjPivot set to the
    ''' adjacent pivot, then ends are re-docked if allowed. Every pivot is then updated, line-centre
    ''' positioning is applied, and the paths are rebuilt after m_validating is cleared.
    ''' </summary>
    Private Sub Validate()
        'validates the line and sets the pivot docks
        Dim lastPivot As Integer
        Dim objPivot As Pivot
        Dim isLineCentre As Boolean

        If m_pivots.Count < 2 Then Exit Sub
        m_validating = True

        lastPivot = m_pivots.Count - 1

        For Each objPivot In m_pivots
            ' All pivots are cleared first so that only the ends set below have ChangeAnchor True
            ' during this run.
            objPivot.ChangeAnchor = False
        Next

        objPivot = CType(m_pivots(0), Pivot)
        If objPivot.mblnAutoDocks = True Then
            If m_suspendDock = False Then objPivot.Dock = Me.GetDock(objPivot)
        End If
        ' The start is linked to index 1 and the end to Count-2, and with two pivots each end is
        ' linked to the other.
        objPivot.mobjPivot = CType(m_pivots(1), Pivot)
        objPivot.ChangeAnchor = True

        objPivot = CType(m_pivots(lastPivot), Pivot)
        If objPivot.mblnAutoDocks = True Then
            If m_suspendDock = False Then objPivot.Dock = Me.GetDock(objPivot)
        End If
        objPivot.mobjPivot = CType(m_pivots(lastPivot - 1), Pivot)
        objPivot.ChangeAnchor = True

        Dim intPivot As Integer

        For Each objPivot In m_pivots
            objPivot.Update()
            ' The scan only records whether any pivot needs centring, so the second loop runs only
            ' when at least one does.
            If isLineCentre = False Then
                'calc linecenter index once per run
                isLineCentre = (objPivot.Dock = Pivot.DockEnum.LineCentre OrElse objPivot.Anchor = Pivot.AnchorEnum.LineCentre OrElse objPivot.Anchor = Pivot.AnchorEnum.PivotCentre)
            End If
        Next

        If isLineCentre = True Then
            For Each objPivot In m_pivots
                ' LineCentre pivots are positioned between the first and last pivots of the whole
                ' line.
                If objPivot.Dock = Pivot.DockEnum.LineCentre OrElse objPivot.Anchor = Pivot.AnchorEnum.LineCentre Then objPivot.DoLineCenter(CType(m_pivots(0), Pivot), CType(m_pivots(lastPivot), Pivot))
                ' PivotCentre pivots sit between their immediate neighbours and are skipped at the
                ' ends. With five pivots, one at index 2 is centred between 1 and 3, while one at
                ' index 0 is left alone.
                If objPivot.Anchor = Pivot.AnchorEnum.PivotCentre Then If intPivot > 0 AndAlso intPivot < m_pivots.Count - 1 Then objPivot.DoLineCenter(CType(m_pivots(intPivot - 1), Pivot), CType(m_pivots(intPivot + 1), Pivot))
                intPivot += 1
            Next
        End If

        ' Cleared before the rebuild so events raised afterwards can validate again.
        m_validating = False
        SetGraphicsPath()
        SetSelectionPath()

    End Sub

#End Region

#Region "Adding"

    ''' <summary>
    ''' Returns the index at which a new pivot should be inserted to split the matching segment, or
    ''' 0 when no segment matches, which AddPivot treats as failure.
    ''' </summary>
    Private Function GetPivotAfter(ByVal Location As Point) As Integer
        Dim testLeft As Double
        Dim testRight As Double
        Dim i As Integer

        For i = 0 To m_pivots.Count - 2
            Dim o, e As Point
            Dim rect As Rectangle
            Dim w, h As Integer

            o = CType(m_pivots(i), Pivot).Location
            e = CType(m_pivots(i + 1), Pivot).Location
            w = Math.Abs(e.X - o.X)
            h = Math.Abs(e.Y - o.Y)
            ' Forcing a minimum size of 1 gives horizontal and vertical segments a non-empty box
            ' that Contains can hit.
            If w = 0 Then w = 1
            If h = 0 Then h = 1

            If o.X < e.X And o.Y < e.Y Then rect = New Rectangle(o.X, o.Y, w, h)
            If o.X < e.X And o.Y >= e.Y Then rect = New Rectangle(o.X, e.Y, w, h)
            If o.X >= e.X And o.Y < e.Y Then rect = New Rectangle(e.X, o.Y, w, h)
            If o.X >= e.X And o.Y >= e.Y Then rect = New Rectangle(e.X, e.Y, w, h)

            ' Integer / yields Double, so a segment with no vertical extent gives an infinite
            ' slope instead of an exception.
            If rect.Contains(Location) Then
                testLeft = (e.X - o.X) / (e.Y - o.Y)
                testRight = (Location.X - o.X) / (Location.Y - o.Y)
                ' Both slopes must have the same sign. For pivots (0,0) and (100,100) with
                ' location (50,50), both are 1, so 1 is returned and the pivot goes between them;
                ' a slope of exactly 0 or NaN passes neither test.
                If testLeft < 0 And testRight < 0 Or testLeft > 0 And testRight > 0 Then Return i + 1
            End If
        Next
    End Function

#End Region

End Class
