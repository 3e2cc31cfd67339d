' Exposes the diagram control's collections, display settings and public operations, and hands
' most work to the renderer in mrenSourceRender or to helper routines of the class. Display
' setters mostly follow one sequence: change a renderer setting, re-render over mrctModelRect,
' then call d608439917c47866(hr). Saving, loading and the serialization constructor all pass
' through Serialize and DeSerialize, whose short forms set Children to True. mSuspended is set by
' SuspendModel and LoadModel and cleared by ResumeModel and LoadModel, and DrawModel skips drawing
' while it is True.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml
Imports Aldeno.ERM.Editing


Partial Public Class Model
    Inherits UserControl
    Implements ISerializable


#Region " Private Members "


    'Collections


    'Persistent store so actions can be undone.


    'Markers


    'Commandline
    Private mInteractiveMode As InteractiveModeEnum = InteractiveModeEnum.None
    ''' <summary>
    ''' Starts at None and is exposed through DeleteMode, whose setter stores the value without
    ''' re-rendering.
    ''' </summary>
    Private mDeleteMode As DeleteModeEnum = DeleteModeEnum.None

    'Drawing

    'Shape Boxes

    'Flags
    Private mDragScroll As Boolean = True
    ''' <summary>
    ''' This flag and mDragScroll above both default to True, so drag scrolling and rectangle
    ''' selection are on until a caller turns them off.
    ''' </summary>
    Private mDragSelect As Boolean = True
    ''' <summary>
    ''' Starts as SyncModeNormal; the SyncMode property only reads it and has no setter.
    ''' </summary>
    Private mSyncMode As SyncModeEnum = SyncModeEnum.SyncModeNormal

    ''' <summary>
    ''' Shape held by reference through DragShape; it stays Nothing until assigned.
    ''' </summary>
    Private mobjDragShape As Shape
    ''' <summary>
    ''' True from SuspendModel until ResumeModel, and during the rebuild inside LoadModel; DrawModel
    ''' checks it and does nothing while it is set. Defaults to False.
    ''' </summary>
    Private mSuspended As Boolean


#End Region

#Region " Public Events "

    Public Event LineRemoved As LineRemovedEventHandler

#End Region

