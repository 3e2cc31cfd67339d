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

    Private mStepX As Integer = 16
    Private mStepY As Integer = 16

    'Collections
    Private WithEvents mShapes As Shapes = New Shapes
    Private WithEvents mLines As Lines = New Lines

    Private mGrouping As Grouping = New Grouping

    'Persistent store so actions can be undone.
    Private mUndoList As New UndoList

    Private mTimer As New System.Timers.Timer

    'Markers
    Private mHandle As Shape.HandleType = Shape.HandleType.None

    Private mCaret As New Caret

    'Commandline
    Private mActionStyle As ActionStyleEnum = ActionStyleEnum.Realtime
    Private mInteractiveMode As InteractiveModeEnum = InteractiveModeEnum.None
    Private mDeleteMode As DeleteModeEnum = DeleteModeEnum.None

    'Drawing
    Private mRender As New Render

    'Shape Boxes
    Private mRenderRectangle As New Rectangle
    Private mDrawRectangle As New Rectangle

    'Flags
    Private mDragScroll As Boolean = True
    Private mDragSelect As Boolean = True
    Private mShowTooltips As Boolean = True
    Private mSyncMode As SyncModeEnum = SyncModeEnum.SyncModeNormal

    Private mPrototype As Shape
    Private mDragShape As Shape
    Private mEditAnnotation As Annotation
    Private mSuspended As Boolean
    Private mAlignGrid As Boolean

    Private mModelSize As Size

#End Region

#Region " Public Events "

    Public Event LineRemoved As LineRemovedEventHandler

#End Region

#Region " Public Constructors "

    'Deserialisation Constructor
    <Description("Create a new model by deserialising it directly.")> _
    Public Sub New(ByVal si As SerializationInfo, ByVal sc As StreamingContext)

        ' Field initializers run right after this call, so mShapes, mLines, mRender and the
        ' other fields already exist when DeSerialize fills them below. Nothing that touches
        ' those fields may come before it.
        MyBase.New()

        'Check the user has a valid license
        LicenseManager.IsValid(GetType(Model))

        ' The whole model arrives as one XML string under the "Data" key, and GetString throws
        ' a SerializationException if that key is absent. Children are loaded, the same as
        ' with DeSerialize(XML).
        DeSerialize(si.GetString("Data"))

    End Sub

#End Region

