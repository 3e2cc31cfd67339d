Option Strict On
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports System.Diagnostics
Imports Microsoft.Win32

Partial Public Class Model
    Inherits System.Windows.Forms.UserControl
    Implements ISerializable

    '************************************************************
    'Declarations
    '************************************************************
    ''' <summary>
    ''' The current scroll bar width in pixels.
    ''' </summary>
    ''' <remarks></remarks>
    Private gz As Integer

    ''' <summary>
    ''' The current scroll bar height in pixels.
    ''' </summary>
    ''' <remarks></remarks>
    Private ha As Integer

    ''' <summary>
    ''' Used as the start point for new lines and shapes, and as the bottom right corner of the
    ''' default template.
    ''' </summary>
    Private mdown As Point

    ''' <summary>
    ''' Private state variable holding the current mouse location just before the previous MouseUp call, relative to the top left corner of the model's visible area.
    ''' </summary>
    ''' <remarks></remarks>
    Private mlast As Point

    Private ff5ad9d513b08229 As Line

    ''' <summary>
    ''' Private state variable holding the MouseEventArgs containing the current button state and click count and coordinates.
    ''' </summary>
    Private mobjLastMouseEventArgs As System.Windows.Forms.MouseEventArgs

    ''' <summary>
    ''' Private state variable specifying how interactive actions are rendered.
    ''' </summary>
    ''' <remarks></remarks>
    Private d228e0b071bd6b3a As ActionStyleEnum


    ''' <summary>
    ''' While True, eb8e249c23610662 leaves pivots unchanged.
    ''' </summary>
    Private hu As Boolean

    ''' <summary>
    ''' This private variable holds the size of the model drawing region
    ''' independantly of the control size.
    ''' </summary>
    ''' <remarks></remarks>
    Private hy As Size

    ''' <summary>
    ''' This private variable holds the template Shape which is
    ''' used as the basis for new Shapes.
    ''' </summary>
    ''' <remarks></remarks>
    Private hz As Shape

    ''' <summary>
    ''' Private variable holding data for the clipboard actions.
    ''' </summary>
    ''' <remarks></remarks>
    Private ib As ClipboardData

    ''' <summary>
    ''' Private variable holding the runtime options values for the control state.
    ''' </summary>
    ''' <remarks></remarks>
    Private ic As InternalControlStyles


    '************************************************************
    'Methods
    '************************************************************

    ''' <summary>
    ''' Moves the pivots of the Lines in the action list by the specified offset.
    ''' </summary>
    ''' <param name="lngOffsetX">The amount to offset horizontally in pixels.</param>
    ''' <param name="lngOffsetY">The amount to offset vertically in pixels.</param>
    ''' <remarks></remarks>
    Private Sub jk(ByVal lngOffsetX As Integer, ByVal lngOffsetY As Integer)
        Dim linLine As Line
        Dim pvtPivot As Pivot

        ' Rendering is not suspended when this exit is taken.
        If hl Is Nothing Then Exit Sub

        'Suspend rendering and update the offset
        mrenSourceRender.SuspendRender()
        ' ht blocks d608439917c47866 while pivots move; it is cleared before the final draw.
        ht = True

        'Allocate a new graphics path
        If d228e0b071bd6b3a = ActionStyleEnum.Wireframe Then
            ' A fresh path is made on each call because the line paths added below already
            ' hold the moved positions. Reusing the old path would keep the previous outlines.
            mrenSourceRender.ActionPath = New GraphicsPath
            mrenSourceRender.Fill = False
        End If

        'Loop through all lines and move their pivots
        For Each linLine In hl

            For Each pvtPivot In linLine.Pivots
                'Move only pivots in the action list
                If pvtPivot.AllowMove Then
                    ' A pivot owned by another line is skipped here and moved only through its
                    ' owner, so a pivot listed by several lines is not offset twice.
                    If pvtPivot.Owner Is Nothing OrElse pvtPivot.Owner Is linLine Then pvtPivot.Location = New Point(pvtPivot.Location.X + lngOffsetX, pvtPivot.Location.Y + lngOffsetY)
                End If

            Next pvtPivot

            'Add the latest path and update anchors
            If d228e0b071bd6b3a = ActionStyleEnum.Wireframe Then
                mrenSourceRender.ActionPath.AddPath(linLine.GraphicsPath, False)
            Else
                ' Realtime mode moves the lines themselves, so anchors are updated and the
                ' lines invalidated instead of building a path.
                OnLineMove(linLine)
                linLine.Invalidate()
            End If

        Next linLine

        'Resume rendering
        mrenSourceRender.ResumeRender()
        ht = False

        'Render the model and the action path if possible
        mrenSourceRender.RenderModel(mrctModelRect)
        d608439917c47866(hr)

    End Sub
    ''' <summary>
    ''' Moves the current action path without creating a copy of the Shape
    ''' objects. This is used to automatically drag Shapes into view.
    ''' </summary>
    ''' <param name="lngOffsetX">The amount to offset horizontally in pixels.</param>
    ''' <param name="lngOffsetY">The amount to offset vertically in pixels.</param>
    ''' <remarks></remarks>
    Private Sub jl(ByVal lngOffsetX As Integer, ByVal lngOffsetY As Integer)
        Dim matMatrix As New Matrix

        'Create the translate matrix and render the path
        matMatrix.Translate(lngOffsetX, lngOffsetY)
        ' Translates the existing path in place, so sd.ActionPath must already be set.
        mrenSourceRender.ActionPath.Transform(matMatrix)
        mrenSourceRender.RenderModel()
        d608439917c47866(hr)
    End Sub
    ''' <summary>
    ''' Scales the contents of the model using the start and stop x and y
    ''' coordinates and the handle type that was used to initiate the event.
    ''' Also scales the contents to allow for proportional scaling.
    ''' </summary>
    ''' <param name="intMouseX">The horizontal location of the scale operation in pixels.</param>
    ''' <param name="intMouseY">The vertical location of the scale operation in pixels.</param>
    ''' <param name="htHandle">The handle type that defines what point on the rectangle is being scaled.</param>
    ''' <param name="blnProportional">Specifies whether to perform proportional scaling.</param>
    ''' <param name="shpActive">The Shape being scaled with the mouse.</param>
    ''' <remarks></remarks>
    Private Sub ea098db871d87130(ByVal intMouseX As Integer, ByVal intMouseY As Integer, _
        ByVal htHandle As Shape.HandleType, ByVal blnProportional As Boolean, ByVal shpActive As Shape)
        Dim lngShapeX As Integer
        Dim lngShapeY As Integer
        Dim lngX, lngY As Integer

        Dim matMatrix As New Matrix

        Dim pathGraphicsPath As GraphicsPath
        Dim shpShape As Shape

        'Initialise path for current shape
        lngX = shpActive.X
        lngY = shpActive.Y

        'Allocate a new graphics path
        Me.mrenSourceRender.ActionPath = New GraphicsPath
        Me.mrenSourceRender.Fill = True

        'Get all shape actions
        For Each shpShape In Me.hl

            'Scale Shapes in the action list
            If shpShape.AllowScale Then
                'Scale the selected shape relative to the mouse
                If shpShape Is shpActive Then
                    lngShapeX = intMouseX
                    lngShapeY = intMouseY
                Else
                    ' Other shapes get the mouse position shifted by their offset from the
                    ' active shape, so every handle moves by the same amount. With the active
                    ' shape at X 100, another at 300 and the mouse at 180, that shape is
                    ' scaled towards 380.
                    lngShapeX = intMouseX + shpShape.X - lngX
                    lngShapeY = intMouseY + shpShape.Y - lngY
                End If

                'Set scaling values for shape
                Me.d594a00831d10526(shpShape, lngShapeX, lngShapeY, htHandle, blnProportional)


                'Update graphicspath temporarily
                pathGraphicsPath = CType(shpShape.GraphicsPath.Clone, GraphicsPath)
                ' The path is moved so the shape's origin is at 0,0, scaled there, then moved
                ' to dx, dy. Scaling about the origin is what keeps the anchored edge in
                ' place. With ox 100, width 50, factor 1.4 and dx 80, the left edge lands on
                ' 80 and the right edge on 80 + 70 = 150, its original position.
                matMatrix.Translate(-Me.hs.ox, -Me.hs.oy)
                pathGraphicsPath.Transform(matMatrix)

                ' Translate and Scale multiply onto the existing matrix, so it is reset
                ' between steps and after the last one. Without the resets each step and each
                ' shape would compound the earlier transforms.
                matMatrix.Reset()
                matMatrix.Scale(Me.hs.sx, Me.hs.sy)
                pathGraphicsPath.Transform(matMatrix)

                matMatrix.Reset()
                matMatrix.Translate(Me.hs.dx, Me.hs.dy)
                pathGraphicsPath.Transform(matMatrix)

                matMatrix.Reset()

                'Add to action path
                Me.mrenSourceRender.ActionPath.AddPath(pathGraphicsPath, False)

            End If
        Next shpShape

        'Render the action list
        Me.mrenSourceRender.RenderModel()
        d608439917c47866(hr)
    End Sub
    ''' <summary>
    ''' Moves a Line Pivot with the anchor and control point being represented
    ''' as a path in the RenderList. Done so Pivot movement does not effect
    ''' the Shapes that the Line is attached to.
    ''' </summary>
    ''' <param name="linLine">The Line object whose Pivot is being moved.</param>
    ''' <param name="pvtPivot">The Pivot object being moved.</param>
    ''' <param name="intX">The horizontal coordinate for the Pivot location in pixels.</param>
    ''' <param name="intY">The vertical coordinate for the Pivot location in pixels.</param>
    ''' <remarks></remarks>
    Private Sub jm(ByVal linLine As Line, ByVal pvtPivot As Pivot, ByVal intX As Integer, ByVal intY As Integer)
        'Move Pivot and anchor line
        pvtPivot.Location = New Point(intX, intY)

        ' Wireframe mode shows only the line's path, while Realtime mode invalidates the line
        ' so the moved pivot is drawn directly.
        If Me.d228e0b071bd6b3a = ActionStyleEnum.Wireframe Then
            Me.mrenSourceRender.ActionPath = linLine.GraphicsPath
            Me.mrenSourceRender.Fill = False
            Me.mrenSourceRender.RenderModel()
            d608439917c47866(hr)
        Else
            linLine.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' This method set the scaling values for the specified shape depending
    ''' on the orientation of the scale operation.
    ''' </summary>
    ''' <param name="shpShape">The Shape being scaled.</param>
    ''' <param name="intX">The horizontal coordinate for the scale location in pixels.</param>
    ''' <param name="intY">The vertical coordinate for the scale location in pixels.</param>
    ''' <param name="htHandle">The handle type that defines what point on the rectangle is being scaled.</param>
    ''' <param name="blnProportional">Specifies whether to perform proportional scaling.</param>
    ''' <remarks></remarks>
    Friend Sub d594a00831d10526(ByVal shpShape As Shape, ByVal intX As Integer, ByVal intY As Integer, ByVal htHandle As Shape.HandleType, ByVal blnProportional As Boolean)

        Dim intHeight, intWidth As Integer

        'Set existing size and location
        With Me.hs
            ' These defaults describe an unchanged shape, with factor 1 and origin at the
            ' current location, so an axis no handle case matches stays as it is.
            .ox = shpShape.Location.X
            .oy = shpShape.Location.Y
            .sx = 1
            .sy = 1
            .dx = .ox
            .dy = .oy
        End With

        'Set new size
        intWidth = shpShape.Rectangle.Width
        intHeight = shpShape.Rectangle.Height

        ' Width and height must be non-zero, because the divisions below are Double divisions
        ' and a zero size gives an infinite or undefined factor instead of an exception.
        ' Corner handles match both a horizontal and a vertical case, so each axis has its own
        ' check.
        Select Case htHandle
            Case Shape.HandleType.TopLeft, Shape.HandleType.Left, Shape.HandleType.BottomLeft
                ' Left-side handles keep the right edge fixed, so the factor is the distance
                ' from the mouse to the original right edge over the width. With ox 100, width
                ' 50 and the mouse at 80, the factor is (100 + 50 - 80) / 50 = 1.4 and the new
                ' left edge dx is 80.
                Me.hs.sx = CType((Me.hs.ox + intWidth - intX) / intWidth, Single)
                Me.hs.dx = intX
        End Select
        Select Case htHandle
            Case Shape.HandleType.TopRight, Shape.HandleType.Right, Shape.HandleType.BottomRight
                ' Right-side handles keep the left edge at ox. With ox 100, width 50 and the
                ' mouse at 180, the factor is (180 - 100) / 50 = 1.6.
                Me.hs.sx = CType((intX - Me.hs.ox) / intWidth, Single)
                Me.hs.dx = Me.hs.ox
        End Select
        If htHandle = Shape.HandleType.TopLeft Or htHandle = Shape.HandleType.Top Or htHandle = Shape.HandleType.TopRight Then
            ' Same rule vertically: top handles fix the bottom edge and move dy to the mouse.
            Me.hs.sy = CType((Me.hs.oy + intHeight - intY) / intHeight, Single)
            Me.hs.dy = intY
        End If
        If htHandle = Shape.HandleType.BottomLeft Or htHandle = Shape.HandleType.Bottom Or htHandle = Shape.HandleType.BottomRight Then
            Me.hs.sy = CType((intY - Me.hs.oy) / intHeight, Single)
            Me.hs.dy = Me.hs.oy
        End If

        'Limit the scale to the minimum and maximum size
        If shpShape.MinimumSize.Width > intWidth * Me.hs.sx Then
            Me.hs.sx = CType(shpShape.MinimumSize.Width / intWidth, Single)
            Me.hs.dx = Me.hs.ox
        End If
        If shpShape.MinimumSize.Height > intHeight * Me.hs.sy Then
            Me.hs.sy = CType(shpShape.MinimumSize.Height / intHeight, Single)
            Me.hs.dy = Me.hs.oy
        End If
        ' The maximum is checked after the minimum, so if the minimum exceeds the maximum, the
        ' maximum wins.
        If shpShape.MaximumSize.Width < intWidth * Me.hs.sx Then
            Me.hs.sx = CType(shpShape.MaximumSize.Width / intWidth, Single)
            Me.hs.dx = Me.hs.ox
        End If
        If shpShape.MaximumSize.Height < intHeight * Me.hs.sy Then
            Me.hs.sy = CType(shpShape.MaximumSize.Height / intHeight, Single)
            Me.hs.dy = Me.hs.oy
        End If

        'If proportional use the same scale in both directions
        If blnProportional Then
            If intX > intY Then
                Me.hs.sy = Me.hs.sx
            Else
                Me.hs.sx = Me.hs.sy
            End If
        End If

    End Sub
    ''' <summary>
    ''' Renders the current action path in a drag and drop operation.
    ''' It draws a portion of the work bitmap directly to the control
    ''' leaving the working bitmap undisturbed.
    ''' </summary>
    ''' <param name="rctArea">A rectangle that specifies a portion of the
    ''' work bitmap to render to the screen.</param>
    ''' <remarks></remarks>
    Private Sub d608439917c47866(ByVal rctArea As Rectangle)
        Dim g As Graphics
        Dim rctSource As RectangleF

        'Exit if the suspend flag set or there is no bitmap
        If ht Then Exit Sub
        If mrenSourceRender.mobjBitmap Is Nothing Then Exit Sub

        'Exit if there is nothing to draw
        If rctArea.IsEmpty Then Exit Sub

        'Get the source rectangle and layer offset
        rctSource.X = CType(mrctModelRect.X + rctArea.X - mrenSourceRender.RenderRectangle.X, Integer)
        rctSource.Y = CType(mrctModelRect.Y + rctArea.Y - mrenSourceRender.RenderRectangle.Y, Integer)
        rctSource.Width = CType(rctArea.Width, Integer)
        rctSource.Height = CType(rctArea.Height, Integer)

        'Get the client graphics
        g = CreateGraphics()

        Try
            'Draw the portion from the work bitmap
            'Fast copy if no need to be accurate
            If rctSource.X = 0 AndAlso rctSource.Y = 0 AndAlso rctSource.Width = hr.Width AndAlso rctSource.Height = hr.Height Then
                g.DrawImageUnscaled(mrenSourceRender.Bitmap, New Point(0, 0))
            Else
                ' SourceCopy replaces the screen pixels instead of blending them, so
                ' transparent bitmap areas do not leave older drawing visible.
                g.CompositingMode = CompositingMode.SourceCopy
                g.DrawImage(mrenSourceRender.Bitmap, rctArea.X, rctArea.Y, rctSource, GraphicsUnit.Pixel)
            End If
        Catch
            'Problem drawing image
        End Try

        ' Disposal has its own block so that a drawing failure still releases the graphics
        ' object.
        Try
            'Clean up
            g.Dispose()
        Catch
            'Problem cannot dispose
        End Try

        'Call the user event
        OnModelDraw(rctArea)
    End Sub

    ''' <summary>
    ''' This method rerenders the model at a larger size if the current
    ''' view is bigger than the rendered area.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub jn()
        Dim intWidth, intHeight, lngX, lngY As Integer
        Dim rctView, rctModel As Rectangle

        With Me
            'Get the current size in rendered pixels and the top left
            rctView = CType(.DisplayRectangle, Rectangle)
            lngX = Math.Abs(rctView.X)
            lngY = Math.Abs(rctView.Y)
            intWidth = .Width
            intHeight = .Height

        End With

        'Get larger portion according to increment
        If intWidth > mrenSourceRender.RenderRectangle.Width Or intHeight > mrenSourceRender.RenderRectangle.Height Then

            intWidth = intWidth * 2
            intHeight = intHeight * 2

            'Check new width and height will still fit
            If lngX + intWidth > Me.hy.Width Then intWidth = intWidth - (lngX + intWidth - Me.hy.Width)
            If lngY + intHeight > Me.hy.Height Then intHeight = intHeight - (lngY + intHeight - Me.hy.Height)

            'Set render rectangle
            rctModel = New Rectangle(lngX, lngY, intWidth, intHeight)

            'Create the render list and render
            Me.CreateShapeRenderList(rctModel)
            Me.CreateLineRenderList(rctModel)
            Me.mrenSourceRender.RenderModel(rctModel)
        End If

        'Update model rectangle to offscreen bitmap at current size
        Me.hr = New Rectangle(0, 0, Me.Width, Me.Height)

    End Sub
    ''' <summary>
    ''' This method rerenders the current view portion if the offset bitmap
    ''' is not big enough for the current operation after the visible
    ''' portion has been scrolled.
    ''' </summary>
    ''' <returns>A boolean value indicating whether the render lists were updated.</returns>
    ''' <remarks></remarks>
    Private Function jo() As Boolean
        Dim intWidth, intHeight, lngX, lngY As Integer
        Dim rctModel, rctRender As Rectangle
        Dim blnUpdate As Boolean
        Dim lngModelWidth, lngModelHeight As Integer

        'update display rectangle
        With Me
            'Get the current size in rendered pixels and the top left
            lngX = Math.Abs(.DisplayRectangle.X)
            lngY = Math.Abs(.DisplayRectangle.Y)
            intWidth = .Width
            intHeight = .Height

        End With

        'Get view width excluding scrollbar if it is visible
        If MyBase.VScroll Then
            intWidth -= Me.gz
        End If

        If MyBase.HScroll Then
            intHeight -= Me.ha
        End If

        rctModel = New Rectangle(lngX, lngY, intWidth, intHeight)

        'Visible portion has changed get a new layer
        If lngX <> Me.mrctModelRect.X OrElse lngY <> Me.mrctModelRect.Y Then

            'Call user scroll event
            MyClass.OnScroll(lngX - Me.mrctModelRect.X, lngY - Me.mrctModelRect.Y)

            'Stop editing to prevent overlap
            If Me.mobjTextEdit IsNot Nothing Then
                Me.StopAnnotationEdit()
            End If

            'Dump the current selected layer
            Me.kb()

            'Check that current top left is in requested rectangle bounds
            'Prevents rerenders during mousewheel scrolling
            If Not mrenSourceRender.RenderRectangle.Contains(rctModel) Then

                'Support new top left coordinates and preserve width and height
                If lngX > Me.mrctModelRect.X Then intWidth *= ic.PreRenderFactor
                If lngY > Me.mrctModelRect.Y Then intHeight *= ic.PreRenderFactor

                If lngX < Me.mrctModelRect.X Then
                    ' Scrolling left or up moves the start back one view before widening, so
                    ' the extra area lies behind the view. With a 400 wide view moved from X
                    ' 1000 to 900 and a factor of 3, the render starts at 500 and is 1200
                    ' wide. A negative start is cut to 0 and the width is reduced by the same
                    ' amount.
                    lngX -= intWidth
                    intWidth *= ic.PreRenderFactor
                    If lngX < 0 Then
                        intWidth += lngX
                        lngX = 0
                    End If
                End If
                If lngY < Me.mrctModelRect.Y Then
                    lngY -= intHeight
                    intHeight *= ic.PreRenderFactor
                    If lngY < 0 Then
                        intHeight += lngY
                        lngY = 0
                    End If
                End If

                ' The model limits are in rendered pixels, so hy is multiplied by sd.cp before
                ' clipping.
                lngModelWidth = CType(Me.hy.Width * mrenSourceRender.cp, Integer)
                lngModelHeight = CType(Me.hy.Height * mrenSourceRender.cp, Integer)

                If lngX + intWidth > lngModelWidth Then intWidth -= (lngX + intWidth - lngModelWidth)
                If lngY + intHeight > lngModelHeight Then intHeight -= (lngY + intHeight - lngModelHeight)

                'Current zoom is less than the visible area
                If intWidth * mrenSourceRender.cp < Me.Width Then intWidth = CType(Me.Width * mrenSourceRender.co, Integer)
                If intHeight * mrenSourceRender.cp < Me.Height Then intHeight = CType(Me.Height * mrenSourceRender.co, Integer)

                'Get a portion of the model at the current zoom
                rctRender = New Rectangle(lngX, lngY, intWidth, intHeight)

                'Create the new list and layer
                Me.CreateShapeRenderList(rctRender)
                Me.CreateLineRenderList(rctRender)
                Me.mrenSourceRender.RenderModel(rctRender)

            End If

        End If

        ' Updated whether or not anything was rendered, so the next call compares against this
        ' scroll position.
        Me.mrctModelRect = rctModel

        'Update model rectangle to offscreen bitmap at current size
        Me.hr = New Rectangle(0, 0, intWidth, intHeight)

        Return blnUpdate
    End Function
    ''' <summary>
    ''' This method set the new desired size depending on the
    ''' current rendered pixels.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateTranslatedSize()
        Dim intWidth, intHeight As Integer

        'Update the render size according to the scroll bars types
        intWidth = CType(Me.hy.Width, Integer)
        intHeight = CType(Me.hy.Height, Integer)

        ' hy is never left smaller than the control.
        If intWidth < Me.Width Then intWidth = CType(Me.Width, Integer)
        If intHeight < Me.Height Then intHeight = CType(Me.Height, Integer)

        Me.hy = New Size(intWidth, intHeight)

        'Calculate current rendered screen size
        intWidth = CType(intWidth * CType(mrenSourceRender.cp, Single), Integer)
        intHeight = CType(intHeight * CType(mrenSourceRender.cp, Single), Integer)

        'Update the scrollable area if possible
        If MyBase.AutoScroll Then
            MyBase.AutoScrollMinSize = New Size(intWidth, intHeight)
        End If

    End Sub
    ''' <summary>
    ''' This method scrolls the view port placing the
    ''' specified shape in the middle of the current screen
    ''' where the model size allows it.
    ''' </summary>
    ''' <param name="shpShape">The Shape to centre.</param>
    ''' <remarks></remarks>
    Private Sub jp(ByVal shpShape As Shape)
        Dim intX, intY As Integer

        With shpShape
            ' Places the shape's location at the centre of the control. At X 600 with a 400
            ' wide control, the scroll X is 400.
            intX = CType(.Location.X - Me.Width / 2, Integer)
            intY = CType(.Location.Y - Me.Height / 2, Integer)

            If intX < 0 Then intX = 0
            If intY < 0 Then intY = 0

            ' Clamped so the view does not pass the model's right or bottom edge.
            If intX + Me.Width > hy.Width Then
                intX = hy.Width - Me.Width
            End If

            If intY + Me.Height > hy.Height Then
                intY = hy.Height - Me.Height
            End If

            Me.AutoScrollPosition = New Point(intX, intY)

        End With
    End Sub

    ''' <summary>
    ''' This private method clears any line pivots that may refer to
    ''' the shape object that is to be deleted. This applies
    ''' to pivots that have a reference to a shape but have not yet
    ''' been attached to one (hence a potential memory leak).
    ''' </summary>
    ''' <param name="shpShape">The Shape object being removed.</param>
    ''' <remarks></remarks>
    Private Sub eb8e249c23610662(ByVal shpShape As Shape)
        Dim dictEntry As DictionaryEntry
        Dim objLine As Line
        Dim pvtPivot As Pivot

        'Update pivot objects to disassociate with shape object
        If Not hu Then
            For Each dictEntry In mobjLines
                objLine = CType(dictEntry.Value, Line)
                For Each pvtPivot In objLine.Pivots
                    ' Only the reference is cleared; the pivot and its line stay.
                    If pvtPivot.Shape Is shpShape Then
                        pvtPivot.Shape = Nothing
                    End If
                Next pvtPivot
            Next dictEntry
        End If

    End Sub

    ''' <summary>
    ''' Scrolls the model when the mouse is dragged beyond the edge of the
    ''' control and extends the model size if necessary.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fb947a2a83db7d59()

        Dim ptScroll As Point
        Dim sizScroll As New Size
        Dim lngTemp0Width, lngTemp0Height As Integer

        'Get the current scroll position as positive offsets
        ptScroll = New Point(MyBase.AutoScrollPosition.X * -1, MyBase.AutoScrollPosition.Y * -1)

        With Me.mobjLastMouseEventArgs
            'Turn mouse movements into a multiple of
            'the grid factor once it has gone over the edge
            If .X > Me.Width Then
                lngTemp0Width = Me.mrenSourceRender.GridSize.Width * 5
            End If
            If .X < 0 And ptScroll.X > 0 Then
                lngTemp0Width = (0 - Me.mrenSourceRender.GridSize.Width) * 5
            End If

            If .Y > Me.Height Then
                lngTemp0Height = Me.mrenSourceRender.GridSize.Height * 5
            End If
            If .Y < 0 And ptScroll.Y > 0 Then
                lngTemp0Height = (0 - Me.mrenSourceRender.GridSize.Height) * 5
            End If
        End With

        'Calculate pixel and world coordinates for model move
        If lngTemp0Width <> 0 Or lngTemp0Height <> 0 Then
            Dim lngTemp1Width, lngTemp1Height As Integer
            Dim rctPage As Rectangle
            Dim shpShape As Shape
            Dim matMatrix As Matrix

            ' The pixel step is multiplied by sd.co to get the offset applied to shapes and
            ' the action path.
            lngTemp1Width = CType(lngTemp0Width * mrenSourceRender.co, Integer)
            lngTemp1Height = CType(lngTemp0Height * mrenSourceRender.co, Integer)

            'Suspend rendering until complete
            mrenSourceRender.SuspendRender()
            ht = True

            'Scroll the contents and set the rectangle
            If d228e0b071bd6b3a = ActionStyleEnum.Realtime Then

                ' Only shapes in hl with AllowMove are moved, and only while a28e7b29a63127a2
                ' is set.
                If mdownitem IsNot Nothing Then
                    'Realtime move all objects
                    For Each shpShape In hl
                        If shpShape.AllowMove Then shpShape.Offset(lngTemp1Width, lngTemp1Height)
                    Next shpShape
                End If

            Else

                'Create the translate matrix
                matMatrix = New Matrix
                matMatrix.Translate(lngTemp1Width, lngTemp1Height)
                mrenSourceRender.ActionPath.Transform(matMatrix)

            End If


            'Resume rendering
            mrenSourceRender.ResumeRender()
            ht = False

            'Get the affected rectangle (model only)
            rctPage = New Rectangle
            ' The redraw area covers the view plus the strip being scrolled in. A backward
            ' step starts that strip before the current position, and the start is clipped at
            ' 0 below.
            If lngTemp0Width >= 0 Then
                rctPage.X = ptScroll.X
                rctPage.Width = Me.Width + lngTemp0Width
            Else
                rctPage.X = ptScroll.X + lngTemp0Width
                rctPage.Width = Me.Width - lngTemp0Width
            End If

            If lngTemp0Height >= 0 Then
                rctPage.Y = ptScroll.Y
                rctPage.Height = Me.Height + lngTemp0Height
            Else
                rctPage.Y = ptScroll.Y + lngTemp0Height
                rctPage.Height = Me.Height - lngTemp0Height
            End If

            'In the top left corner check that it is within bounds
            If rctPage.X < 0 Then rctPage.X = 0
            If rctPage.Y < 0 Then rctPage.Y = 0

            'Ensure that the locked array is unlocked
            If mrenSourceRender.Locked And Not (lngTemp0Width = 0 AndAlso lngTemp0Height = 0) Then mrenSourceRender.Unlock()


            'Re render the model and the action path if possible
            Me.CreateShapeRenderList(rctPage)
            Me.CreateLineRenderList(rctPage)
            mrenSourceRender.RenderModel(rctPage)
            d608439917c47866(hr)

            'Update screen offset
            Me.mlast.Offset(lngTemp1Width, lngTemp1Height)

            'Update the scroll position
            ptScroll.X += lngTemp0Width
            ptScroll.Y += lngTemp0Height
        End If 'If temp0X

        'Update the scrollable area if possible
        If ptScroll.X + Me.Width > hy.Width Then
            sizScroll.Width = ptScroll.X + Me.Width
            sizScroll.Height = hy.Height
        End If

        If ptScroll.Y + Me.Height > hy.Height Then
            sizScroll.Width = hy.Width
            sizScroll.Height = ptScroll.Y + Me.Height
        End If

        'Base object will prevent the size being set if there are no scrollbars
        'and will automatically set the scroll size if neessary.
        If Not sizScroll.IsEmpty Then Me.ModelSize = sizScroll

        'Call the base method
        MyBase.AutoScrollPosition = ptScroll

    End Sub
    ''' <summary>
    ''' Renders all lines and shapes within the current model rectangle.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub jq()

        'Update the new size and offset
        Me.jz(True)

        ' Only Wireframe mode rebuilds the bitmap size and scroll portion before rendering.
        If Me.d228e0b071bd6b3a = ActionStyleEnum.Wireframe Then
            'Rerender the model at the required resolution within the rectangle
            'required by the device context
            Me.jn()

            'Adjust the model portion for iteractive actions if bitmaps not
            'large enough
            Me.jo()
        End If

        'Render the lists
        Me.CreateShapeRenderList(Me.mrctModelRect)
        Me.CreateLineRenderList(Me.mrctModelRect)

        mrenSourceRender.RenderModel(Me.mrctModelRect)

    End Sub
    ''' <summary>
    ''' Handles the interactive MouseDown. Attempts to add new Shapes
    ''' and Lines.
    ''' </summary>
    ''' <param name="e">The current MouseEventArgs containing the button details and coordinates.</param>
    ''' <remarks></remarks>
    Private Sub jr(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim objKey As Object
        Dim shpShape As Shape
        Dim pvtPivot As Pivot

        If e.Button = MouseButtons.Left Then
            ' A new line or shape is started only while no line is being tracked; otherwise
            ' the click may add a pivot.
            If Me.mdownline Is Nothing Then
                'Add New Line or Shape
                If Me.mdownitem IsNot Nothing Then
                    'Add New Line
                    If Me.mInteractiveMode = InteractiveModeEnum.AddLines Or Me.mInteractiveMode = InteractiveModeEnum.AddShapesLines Then

                        'Get a new key
                        objKey = mobjLines.CreateKey

                        'Add the line to the collection
                        Dim linLine As Line

                        linLine = mobjLines.Add(objKey, Me.mdownitem, Me.mdown)

                        'Make the line invisible if drawing without offscreen bitmap so it will still receive mouse events
                        If Me.d228e0b071bd6b3a = ActionStyleEnum.Wireframe Then
                            linLine.Visible = False
                        End If

                        'Force the line to autodock to the snap dock area
                        linLine.AutoDocks = True
                        linLine.Selected = True
                        linLine.Update()

                        'Hack to ensure line selected persists after creation selection
                        linLine.Selected = True

                        'Raise the mouse event
                        OnLineMouseDown(linLine, e)

                        'Get the end pivot of the new line
                        pvtPivot = CType(linLine.Pivots.Item(1), Pivot)

                        'If a shape is docked already update the pivot information
                        OnPivotMouseDown(pvtPivot, e)

                        'Store for pivot tracking, clear the current dock shapes object
                        Me.mdownline = linLine
                        Me.mobjSelectedPivot = pvtPivot
                        Me.mdownitem = Nothing

                    End If

                    'If the interactive mode is to add shape then there must be a shape template available
                ElseIf Not Me.hz Is Nothing And (Me.mInteractiveMode = InteractiveModeEnum.AddShapes Or Me.mInteractiveMode = InteractiveModeEnum.AddShapesLines) Then
                    'Suspend rendering while the new shape is set up
                    Me.ht = True

                    'Get a new key
                    objKey = mobjShapes.CreateKey

                    'Add the shape to the collection set at the current mouse coordinate
                    shpShape = mobjShapes.Add(objKey, Me.mdown, Me.hz)

                    'Make the shape invisible if drawing without offscreen bitmap so it will still receive mouse events
                    If Me.d228e0b071bd6b3a = ActionStyleEnum.Wireframe Then
                        shpShape.Visible = False
                    End If

                    'Copy the graphics path from the stored shape
                    shpShape.GraphicsPath = CType(Me.hz.GraphicsPath.Clone, GraphicsPath)

                    'Size the shape and use the bottom right as the resize point
                    shpShape.Update()

                    'Size according to minimum, starting from the bottom right coordinate
                    shpShape.Location = New Point(Me.mdown.X - shpShape.MinimumSize.Width, Me.mdown.Y - shpShape.MinimumSize.Height)
                    shpShape.Size = shpShape.MinimumSize

                    'Fake the selection state and resize so the interface is correct
                    shpShape.Selected = True
                    Me.hm = Shape.HandleType.BottomRight

                    'Store the current new shape for effieciency
                    Me.mdownitem = shpShape

                    'Resume normal operations
                    Me.ht = False

                    'Add the shape to the render list
                    If Me.d228e0b071bd6b3a = ActionStyleEnum.Realtime Then
                        Me.c90fed8eeb0769ef.AddShape(shpShape)

                        'Render the lists (actionlist is refreshed in OnModelMouseMove)
                        mrenSourceRender.RenderModel(Me.mrctModelRect)
                        d608439917c47866(hr)

                    End If

                End If

            Else

                'ExpandByPivot Mode Add a Continuation Line
                If Me.mobjSelectedPivot Is Nothing AndAlso Me.ff5ad9d513b08229 Is Me.mdownline AndAlso Me.mdownline.AllowExpand Then
                    Me.mdownline.AddPivot(Me.jt(e.X, e.Y))
                    Me.mdownline.Invalidate()
                End If

            End If

        End If

        If e.Button = MouseButtons.Right Then
            ' A right click makes the current shape the template for later shapes.
            If Me.mdownitem IsNot Nothing Then Me.hz = Me.mdownitem
        End If

    End Sub

    ''' <summary>
    ''' Updates Shape objects selected state according to 
    ''' the current rectangle. Selects all Shapes inside the selection.
    ''' </summary>
    ''' <param name="rctSelection">A VB rectangle describing the interactive selection.</param>
    ''' <remarks></remarks>
    Private Sub js(ByVal rctSelection As Rectangle)
        Dim rctTemp0 As Rectangle
        Dim fltZoom As Single
        Dim shpShape As Shape

        'Get zoom
        fltZoom = mrenSourceRender.co

        'Update the current selection rectangle depending on x and y movement
        rctTemp0.Location = Me.jt(rctSelection.X, rctSelection.Y)
        ' The pixel rectangle is converted to world coordinates, with the origin going through
        ' jt and the size scaled by sd.co.
        rctTemp0.Size = New Size(CType(rctSelection.Width * fltZoom, Integer), CType(rctSelection.Height * fltZoom, Integer))

        'Suspend rendering until the selection is complete
        SuspendModel()

        'Get all shapes inside selected area
        For Each shpShape In c90fed8eeb0769ef
            shpShape.Selected = rctTemp0.IntersectsWith(shpShape.Rectangle)
        Next shpShape

        'Process the selected shapes
        For Each shpShape In c90fed8eeb0769ef
            If shpShape.Selected Then Me.RaiseGroup(shpShape, True)
        Next shpShape

        'Resume rendering
        ResumeModel()

    End Sub
    ''' <summary>
    ''' Updates the Line selected state according to
    ''' the current rectangle. Selects all Lines inside the selection.
    ''' </summary>
    ''' <param name="rctSelection">A VB rectangle describing the interactive selection.</param>
    ''' <remarks></remarks>
    Private Sub bcac159b11826792(ByVal rctSelection As Rectangle)
        Dim rctTemp0 As Rectangle
        Dim fltZoom As Single
        Dim dcEntry As DictionaryEntry
        Dim linLine As Line

        'Get zoom
        fltZoom = mrenSourceRender.co

        'Update the current selection rectangle depending on x and y movement
        rctTemp0.Location = Me.jt(rctSelection.X, rctSelection.Y)
        rctTemp0.Size = New Size(CType(rctSelection.Width * fltZoom, Integer), CType(rctSelection.Height * fltZoom, Integer))

        'Suspend rendering until the selection is complete
        SuspendModel()

        'Get all lines inside selected area
        For Each dcEntry In Me.mobjLines
            linLine = CType(dcEntry.Value, Line)
            linLine.Selected = rctTemp0.IntersectsWith(linLine.Rectangle)
        Next

        'Resume rendering
        ResumeModel()

    End Sub
    ''' <summary>
    ''' Private method invoked from all pixel and selection methods which
    ''' converts a pixel value to a world coordinate according to the
    ''' Zoom factor and the scroll offset.
    ''' </summary>
    ''' <param name="intX">Horizontal value in pixels to convert to world coordinates.</param>
    ''' <param name="intY">Vertical value in pixels to convert to world coordinates.</param>
    ''' <returns>A Point structure in world coordinates.</returns>
    ''' <remarks></remarks>
    Private Function jt(ByVal intX As Integer, ByVal intY As Integer) As Point
        Dim ptWorld As PointF
        Dim fltZoom As Single

        'Get zoom
        fltZoom = mrenSourceRender.co

        ' DisplayRectangle.X is zero or negative, so subtracting it adds the scroll offset
        ' before scaling. With sd.co 2, pixel 10 and DisplayRectangle.X -100, world X is (10 +
        ' 100) * 2 = 220.
        ptWorld.X = intX * fltZoom - Me.DisplayRectangle.X * fltZoom
        ptWorld.Y = intY * fltZoom - Me.DisplayRectangle.Y * fltZoom

        Return Point.Round(ptWorld)

    End Function
    ''' <summary>
    ''' Converts a tile based Rectangle to a world coordinate Rectangle.
    ''' </summary>
    ''' <param name="rctTile">A Rectangle to update to world coordinates.</param>
    ''' <returns>A converted rectangle.</returns>
    ''' <remarks></remarks>
    Private Function WorkingRectangle(ByVal rctTile As Rectangle) As Rectangle
        Dim fltZoom As Single
        Dim ptWorld As RectangleF

        'Get zoom
        fltZoom = mrenSourceRender.co

        ' Each component is multiplied by sd.co and rounded separately, so the width can
        ' differ by one from the rounded right edge minus the rounded left edge.
        ptWorld = New RectangleF(rctTile.X * fltZoom, rctTile.Y * fltZoom, rctTile.Width * fltZoom, rctTile.Height * fltZoom)

        Return Rectangle.Round(ptWorld)

    End Function
    ''' <summary>
    ''' Converts a tile based rectangle to a pixel based rectangle.
    ''' </summary>
    ''' <param name="rctTile">The Rectangle to convert.</param>
    ''' <returns>A converted rectangle.</returns>
    ''' <remarks></remarks>
    Private Function jv(ByVal rctTile As Rectangle) As Rectangle
        Dim fltZoom As Single
        Dim ptWorld As RectangleF

        'Get zoom
        fltZoom = mrenSourceRender.cp

        ' Same as ju but multiplied by sd.cp.
        ptWorld = New RectangleF(rctTile.X * fltZoom, rctTile.Y * fltZoom, rctTile.Width * fltZoom, rctTile.Height * fltZoom)

        Return Rectangle.Round(ptWorld)

    End Function
    ''' <summary>
    ''' Private routine to create the template shape for add shape style modes.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub jw()
        Me.hz = New Shape
        Me.hz.Opacity = 80

        ' The 32 by 32 rectangle ends at c565f03dd1c45a77, which makes that point its bottom
        ' right corner.
        Me.hz.GraphicsPath.AddRectangle(New Rectangle(Me.mdown.X - 32, Me.mdown.Y - 32, 32, 32))
    End Sub
    ''' <summary>
    ''' Sets the correct client area scroll bar location when changing scroll region.
    ''' </summary>
    ''' <param name="intOriginal">Original scroll area size.</param>
    ''' <param name="intNew">New scroll area size.</param>
    ''' <remarks></remarks>
    Private Sub jx(ByVal intOriginal As Integer, ByVal intNew As Integer)
        'Used in the zoom code of the control
        Dim fltTemp1Width As Double
        Dim lngScrollX As Integer
        Dim lngScrollY As Integer

        'Save original scroll offsets
        lngScrollX = Me.AutoScrollPosition.X
        lngScrollY = Me.AutoScrollPosition.Y
        ' intOriginal must be non-zero. A zero gives an infinite ratio, and the Integer
        ' conversion below then throws OverflowException.
        fltTemp1Width = intNew / intOriginal

        'Get the new offsets
        lngScrollX = System.Math.Abs(CType(lngScrollX * fltTemp1Width, Integer))
        lngScrollY = System.Math.Abs(CType(lngScrollY * fltTemp1Width, Integer))

        'Set the position
        Me.AutoScrollPosition = New System.Drawing.Point(lngScrollX, lngScrollY)
    End Sub

    ''' <summary>
    ''' Removes a Shape together with all Lines attached to it.
    ''' </summary>
    ''' <param name="shpShape">The Shape object being removed.</param>
    ''' <remarks></remarks>
    Private Sub b89b124d086cea02(ByVal shpShape As Shape)

        Dim objKey As Object
        Dim dictEntry As DictionaryEntry
        Dim pvtPivot0, pvtPivot1 As Pivot
        Dim linLine As Line
        Dim objKeys As New ArrayList

        'Collect the lines attached to the shape at either end
        For Each dictEntry In Me.mobjLines

            linLine = CType(dictEntry.Value, Line)
            ' Only the first and last pivots are checked, so a line touching the shape only at
            ' an inner pivot is kept. Every line must have at least one pivot.
            pvtPivot0 = CType(linLine.Pivots.Item(0), Pivot)
            pvtPivot1 = CType(linLine.Pivots.Item(linLine.Pivots.Count - 1), Pivot)

            If pvtPivot0.Shape Is shpShape Or pvtPivot1.Shape Is shpShape Then
                'Delete the line
                objKeys.Add(linLine.Key)
            End If

        Next dictEntry

        'Suspend rendering until complete
        SuspendModel()

        'Remove all line keys
        'Keys are stored first so that the collection is not changed while it is enumerated
        SyncLock mobjLines.SyncRoot
            For Each objKey In objKeys
                Me.mobjLines.Remove(objKey)
            Next
        End SyncLock

        objKeys.Clear()

        'Remove the shape from the collection
        Me.mobjShapes.Remove(shpShape.Key)

        'Resume rendering
        ResumeModel()

    End Sub
    ''' <summary>
    ''' Private method that handles the clipboard cut, copy, delete and paste actions.
    ''' </summary>
    ''' <param name="strAction">The action requested.</param>
    ''' <param name="ptPaste">The coordinates of the paste event.</param>
    ''' <remarks></remarks>
    Private Sub ExecuteCommand(ByVal strAction As String, ByVal ptPaste As Point)
        Dim strTemp1 As String

        'Get the action in lower case
        strTemp1 = CType(LCase(strAction), String)

        Select Case strTemp1

            Case "cut"

                'Default set to true for cut operations
                b566247fc0a3f06c(True, True)
                b6539b3735e99edd()
                ib.IsCopy = False

            Case "copy"

                b566247fc0a3f06c(True, False)
                b6539b3735e99edd()
                ib.IsCopy = True

            Case "delete"

                b566247fc0a3f06c(False, True)

            Case "paste"

                bbc5814d5c2cdaa1()
                jy(ptPaste)

                'Clear buffer only after a paste
                ib.LinesBuffer.Clear()
                ib.ShapesBuffer.Clear()

        End Select
        ' Runs for every action, including unknown ones.
        Me.Refresh()

    End Sub

End Class