#Region " Public Constructors "

    'Deserialisation Constructor
    <Description("Create a new model by deserialising it directly.")> _
    Public Sub New(ByVal si As SerializationInfo, ByVal sc As StreamingContext)

        MyBase.New()

        'Check the user has a valid license
        LicenseManager.IsValid(GetType(Model))

        ' InitializeModel runs before the stored XML is applied, so DeSerialize works on an
        ' initialised control rather than a bare UserControl.
        InitializeModel()

        ' The whole model is held as one string under the "Data" key; SerializationInfo.GetString
        ' throws a SerializationException if that key is absent. The one-argument DeSerialize
        ' passes Children as True.
        DeSerialize(si.GetString("Data"))

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Reads and writes the renderer's smoothing mode directly; the setter re-renders and redraws
    ''' only when the value actually changes, so assigning the current mode costs nothing.
    ''' </summary>
    <Description("Specifies the mode used to draw the model elements."), Category("Advanced")> _
    Overridable Property SmoothingMode() As SmoothingMode
        Get
            Return mrenSourceRender.SmoothingMode
        End Get
        Set(ByVal Value As SmoothingMode)

            'Fired the changed event if required
            If Value <> mrenSourceRender.SmoothingMode Then

                'Set the value on the grid
                mrenSourceRender.SmoothingMode = Value

                'Refresh the renderlist
                mrenSourceRender.RenderModel(mrctModelRect)

                'Redraw the model.
                d608439917c47866(hr)

            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning a new collection only replaces the mobjShapes reference; nothing in the setter
    ''' rebuilds the render lists or redraws.
    ''' </summary>
    <Description("Provides access to the model's shapes collection."), Category("Data"), Browsable(False)> _
    Public Property Shapes() As Shapes
        Get
            Return mobjShapes
        End Get
        Set(ByVal Value As Shapes)
            mobjShapes = Value
        End Set
    End Property

    ''' <summary>
    ''' Computed by GetSelectedShapes on every read rather than stored in a field.
    ''' </summary>
    <Description("Returns the currently selected shapes collection."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property SelectedShapes() As Shapes
        Get
            Return GetSelectedShapes()
        End Get
    End Property

    ''' <summary>
    ''' Like Shapes, the setter swaps the mobjLines reference only, with no render or redraw.
    ''' </summary>
    <Description("Provides access to the model's lines collection."), Category("Data"), Browsable(False)> _
    Public Property Lines() As Lines
        Get
            Return mobjLines
        End Get
        Set(ByVal Value As Lines)
            mobjLines = Value
        End Set
    End Property

    ''' <summary>
    ''' Computed by GetSelectedLines on every read rather than stored.
    ''' </summary>
    <Description("Returns the currently selected lines collection."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property SelectedLines() As Lines
        Get
            Return GetSelectedLines()
        End Get
    End Property

    ''' <summary>
    ''' Plain reference swap of mGrouping; no render follows.
    ''' </summary>
    <Description("Provides access to the model's grouping collection."), Category("Data"), Browsable(False)> _
    Public Property Grouping() As Grouping
        Get
            Return mGrouping
        End Get
        Set(ByVal Value As Grouping)
            mGrouping = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain get and set; assigning a prototype causes no render or redraw.
    ''' </summary>
    <Description("Sets or gets the shape that will be the model prototype."), Category("Data"), Browsable(False)> _
    Overridable Property Prototype() As Shape
        Get
            Return hz
        End Get
        Set(ByVal Value As Shape)
            hz = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain get and set over mobjDragShape; no render or redraw on assignment.
    ''' </summary>
    <Description("Sets or gets the shape that will be used to display drag operations."), Category("Data"), Browsable(False)> _
    Overridable Property DragShape() As Shape
        Get
            Return mobjDragShape
        End Get
        Set(ByVal Value As Shape)
            mobjDragShape = Value
        End Set
    End Property

    ''' <summary>
    ''' Besides storing the style, the setter maps it onto the renderer: Realtime gives Solid
    ''' decorations and any other value gives Normal. Unlike the grid and shadow setters it neither
    ''' re-renders nor redraws.
    ''' </summary>
    <Description("Sets or retrieves the method used to render actions in the model."), Category("Behavior")> _
    Overridable Property ActionStyle() As ActionStyleEnum
        Get
            Return d228e0b071bd6b3a
        End Get
        Set(ByVal Value As ActionStyleEnum)
            d228e0b071bd6b3a = Value

            If Value = ActionStyleEnum.Realtime Then
                mrenSourceRender.DecorationStyle = Aldeno.ERM.Render.DecorationStyleEnum.Solid
            Else
                mrenSourceRender.DecorationStyle = Aldeno.ERM.Render.DecorationStyleEnum.Normal
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored only; the setter touches no renderer state.
    ''' </summary>
    <Description("Sets or retrieves the method used to render actions in the model."), Category("Behavior")> _
    Overridable Property InteractiveMode() As InteractiveModeEnum
        Get
            Return mInteractiveMode
        End Get
        Set(ByVal Value As InteractiveModeEnum)
            mInteractiveMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored only; the setter touches no renderer state.
    ''' </summary>
    <Description("Sets or retrieves the method used to render actions in the model."), Category("Behavior")> _
    Overridable Property DeleteMode() As DeleteModeEnum
        Get
            Return mDeleteMode
        End Get
        Set(ByVal Value As DeleteModeEnum)
            mDeleteMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Swaps the mobjAction reference; actions held by the previous list are no longer reachable
    ''' through the model.
    ''' </summary>
    <Description("Sets or gets a reference to model's undo list."), Category("Data"), Browsable(False)> _
    Public Property UndoList() As UndoList
        Get
            Return mobjAction
        End Get
        Set(ByVal Value As UndoList)
            mobjAction = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the renderer's flag; the setter re-renders and redraws only when the flag
    ''' changes.
    ''' </summary>
    <Description("Sets or retrieves a boolean value determining if the model renders shadows."), Category("Behavior")> _
    Overridable Property ShowShadows() As Boolean
        Get
            Return mrenSourceRender.DrawShadows
        End Get
        Set(ByVal Value As Boolean)


            'Fired the changed event if required
            If mrenSourceRender.DrawShadows <> Value Then

                mrenSourceRender.DrawShadows = Value

                'Refresh the renderlist
                mrenSourceRender.RenderModel(mrctModelRect)

                'Refresh the drawing
                d608439917c47866(hr)

            End If
        End Set
    End Property

    ''' <summary>
    ''' Guarded like ShowShadows: re-render and redraw happen only when the value differs from the
    ''' renderer's current flag.
    ''' </summary>
    <Description("Determines if the model renders the current selection path for shapes and lines."), Category("Behavior")> _
    Overridable Property ShowSelection() As Boolean
        Get
            Return mrenSourceRender.ShowSelection
        End Get
        Set(ByVal Value As Boolean)
            If mrenSourceRender.ShowSelection <> Value Then

                mrenSourceRender.ShowSelection = Value

                'Refresh the renderlist
                mrenSourceRender.RenderModel(mrctModelRect)

                'Refresh the drawing
                d608439917c47866(hr)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored without any render or redraw.
    ''' </summary>
    <Description("Determines if the model shows tooltips for shapes, lines and pivots."), Category("Behavior")> _
    Overridable Property ShowTooltips() As Boolean
        Get
            Return hx
        End Get
        Set(ByVal Value As Boolean)
            hx = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the guarded setters, this one re-renders and redraws on every assignment, even when
    ''' the offset is unchanged.
    ''' </summary>
    <Description("Sets or retrieves a point used to offset the shadows in the model."), Category("Appearance")> _
    Overridable Property ShadowOffset() As Point
        Get
            Return mrenSourceRender.ShadowOffset
        End Get
        Set(ByVal Value As Point)
            mrenSourceRender.ShadowOffset = Value

            'Refresh the renderlist
            mrenSourceRender.RenderModel(mrctModelRect)

            'Refresh the drawing
            d608439917c47866(hr)
        End Set
    End Property

    ''' <summary>
    ''' Re-renders and redraws on every assignment, with no check for an unchanged colour.
    ''' </summary>
    <Description("Sets or retrieves the color used to render the grid."), Category("Appearance")> _
    Property GridColor() As Color
        Get
            Return mrenSourceRender.GridColor
        End Get
        Set(ByVal Value As Color)
            mrenSourceRender.GridColor = Value

            'Refresh the renderlist
            mrenSourceRender.RenderModel(mrctModelRect)

            'Refresh the drawing
            d608439917c47866(hr)
        End Set
    End Property

    ''' <summary>
    ''' Also unguarded: each assignment re-renders and redraws, even for the same size.
    ''' </summary>
    <Description("Sets or retrieves the size object used to determine the grid spacing."), Category("Layout")> _
    Overloads Property GridSize() As Size
        Get
            Return mrenSourceRender.GridSize
        End Get
        Set(ByVal Value As Size)
            mrenSourceRender.GridSize = Value

            'Refresh the renderlist
            mrenSourceRender.RenderModel(mrctModelRect)

            'Refresh the drawing
            d608439917c47866(hr)
        End Set
    End Property

    ''' <summary>
    ''' Guarded: an unchanged style skips the render and redraw.
    ''' </summary>
    <Description("Sets or retrieves the size object used to determine the grid spacing."), Category("Appearance")> _
    Overloads Property GridStyle() As Render.GridStyleEnum
        Get
            Return mrenSourceRender.GridStyle
        End Get
        Set(ByVal Value As Render.GridStyleEnum)
            If mrenSourceRender.GridStyle <> Value Then
                mrenSourceRender.GridStyle = Value

                'Refresh the renderlist
                mrenSourceRender.RenderModel(mrctModelRect)

                'Refresh the drawing
                d608439917c47866(hr)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the new size and then calls UpdateTranslatedSize; no render or redraw follows here,
    ''' unlike the zoom setter.
    ''' </summary>
    <Description("Sets or retrieves the size of the internal model."), Category("Layout")> _
    Public Property ModelSize() As Size
        Get
            Return hy
        End Get
        Set(ByVal Value As Size)
            hy = Value

            'Retrieve the translated size
            UpdateTranslatedSize()

            'Set the scrollbar change flag
            UpdateTranslatedSize()
        End Set
    End Property

    ''' <summary>
    ''' Guarded: the render and redraw run only when the grid flag actually changes.
    ''' </summary>
    <Description("Sets or retrieves a boolean value determining if the model renders the grid."), Category("Behavior")> _
    Public Overloads Property ShowGrid() As Boolean
        Get
            Return mrenSourceRender.DrawGrid
        End Get
        Set(ByVal Value As Boolean)
            If mrenSourceRender.DrawGrid <> Value Then
                mrenSourceRender.DrawGrid = Value

                'Refresh the renderlist
                mrenSourceRender.RenderModel(mrctModelRect)

                'Refresh the drawing
                d608439917c47866(hr)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only stored here; nothing already in the model is realigned when it changes.
    ''' </summary>
    <Description("Sets or retrieves a boolean value determining if shapes and lines are aligned to the grid."), Category("Behavior")> _
    Public Overloads Property AlignGrid() As Boolean
        Get
            Return mAlignGrid
        End Get
        Set(ByVal Value As Boolean)
            mAlignGrid = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True through mDragScroll; stored without side effects.
    ''' </summary>
    <Description("Sets or retrieves if the model scrolls when a shape is dragged out of the display window rectangle."), Category("Behavior")> _
    Public Property DragScroll() As Boolean
        Get
            Return mDragScroll
        End Get
        Set(ByVal Value As Boolean)
            mDragScroll = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True through mDragSelect; stored without side effects.
    ''' </summary>
    <Description("Determines if shapes are selected by dragging a rectangle around them."), Category("Behavior")> _
    Public Property DragSelect() As Boolean
        Get
            Return mDragSelect
        End Get
        Set(ByVal Value As Boolean)
            mDragSelect = Value
        End Set
    End Property

    ''' <summary>
    ''' Mirrors mSuspended, so it reads True between SuspendModel and ResumeModel and while
    ''' LoadModel is rebuilding.
    ''' </summary>
    <Description("Retrieves boolean value determining wether render adn draw operations are suspended."), Category("Data"), Browsable(False)> _
    ReadOnly Property Suspended() As Boolean
        Get
            Return mSuspended
        End Get
    End Property

    ''' <summary>
    ''' Returned by reference; RenderModel(Rectangle) and LoadModel call CreateShapeRenderList
    ''' before rendering.
    ''' </summary>
    <Description("Retrieves the renderlist object containing all shapes to be rendered."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property ShapeRenderList() As RenderList
        Get
            Return c90fed8eeb0769ef
        End Get
    End Property

    ''' <summary>
    ''' Returned by reference; RenderModel(Rectangle) and LoadModel call CreateLineRenderList before
    ''' rendering.
    ''' </summary>
    <Description("Retrieves the renderlist object containing all Lines to be rendered."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property LineRenderList() As RenderList
        Get
            Return a36f28c0096af636
        End Get
    End Property

    ''' <summary>
    ''' Every renderer-backed property reads mrenSourceRender on each access, so assigning a new
    ''' renderer changes what they report; the setter itself does not re-render or carry settings
    ''' over.
    ''' </summary>
    <Description("Gets or sets an instance of the render class used to draw the model."), Category("Data"), Browsable(False)> _
    Public Property Render() As Render
        Get
            Return mrenSourceRender
        End Get
        Set(ByVal Value As Aldeno.ERM.Render)
            mrenSourceRender = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the renderer's Bitmap property as it stands; no render is triggered by reading it.
    ''' </summary>
    <Description("Returns the current render bitmap."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property RenderBitmap() As Bitmap
        Get
            Return mrenSourceRender.Bitmap
        End Get
    End Property

    ''' <summary>
    ''' Held in the renderer as a factor and exposed as a percentage: setting 200 stores 200 / 100 =
    ''' 2, and reading then gives 2 * 100 = 200.
    ''' </summary>
    <Description("Sets or retrieves the current zoom level as a percentage."), Category("Behavior")> _
    Public Property Zoom() As Integer
        Get
            Return mrenSourceRender.Zoom * 100
        End Get
        Set(ByVal Value As Integer)
            ' A value equal to the current percentage does nothing, so no render or ZoomChanged
            ' event fires for a repeated value.
            If Value <> mrenSourceRender.Zoom * 100 Then
                ' The old percentage is captured before the renderer changes, because jx is called
                ' with both the old and the new value.
                Dim intZoom As Integer = mrenSourceRender.Zoom * 100

                mrenSourceRender.Zoom = Value / 100

                'Retrieve the translated size
                UpdateTranslatedSize()

                'Set the scrollbar change flag
                jx(intZoom, Value)

                'Refresh the renderlist
                mrenSourceRender.RenderModel(mrctModelRect)

                'Refresh the drawing
                If DesignMode Then
                    ' The redraw runs only in design mode; at run time this setter re-renders but
                    ' makes no d608439917c47866 call.
                    d608439917c47866(hr)
                End If

                ' Raised last, with the new percentage, after the renderer, translated size and
                ' render have all been updated.
                OnZoomChanged(Value)

            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of mSyncMode, which starts as SyncModeNormal.
    ''' </summary>
    <Description("Returns the current synchronisation mode of the model."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property SyncMode() As SyncModeEnum
        Get
            Return mSyncMode
        End Get
    End Property

    ''' <summary>
    ''' Guarded: the render and redraw happen only when the correction flag changes.
    ''' </summary>
    <Description("Sets or retrieves the value of the zoom gamma correction property."), Category("Advanced")> _
    Public Overloads Property AlphaCorrection() As Boolean
        Get
            Return mrenSourceRender.AlphaCorrection
        End Get
        Set(ByVal Value As Boolean)
            If Value <> mrenSourceRender.AlphaCorrection Then
                mrenSourceRender.AlphaCorrection = Value

                'Refresh the renderlist
                mrenSourceRender.RenderModel(mrctModelRect)

                'Refresh the drawing
                d608439917c47866(hr)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Protected accessor over mobjTextEdit, available to derived classes; no render on assignment.
    ''' </summary>
    <Description("Sets the annotation to be edited by the UUI editor"), Browsable(False)> _
    Protected Property EditAnnotation() As Annotation
        Get
            Return mobjTextEdit
        End Get
        Set(ByVal Value As Annotation)
            mobjTextEdit = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Without a location the command runs at New Point, which is (0, 0).
    ''' </summary>
    <Description("Performs commands such as clipboard operations on the model.")> _
    Public Overridable Sub DoCommand(ByVal Command As String)
        ExecuteCommand(Command, New Point)
    End Sub

    <Description("Performs commands such as clipboard operations on the model at the specified location.")> _
    Public Overridable Sub DoCommand(ByVal Command As String, ByVal ModelLocation As Point)
        ExecuteCommand(Command, ModelLocation)
    End Sub

    ''' <summary>
    ''' Mouse coordinates go through jt before the command runs, the same conversion PointToModel
    ''' uses.
    ''' </summary>
    <Description("Performs commands such as clipboard operations on the model at the specified location.")> _
    Public Overridable Sub DoCommand(ByVal Command As String, ByVal e As MouseEventArgs)
        ExecuteCommand(Command, jt(e.X, e.Y))
    End Sub

    'Serialize
    <Description("Serializes the model as xml.")> _
    Public Overridable Function Serialize() As String
        ' The parameterless form includes children, matching the one-argument DeSerialize.
        Return SerializeModel(True)
    End Function

    <Description("Serializes the model as xml.")> _
    Public Overridable Function Serialize(ByVal Children As Boolean) As String
        Return SerializeModel(Children)
    End Function

    'DeSerialize
    <Description("Deserializes xml as a new model.")> _
    Public Overridable Sub DeSerialize(ByVal XML As String)
        ' Children defaults to True, matching Serialize().
        DeserializeModel(XML, True)
    End Sub

    <Description("Deserializes xml as a new model.")> _
    Public Overridable Sub DeSerialize(ByVal XML As String, ByVal Children As Boolean)
        DeserializeModel(XML, Children)
    End Sub

    'Save and Load
    <Description("Saves the model to the path and filename specified.")> _
    Public Overridable Sub SaveModel(ByVal Path As String)
        ' The serialized string is parsed into an XmlDocument before writing, so text that is not
        ' well-formed XML makes LoadXml throw an XmlException and nothing is written; Save
        ' overwrites an existing file at Path.
        Dim xml As New XmlDocument

        xml.LoadXml(Serialize())
        xml.Save(Path)
    End Sub

    <Description("Opens a new model from the path specified.")> _
    Public Overridable Sub LoadModel(ByVal Path As String)
        Dim xml As New XmlDocument
        ' With XmlResolver set to Nothing the document does not fetch external entities or DTDs
        ' named in the file while loading.
        xml.XmlResolver = Nothing

        ' The file is read before any suspension, so a missing or malformed file throws while the
        ' current model and render state are untouched.
        xml.Load(Path)

        'Clear all the current contents.
        mrenSourceRender.SuspendRender()
        ' mSuspended is set alongside the renderer suspension so DrawModel calls made during
        ' deserialisation do nothing.
        mSuspended = True
        ' The document is passed back as its OuterXml string because DeSerialize takes text, not
        ' an XmlDocument.
        DeSerialize(xml.OuterXml, True)
        ' Both render lists are rebuilt over the whole model rectangle before resuming, so the
        ' render below works from the newly loaded contents.
        CreateShapeRenderList(mrctModelRect)
        CreateLineRenderList(mrctModelRect)
        mrenSourceRender.ResumeRender()
        mSuspended = False

        'Refresh the drawing
        mrenSourceRender.RenderModel(mrctModelRect)
        ' Drawn only after mSuspended is cleared and the render has finished.
        d608439917c47866(hr)

    End Sub

    ''' <summary>
    ''' Suspends the renderer and shape ordering and sets mSuspended; ResumeModel reverses the same
    ''' three steps.
    ''' </summary>
    <Description("Suspends render, draw and layout operations for a model object.")> _
    Public Overridable Sub SuspendModel()
        mrenSourceRender.SuspendRender()
        mobjShapes.SuspendOrder()
        mSuspended = True
    End Sub

    <Description("Suspends render, draw and layout operations for a model object.")> _
    Public Overridable Sub ResumeModel()
        mrenSourceRender.ResumeRender()
        mobjShapes.ResumeOrder()
        mSuspended = False
    End Sub

    <Description("Draws the model specified by the current drawing rectangle.")> _
    Public Overridable Sub DrawModel()

        ' While suspended the call is simply skipped and nothing is recorded for later, so a draw
        ' after ResumeModel is needed to show changes.
        If Not mSuspended Then
            d608439917c47866(hr)
        End If
    End Sub

    <Description("Draws the clipped model area specified by the current draw rectangle and the supplied clip rectangle.")> _
    Public Overridable Sub DrawModel(ByVal ClipRectangle As Rectangle)
        If Not mSuspended Then
            ' Same as the parameterless form, but the caller's clip rectangle is passed in place
            ' of hr.
            d608439917c47866(ClipRectangle)
        End If
    End Sub

    ''' <summary>
    ''' Re-renders over the full model rectangle using the render lists as they are; neither
    ''' RenderModel overload calls d608439917c47866.
    ''' </summary>
    Public Overridable Sub RenderModel()
        mrenSourceRender.RenderModel(mrctModelRect)
    End Sub

    ''' <summary>
    ''' Shape and line render lists are recreated for the given rectangle before the renderer runs,
    ''' so the render reflects the current collections within that area.
    ''' </summary>
    Public Overridable Sub RenderModel(ByVal RenderRectangle As Rectangle)

        'Recreate the renderlist
        CreateShapeRenderList(RenderRectangle)
        CreateLineRenderList(RenderRectangle)

        'Redraw the model
        mrenSourceRender.RenderModel(RenderRectangle)
    End Sub

    <Description("Scrolls the viewable model to the supplied control.")> _
    Public Overridable Sub ScrollToShape(ByVal Shape As Shape)
        jp(Shape)
    End Sub

    <Description("Returns a model point from a mouse point.")> _
    Public Overridable Function PointToModel(ByVal x As Integer, ByVal y As Integer) As Point
        ' A direct wrapper over jt; every mouse-point overload in this class uses the same
        ' conversion.
        Return jt(x, y)
    End Function

    <Description("Returns a model point from a mouse point.")> _
    Public Overridable Function PointToModel(ByVal e As MouseEventArgs) As Point
        Return jt(e.X, e.Y)
    End Function

    <Description("Returns a shape from a mouse point.")> _
    Public Overridable Function ShapeFromPoint(ByVal e As MouseEventArgs) As Shape
        ' All four shape lookups pass False as the second argument of ShapeFromLocation; the mouse
        ' forms convert through jt first, and the model forms use the coordinates as given.
        Return ShapeFromLocation(jt(e.X, e.Y), False)
    End Function

    <Description("Returns a shape from a mouse point.")> _
    Public Overridable Function ShapeFromPoint(ByVal x As Integer, ByVal y As Integer) As Shape
        Return ShapeFromLocation(jt(x, y), False)
    End Function

    <Description("Returns a shape from a model point.")> _
    Public Overridable Function ShapeFromModel(ByVal Location As Point) As Shape
        Return ShapeFromLocation(Location, False)
    End Function

    <Description("Returns a shape from a model point.")> _
    Public Overridable Function ShapeFromModel(ByVal x As Integer, ByVal y As Integer) As Shape
        Dim poiLocation As New Point(x, y)
        Return ShapeFromLocation(poiLocation, False)
    End Function

    <Description("Returns all the shapes docked or anchored to a line.")> _
    Public Overridable Function ShapesFromLine(ByVal Line As Line) As Shapes
        Return GetShapesFromLine(Line)
    End Function

    ''' <summary>
    ''' For callers holding the line as Object, such as an event sender; a Line-typed argument binds
    ''' to the overload above. Anything that is not a Line, including Nothing, throws a plain
    ''' Exception before GetShapesFromLine runs.
    ''' </summary>
    Public Overridable Function ShapesFromLine(ByVal sender As Object) As Shapes

        If Not TypeOf sender Is Line Then Throw New Exception("Sender is not of type Aldeno.ERM.Line")

        Return GetShapesFromLine(sender)
    End Function

    <Description("Returns a line from a mouse point.")> _
    Public Overridable Function LineFromPoint(ByVal e As MouseEventArgs) As Line
        ' Line lookups take only a location; the mouse forms convert through jt and the model
        ' forms pass the point unchanged.
        Return LineFromLocation(jt(e.X, e.Y))
    End Function

    <Description("Returns a line from a mouse point.")> _
    Public Overridable Function LineFromPoint(ByVal x As Integer, ByVal y As Integer) As Line
        Return LineFromLocation(jt(x, y))
    End Function

    <Description("Returns a line from a model point.")> _
    Public Overridable Function LineFromModel(ByVal Location As Point) As Line
        Return LineFromLocation(Location)
    End Function

    <Description("Returns a line from a model point.")> _
    Public Overridable Function LineFromModel(ByVal x As Integer, ByVal y As Integer) As Line
        Dim poiLocation As New Point(x, y)
        Return LineFromLocation(poiLocation)
    End Function

    <Description("Returns all lines docked to a shape.")> _
    Public Overridable Function LinesFromShape(ByVal Shape As Shape) As Lines
        Return GetLinesFromShape(Shape)
    End Function

    <Description("Returns all lines docked to a shape.")> _
    Public Overridable Function LinesFromShape(ByVal sender As Object) As Lines
        ' Same check as ShapesFromLine: Nothing or any non-Shape sender throws before
        ' GetLinesFromShape is reached.
        If Not TypeOf sender Is Shape Then Throw New Exception("Sender is not of type Aldeno.ERM.Shape")

        Return GetLinesFromShape(sender)
    End Function

    <Description("Removes a shape and all related lines from a model.")> _
    Public Overridable Sub RemoveShape(ByVal Shape As Shape)
        ' b89b124d086cea02 does the removal; Refresh then invalidates the control and forces an
        ' immediate repaint.
        b89b124d086cea02(Shape)

        'Invalidate the main control to trigger a draw
        Refresh()
    End Sub

    <Description("Removes all shapes and lines from a model.")> _
    Public Overridable Sub Clear()

        'Remove and delete all shapes and lines
        mobjLines.Clear()
        ' Lines are emptied before shapes, then Refresh repaints the control at once.
        mobjShapes.Clear()

        'Invalidate the main control to trigger a draw
        Refresh()
    End Sub

    <Description("Resizes a model to contain all items in the model.")> _
    Public Overridable Sub ResizeModel()
        ' The parameterless form passes IncreaseOnly as False.
        jz(False)
    End Sub

    <Description("Resizes a model to contain all items in the model.")> _
    Public Overridable Sub ResizeModel(ByVal IncreaseOnly As Boolean)
        jz(IncreaseOnly)
    End Sub

#End Region

#Region " Protected Methods "

    <Description("Raises the shapes ShapeAdd event")> _
    Protected Overridable Sub OnShapeAdded(ByVal sender As Object)
        ' RaiseEvent does nothing when no handler is attached, so these raisers need no null
        ' check; overriding one lets a derived control act before or instead of notifying
        ' subscribers.
        RaiseEvent ShapeAdded(sender)
    End Sub

    <Description("Raises the shapes ShapeRemoved event")> _
    Protected Overridable Sub OnShapeRemoved(ByVal sender As Object)
        RaiseEvent ShapeRemoved(sender)
    End Sub

    <Description("Raises the Cleared event")> _
    Protected Overridable Sub OnCleared(ByVal sender As Object)
        RaiseEvent Cleared(sender)
    End Sub

    <Description("Raises the shape HandleChanged event")> _
    Protected Overridable Sub OnShapeHandleChanged(ByVal sender As Object, ByVal Handle As Shape.HandleType)
        ' The handle type is passed through unchanged so handlers know which handle of the shape
        ' changed.
        RaiseEvent ShapeHandleChanged(sender, Handle)
    End Sub

    <Description("Raises the shape Click event")> _
    Protected Overridable Sub OnShapeClick(ByVal sender As Object)
        RaiseEvent ShapeClick(sender)
    End Sub

    <Description("Raises the shape MouseUp event")> _
    Protected Overridable Sub OnShapeMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Forwards the original mouse arguments, so handlers see control coordinates rather than
        ' model coordinates.
        RaiseEvent ShapeMouseUp(sender, e)
    End Sub

    <Description("Raises the shape MouseDown event")> _
    Protected Overridable Sub OnShapeMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent ShapeMouseDown(sender, e)
    End Sub

    <Description("Raises the shape Enter event")> _
    Protected Overridable Sub OnShapeEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Enter and leave both forward the mouse arguments as received.
        RaiseEvent ShapeEnter(sender, e)
    End Sub

    <Description("Raises the shape Exit event")> _
    Protected Overridable Sub OnShapeLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent ShapeLeave(sender, e)
    End Sub

    <Description("Raises the shape DoubleClick event")> _
    Protected Overridable Sub OnShapeDoubleClick(ByVal sender As Object)
        RaiseEvent ShapeDoubleClick(sender)
    End Sub

    <Description("Raises the shape Move event")> _
    Protected Overridable Sub OnShapeMove(ByVal sender As Object)
        ' Move, rotate and resize raisers pass only the sender; handlers read the new geometry
        ' from the shape itself.
        RaiseEvent ShapeMove(sender)
    End Sub

    <Description("Raises the shape Rotate event")> _
    Protected Overridable Sub OnShapeRotate(ByVal sender As Object)
        RaiseEvent ShapeRotate(sender)
    End Sub

    <Description("Raises the shape Resize event")> _
    Protected Overridable Sub OnShapeResize(ByVal sender As Object)
        RaiseEvent ShapeResize(sender)
    End Sub

#End Region

End Class