#Region " Properties "

    <Description("Specifies the mode used to draw the model elements."), Category("Advanced")> _
    Overridable Property SmoothingMode() As SmoothingMode
        Get
            Return mRender.SmoothingMode
        End Get
        Set(ByVal Value As SmoothingMode)

            'Fired the changed event if required
            If Value <> mRender.SmoothingMode Then

                'Set the value on the grid
                mRender.SmoothingMode = Value

                'Refresh the renderlist
                mRender.RenderModel(mRenderRectangle)

                'Redraw the model.
                Draw(mDrawRectangle)

            End If
        End Set
    End Property

    <Description("Provides access to the model's shapes collection."), Category("Data"), Browsable(False)> _
    Public Property Shapes() As Shapes
        Get
            Return mShapes
        End Get
        Set(ByVal Value As Shapes)
            ' mShapes is declared WithEvents, so assigning it moves any handlers declared with
            ' Handles mShapes to the new collection. Events from the old collection no longer
            ' reach this model. The render lists are not rebuilt here.
            mShapes = Value
        End Set
    End Property

    <Description("Returns the currently selected shapes collection."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property SelectedShapes() As Shapes
        Get
            Return GetSelectedShapes()
        End Get
    End Property

    <Description("Provides access to the model's lines collection."), Category("Data"), Browsable(False)> _
    Public Property Lines() As Lines
        Get
            Return mLines
        End Get
        Set(ByVal Value As Lines)
            ' mLines is declared WithEvents, so assigning it moves any handlers declared with
            ' Handles mLines to the new collection. Events from the old collection no longer
            ' reach this model. The render lists are not rebuilt here.
            mLines = Value
        End Set
    End Property

    <Description("Returns the currently selected lines collection."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property SelectedLines() As Lines
        Get
            Return GetSelectedLines()
        End Get
    End Property

    <Description("Provides access to the model's grouping collection."), Category("Data"), Browsable(False)> _
    Public Property Grouping() As Grouping
        Get
            Return mGrouping
        End Get
        Set(ByVal Value As Grouping)
            mGrouping = Value
        End Set
    End Property

    <Description("Sets or gets the shape that will be the model prototype."), Category("Data"), Browsable(False)> _
    Overridable Property Prototype() As Shape
        Get
            Return mPrototype
        End Get
        Set(ByVal Value As Shape)
            mPrototype = Value
        End Set
    End Property

    <Description("Sets or gets the shape that will be used to display drag operations."), Category("Data"), Browsable(False)> _
    Overridable Property DragShape() As Shape
        Get
            Return mDragShape
        End Get
        Set(ByVal Value As Shape)
            mDragShape = Value
        End Set
    End Property

    <Description("Sets or retrieves the method used to render actions in the model."), Category("Behavior")> _
    Overridable Property ActionStyle() As ActionStyleEnum
        Get
            Return mActionStyle
        End Get
        Set(ByVal Value As ActionStyleEnum)
            mActionStyle = Value

            ' Realtime maps to a Solid decoration, and every other style maps to Normal.
            ' Nothing is re-rendered here, so the change shows on the next render.
            If Value = ActionStyleEnum.Realtime Then
                mRender.DecorationStyle = Aldeno.ERM.Render.DecorationStyleEnum.Solid
            Else
                mRender.DecorationStyle = Aldeno.ERM.Render.DecorationStyleEnum.Normal
            End If
        End Set
    End Property

    <Description("Sets or retrieves the method used to render actions in the model."), Category("Behavior")> _
    Overridable Property InteractiveMode() As InteractiveModeEnum
        Get
            Return mInteractiveMode
        End Get
        Set(ByVal Value As InteractiveModeEnum)
            mInteractiveMode = Value
        End Set
    End Property

    <Description("Sets or retrieves the method used to render actions in the model."), Category("Behavior")> _
    Overridable Property DeleteMode() As DeleteModeEnum
        Get
            Return mDeleteMode
        End Get
        Set(ByVal Value As DeleteModeEnum)
            mDeleteMode = Value
        End Set
    End Property

    <Description("Sets or gets a reference to model's undo list."), Category("Data"), Browsable(False)> _
    Public Property UndoList() As UndoList
        Get
            Return mUndoList
        End Get
        Set(ByVal Value As UndoList)
            mUndoList = Value
        End Set
    End Property

    <Description("Sets or retrieves a boolean value determining if the model renders shadows."), Category("Behavior")> _
    Overridable Property ShowShadows() As Boolean
        Get
            Return mRender.DrawShadows
        End Get
        Set(ByVal Value As Boolean)


            'Fired the changed event if required
            If mRender.DrawShadows <> Value Then

                mRender.DrawShadows = Value

                'Refresh the renderlist
                mRender.RenderModel(mRenderRectangle)

                'Refresh the drawing
                Draw(mDrawRectangle)

            End If
        End Set
    End Property

    <Description("Determines if the model renders the current selection path for shapes and lines."), Category("Behavior")> _
    Overridable Property ShowSelection() As Boolean
        Get
            Return mRender.ShowSelection
        End Get
        Set(ByVal Value As Boolean)
            ' The comparison skips the full re-render and redraw when the value is unchanged.
            ' The render list is refreshed before Draw so the drawing reflects the new
            ' setting.
            If mRender.ShowSelection <> Value Then

                mRender.ShowSelection = Value

                'Refresh the renderlist
                mRender.RenderModel(mRenderRectangle)

                'Refresh the drawing
                Draw(mDrawRectangle)
            End If
        End Set
    End Property

    <Description("Determines if the model shows tooltips for shapes, lines and pivots."), Category("Behavior")> _
    Overridable Property ShowTooltips() As Boolean
        Get
            Return mShowTooltips
        End Get
        Set(ByVal Value As Boolean)
            mShowTooltips = Value
        End Set
    End Property

    <Description("Sets or retrieves a point used to offset the shadows in the model."), Category("Appearance")> _
    Overridable Property ShadowOffset() As Point
        Get
            Return mRender.ShadowOffset
        End Get
        Set(ByVal Value As Point)
            ' Unlike the guarded setters, ShadowOffset, GridColor and GridSize re-render and
            ' redraw on every set, even with an unchanged value.
            mRender.ShadowOffset = Value

            'Refresh the renderlist
            mRender.RenderModel(mRenderRectangle)

            'Refresh the drawing
            Draw(mDrawRectangle)
        End Set
    End Property

    <Description("Sets or retrieves the color used to render the grid."), Category("Appearance")> _
    Property GridColor() As Color
        Get
            Return mRender.GridColor
        End Get
        Set(ByVal Value As Color)
            mRender.GridColor = Value

            'Refresh the renderlist
            mRender.RenderModel(mRenderRectangle)

            'Refresh the drawing
            Draw(mDrawRectangle)
        End Set
    End Property

    <Description("Sets or retrieves the size object used to determine the grid spacing."), Category("Layout")> _
    Overloads Property GridSize() As Size
        Get
            Return mRender.GridSize
        End Get
        Set(ByVal Value As Size)
            mRender.GridSize = Value

            'Refresh the renderlist
            mRender.RenderModel(mRenderRectangle)

            'Refresh the drawing
            Draw(mDrawRectangle)
        End Set
    End Property

    <Description("Sets or retrieves the size object used to determine the grid spacing."), Category("Appearance")> _
    Overloads Property GridStyle() As Render.GridStyleEnum
        Get
            Return mRender.GridStyle
        End Get
        Set(ByVal Value As Render.GridStyleEnum)
            If mRender.GridStyle <> Value Then
                mRender.GridStyle = Value

                'Refresh the renderlist
                mRender.RenderModel(mRenderRectangle)

                'Refresh the drawing
                Draw(mDrawRectangle)
            End If
        End Set
    End Property

    <Description("Sets or retrieves the size of the internal model."), Category("Layout")> _
    Public Property ModelSize() As Size
        Get
            Return mModelSize
        End Get
        Set(ByVal Value As Size)
            ' There is no comparison, so every set recomputes the translated size and calls
            ' ModelSizeChanged, even with the same size.
            mModelSize = Value

            'Retrieve the translated size
            UpdateTranslatedSize()

            'Set the scrollbar change flag
            ModelSizeChanged()
        End Set
    End Property

    <Description("Sets or retrieves a boolean value determining if the model renders the grid."), Category("Behavior")> _
    Public Overloads Property ShowGrid() As Boolean
        Get
            Return mRender.DrawGrid
        End Get
        Set(ByVal Value As Boolean)
            If mRender.DrawGrid <> Value Then
                mRender.DrawGrid = Value

                'Refresh the renderlist
                mRender.RenderModel(mRenderRectangle)

                'Refresh the drawing
                Draw(mDrawRectangle)
            End If
        End Set
    End Property

    <Description("Sets or retrieves a boolean value determining if shapes and lines are aligned to the grid."), Category("Behavior")> _
    Public Overloads Property AlignGrid() As Boolean
        Get
            Return mAlignGrid
        End Get
        Set(ByVal Value As Boolean)
            mAlignGrid = Value
        End Set
    End Property

    <Description("Sets or retrieves if the model scrolls when a shape is dragged out of the display window rectangle."), Category("Behavior")> _
    Public Property DragScroll() As Boolean
        Get
            Return mDragScroll
        End Get
        Set(ByVal Value As Boolean)
            mDragScroll = Value
        End Set
    End Property

    <Description("Determines if shapes are selected by dragging a rectangle around them."), Category("Behavior")> _
    Public Property DragSelect() As Boolean
        Get
            Return mDragSelect
        End Get
        Set(ByVal Value As Boolean)
            mDragSelect = Value
        End Set
    End Property

    <Description("Retrieves boolean value determining wether render adn draw operations are suspended."), Category("Data"), Browsable(False)> _
    ReadOnly Property Suspended() As Boolean
        Get
            Return mSuspended
        End Get
    End Property

    <Description("Retrieves the renderlist object containing all shapes to be rendered."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property ShapeRenderList() As RenderList
        Get
            Return mShapeRenderList
        End Get
    End Property

    <Description("Retrieves the renderlist object containing all Lines to be rendered."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property LineRenderList() As RenderList
        Get
            Return mLineRenderList
        End Get
    End Property

    <Description("Gets or sets an instance of the render class used to draw the model."), Category("Data"), Browsable(False)> _
    Public Property Render() As Render
        Get
            Return mRender
        End Get
        Set(ByVal Value As Aldeno.ERM.Render)
            ' Smoothing, shadows, grid, zoom, selection and alpha correction are all read and
            ' written through mRender. Replacing it therefore replaces every one of those
            ' settings, and the render bitmap, at once.
            mRender = Value
        End Set
    End Property

    <Description("Returns the current render bitmap."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property RenderBitmap() As Bitmap
        Get
            Return mRender.Bitmap
        End Get
    End Property

    <Description("Sets or retrieves the current zoom level as a percentage."), Category("Behavior")> _
    Public Property Zoom() As Integer
        Get
            Return mRender.Zoom
        End Get
        Set(ByVal Value As Integer)
            If Value <> mRender.Zoom Then
                Dim intZoom As Integer = mRender.Zoom

                ' The translated size and the scrollbars are updated first, then the render
                ' list is refreshed at the new zoom.
                mRender.Zoom = Value

                'Retrieve the translated size
                UpdateTranslatedSize()

                'Set the scrollbar change flag
                UpdateScrollbars()

                'Refresh the renderlist
                mRender.RenderModel(mRenderRectangle)

                'Refresh the drawing
                If DesignMode Then
                    ' At run time no Draw is issued from this setter; only the designer view
                    ' is redrawn immediately.
                    Draw(mDrawRectangle)
                End If

                ' Raised last, after the render list is refreshed, and only when the zoom
                ' actually changed. Handlers reading Zoom see the new value.
                OnZoomChanged(Value)

            End If
        End Set
    End Property

    <Description("Returns the current synchronisation mode of the model."), Category("Data"), Browsable(False)> _
    Public ReadOnly Property SyncMode() As SyncModeEnum
        Get
            Return mSyncMode
        End Get
    End Property

    <Description("Sets or retrieves the value of the zoom gamma correction property."), Category("Advanced")> _
    Public Overloads Property AlphaCorrection() As Boolean
        Get
            Return mRender.AlphaCorrection
        End Get
        Set(ByVal Value As Boolean)
            If Value <> mRender.AlphaCorrection Then
                mRender.AlphaCorrection = Value

                'Refresh the renderlist
                mRender.RenderModel(mRenderRectangle)

                'Refresh the drawing
                Draw(mDrawRectangle)
            End If
        End Set
    End Property

    <Description("Sets the annotation to be edited by the UUI editor"), Browsable(False)> _
    Protected Property EditAnnotation() As Annotation
        Get
            Return mEditAnnotation
        End Get
        Set(ByVal Value As Annotation)
            mEditAnnotation = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

    <Description("Performs commands such as clipboard operations on the model.")> _
    Public Overridable Sub DoCommand(ByVal Command As String)
        ' With no location given, the command runs at the model origin (0, 0).
        ExecuteCommand(Command, New Point)
    End Sub

    <Description("Performs commands such as clipboard operations on the model at the specified location.")> _
    Public Overridable Sub DoCommand(ByVal Command As String, ByVal ModelLocation As Point)
        ExecuteCommand(Command, ModelLocation)
    End Sub

    <Description("Performs commands such as clipboard operations on the model at the specified location.")> _
    Public Overridable Sub DoCommand(ByVal Command As String, ByVal e As MouseEventArgs)
        ' Mouse coordinates are converted to model coordinates first. The Point overload
        ' expects model coordinates already.
        ExecuteCommand(Command, GetModelPoint(e.X, e.Y))
    End Sub

    'Serialize
    <Description("Serializes the model as xml.")> _
    Public Overridable Function Serialize() As String
        Return SerializeModel(True)
    End Function

    <Description("Serializes the model as xml.")> _
    Public Overridable Function Serialize(ByVal Children As Boolean) As String
        Return SerializeModel(Children)
    End Function

    'DeSerialize
    <Description("Deserializes xml as a new model.")> _
    Public Overridable Sub DeSerialize(ByVal XML As String)
        DeserializeModel(XML, True)
    End Sub

    <Description("Deserializes xml as a new model.")> _
    Public Overridable Sub DeSerialize(ByVal XML As String, ByVal Children As Boolean)
        DeserializeModel(XML, Children)
    End Sub

    'Save and Load
    <Description("Saves the model to the path and filename specified.")> _
    Public Overridable Sub SaveModel(ByVal Path As String)
        Dim xml As New XmlDocument

        ' The serialized text is parsed again before saving, so malformed output raises an
        ' XmlException and nothing is written. Save replaces any existing file at Path.
        ' Children are included, because Serialize() passes True.
        xml.LoadXml(Serialize())
        xml.Save(Path)
    End Sub

    <Description("Opens a new model from the path specified.")> _
    Public Overridable Sub LoadModel(ByVal Path As String)
        Dim xml As New XmlDocument
        ' With no resolver, the document does not fetch external DTDs or entities named in the
        ' file. Only the file itself is read.
        xml.XmlResolver = Nothing

        xml.Load(Path)

        'Clear all the current contents.
        mRender.SuspendRender()
        ' Both the render and the mSuspended flag are suspended before DeSerialize, so
        ' DrawModel does nothing while shapes and lines are being added. If Load or
        ' DeSerialize throws, nothing below runs, and both stay suspended until ResumeModel is
        ' called.
        mSuspended = True
        DeSerialize(xml.OuterXml, True)
        ' The render lists are rebuilt from the loaded shapes and lines before the render
        ' resumes. This way the first render after loading uses the new contents, not the
        ' lists built for the previous model.
        CreateShapeRenderList(mRenderRectangle)
        CreateLineRenderList(mRenderRectangle)
        mRender.ResumeRender()
        mSuspended = False

        'Refresh the drawing
        mRender.RenderModel(mRenderRectangle)
        Draw(mDrawRectangle)

    End Sub

    <Description("Suspends render, draw and layout operations for a model object.")> _
    Public Overridable Sub SuspendModel()
        mRender.SuspendRender()
        mShapes.SuspendOrder()
        ' Shape ordering is suspended as well as rendering, so pair every call with
        ' ResumeModel, which resumes both. LoadModel suspends only the render.
        mSuspended = True
    End Sub

    <Description("Suspends render, draw and layout operations for a model object.")> _
    Public Overridable Sub ResumeModel()
        mRender.ResumeRender()
        mShapes.ResumeOrder()
        ' Resuming does not draw. Call RenderModel or DrawModel to show changes made while
        ' suspended.
        mSuspended = False
    End Sub

    <Description("Draws the model specified by the current drawing rectangle.")> _
    Public Overridable Sub DrawModel()

        ' Only DrawModel checks mSuspended; the property setters call Draw directly and are
        ' not gated by this flag. A request made while suspended is dropped, not queued.
        If Not mSuspended Then
            Draw(mDrawRectangle)
        End If
    End Sub

    <Description("Draws the clipped model area specified by the current draw rectangle and the supplied clip rectangle.")> _
    Public Overridable Sub DrawModel(ByVal ClipRectangle As Rectangle)
        If Not mSuspended Then
            Draw(ClipRectangle)
        End If
    End Sub

    Public Overridable Sub RenderModel()
        ' The render lists are not rebuilt here; the existing lists are rendered with the
        ' stored render rectangle. The overload below rebuilds both lists first.
        mRender.RenderModel(mRenderRectangle)
    End Sub

    Public Overridable Sub RenderModel(ByVal RenderRectangle As Rectangle)

        'Recreate the renderlist
        CreateShapeRenderList(RenderRectangle)
        ' Both lists are rebuilt for the rectangle passed in, not mRenderRectangle, and must
        ' be complete before the render uses them.
        CreateLineRenderList(RenderRectangle)

        'Redraw the model
        mRender.RenderModel(RenderRectangle)
    End Sub

    <Description("Scrolls the viewable model to the supplied control.")> _
    Public Overridable Sub ScrollToShape(ByVal Shape As Shape)
        ScrollShapeIntoView(Shape)
    End Sub

    <Description("Returns a model point from a mouse point.")> _
    Public Overridable Function PointToModel(ByVal x As Integer, ByVal y As Integer) As Point
        Return GetModelPoint(x, y)
    End Function

    <Description("Returns a model point from a mouse point.")> _
    Public Overridable Function PointToModel(ByVal e As MouseEventArgs) As Point
        Return GetModelPoint(e.X, e.Y)
    End Function

    <Description("Returns a shape from a mouse point.")> _
    Public Overridable Function ShapeFromPoint(ByVal e As MouseEventArgs) As Shape
        ' ShapeFromPoint and LineFromPoint take control coordinates and convert them through
        ' GetModelPoint. ShapeFromModel and LineFromModel use the point exactly as given.
        Return GetShapeAt(GetModelPoint(e.X, e.Y), False)
    End Function

    <Description("Returns a shape from a mouse point.")> _
    Public Overridable Function ShapeFromPoint(ByVal x As Integer, ByVal y As Integer) As Shape
        Return GetShapeAt(GetModelPoint(x, y), False)
    End Function

    <Description("Returns a shape from a model point.")> _
    Public Overridable Function ShapeFromModel(ByVal Location As Point) As Shape
        Return GetShapeAt(Location, False)
    End Function

    <Description("Returns a shape from a model point.")> _
    Public Overridable Function ShapeFromModel(ByVal x As Integer, ByVal y As Integer) As Shape
        Dim poiLocation As New Point(x, y)
        Return GetShapeAt(poiLocation, False)
    End Function

    <Description("Returns all the shapes docked or anchored to a line.")> _
    Public Overridable Function ShapesFromLine(ByVal Line As Line) As Shapes
        Return GetShapesFromLine(Line)
    End Function

    Public Overridable Function ShapesFromLine(ByVal sender As Object) As Shapes

        ' TypeOf ... Is returns False for Nothing, so a null sender throws here as well as a
        ' sender of another type.
        If Not TypeOf sender Is Line Then Throw New Exception("Sender is not of type Aldeno.ERM.Line")

        Return GetShapesFromLine(sender)
    End Function

    <Description("Returns a line from a mouse point.")> _
    Public Overridable Function LineFromPoint(ByVal e As MouseEventArgs) As Line
        Return GetLineAt(GetModelPoint(e.X, e.Y))
    End Function

    <Description("Returns a line from a mouse point.")> _
    Public Overridable Function LineFromPoint(ByVal x As Integer, ByVal y As Integer) As Line
        Return GetLineAt(GetModelPoint(x, y))
    End Function

    <Description("Returns a line from a model point.")> _
    Public Overridable Function LineFromModel(ByVal Location As Point) As Line
        Return GetLineAt(Location)
    End Function

    <Description("Returns a line from a model point.")> _
    Public Overridable Function LineFromModel(ByVal x As Integer, ByVal y As Integer) As Line
        Dim poiLocation As New Point(x, y)
        Return GetLineAt(poiLocation)
    End Function

    <Description("Returns all lines docked to a shape.")> _
    Public Overridable Function LinesFromShape(ByVal Shape As Shape) As Lines
        Return GetLinesFromShape(Shape)
    End Function

    <Description("Returns all lines docked to a shape.")> _
    Public Overridable Function LinesFromShape(ByVal sender As Object) As Lines
        ' TypeOf ... Is returns False for Nothing, so a null sender throws here as well as a
        ' sender of another type.
        If Not TypeOf sender Is Shape Then Throw New Exception("Sender is not of type Aldeno.ERM.Shape")

        Return GetLinesFromShape(sender)
    End Function

    <Description("Removes a shape and all related lines from a model.")> _
    Public Overridable Sub RemoveShape(ByVal Shape As Shape)
        ' Refresh repaints the control immediately instead of waiting for a later paint
        ' message.
        RemoveShapeAndLines(Shape)

        'Invalidate the main control to trigger a draw
        Refresh()
    End Sub

    <Description("Removes all shapes and lines from a model.")> _
    Public Overridable Sub Clear()

        'Remove and delete all shapes and lines
        mLines.Clear()
        mShapes.Clear()

        'Invalidate the main control to trigger a draw
        Refresh()
    End Sub

    <Description("Resizes a model to contain all items in the model.")> _
    Public Overridable Sub ResizeModel()
        ResizeToContents(False)
    End Sub

    <Description("Resizes a model to contain all items in the model.")> _
    Public Overridable Sub ResizeModel(ByVal IncreaseOnly As Boolean)
        ResizeToContents(IncreaseOnly)
    End Sub

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' Each On... method raises its matching event. An override that does not call the base
    ''' method stops that event from firing.
    ''' </summary>
    <Description("Raises the shapes ShapeAdd event")> _
    Protected Overridable Sub OnShapeAdded(ByVal sender As Object)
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
        RaiseEvent ShapeHandleChanged(sender, Handle)
    End Sub

    <Description("Raises the shape Click event")> _
    Protected Overridable Sub OnShapeClick(ByVal sender As Object)
        RaiseEvent ShapeClicked(sender)
    End Sub

    <Description("Raises the shape MouseUp event")> _
    Protected Overridable Sub OnShapeMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent ShapeMouseUp(sender, e)
    End Sub

    <Description("Raises the shape MouseDown event")> _
    Protected Overridable Sub OnShapeMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent ShapeMouseDown(sender, e)
    End Sub

    <Description("Raises the shape Enter event")> _
    Protected Overridable Sub OnShapeEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent ShapeMouseEnter(sender, e)
    End Sub

    <Description("Raises the shape Exit event")> _
    Protected Overridable Sub OnShapeLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent ShapeMouseLeave(sender, e)
    End Sub

    <Description("Raises the shape DoubleClick event")> _
    Protected Overridable Sub OnShapeDoubleClick(ByVal sender As Object)
        RaiseEvent ShapeDoubleClick(sender)
    End Sub

    <Description("Raises the shape Move event")> _
    Protected Overridable Sub OnShapeMove(ByVal sender As Object)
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
