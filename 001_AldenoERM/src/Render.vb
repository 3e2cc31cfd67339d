' Draws a model with GDI+, either into a bitmap for display or onto any Graphics for printing. It
' draws lines, shapes, annotations, images, the grid and selection feedback. RenderModel and
' RenderPage both go through RenderLayer, which sets up the pixel-to-model transform and draws
' everything under the selections; RenderModel then adds DrawSelections. Lock caches that layer in
' a second bitmap, so later RenderModel calls only redraw the selections on top of it until
' Unlock. Setting Zoom keeps the cp and co factors in step, and co is used wherever a stroke must
' stay one pixel wide at any zoom.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

''' <summary>
''' Draws a model into an offscreen bitmap. The bitmap covers RenderRectangle, which is given in
''' rendered pixels; a model point p lands on bitmap pixel p * Zoom - RenderRectangle.Location.
''' The drawing order is: back colour and background image, OnPreRender, grid, OnRenderLines
''' (lines, caps, labels, pivot handles, OnAfterRenderLine), the shapes of ShapeRenderList in
''' list order (shadow, OnBeforeRenderShape, fill, border, annotations, images, handles,
''' OnAfterRenderShape), DrawSelections and OnPostRender. The hooks always run; while
''' CustomRender is set each also raises its event.
''' </summary>
Public Class Render

#Region " Class Member Declarations "

    ''' <summary>
    ''' Each event is raised only from its On hook and only while CustomRender is True; handlers
    ''' receive the Graphics already scaled to model units.
    ''' </summary>
    Public Event PreRender(ByVal sender As Object, ByVal Graphics As Graphics)
    Public Event RenderLines(ByVal sender As Object, ByVal Graphics As Graphics)
    Public Event BeforeRenderShape(ByVal sender As Object, ByVal Graphics As Graphics, ByVal Shape As Shape)
    Public Event AfterRenderShape(ByVal sender As Object, ByVal Graphics As Graphics, ByVal Shape As Shape)
    Public Event AfterRenderLine(ByVal sender As Object, ByVal Graphics As Graphics, ByVal Line As Line)
    Public Event PostRender(ByVal sender As Object, ByVal Graphics As Graphics)

    Public Enum GridStyleEnum
        Dot = 0
        Cross = 1
        Line = 2
    End Enum

    ''' <summary>
    ''' Solid outlines the action path with a solid pen, Normal with a dashed one.
    ''' </summary>
    Public Enum DecorationStyleEnum
        Normal = 0
        Solid = 1
    End Enum

    ''' <summary>
    ''' The surface drawn by RenderModel, sized to RenderRectangle.
    ''' </summary>
    Friend mobjBitmap As Bitmap
    ''' <summary>
    ''' Pixel to model factor (1 / Zoom).
    ''' </summary>
    Friend co As Single = 1
    ''' <summary>
    ''' Model to pixel factor (Zoom).
    ''' </summary>
    Friend cp As Single = 1

    ''' <summary>
    ''' Snapshot of the layer, made by Lock over the render rectangle of that moment; RenderModel
    ''' copies it pixel for pixel while locked.
    ''' </summary>
    Private mobjLockBitmap As Bitmap
    ''' <summary>
    ''' Last rectangle passed to RenderModel; NewBitmap sizes bitmaps from it and Lock renders over
    ''' it, so it must be set before either runs.
    ''' </summary>
    Private mrctRender As Rectangle
    ''' <summary>
    ''' Drawing order comes from these lists, not from the model, and PrintDocument swaps in its own
    ''' lists for each page.
    ''' </summary>
    Private mobjShapeRenderList As New RenderList(RenderList.RenderListType.Shapes)
    Private mobjLineRenderList As New RenderList(RenderList.RenderListType.Lines)
    Private mobjActionPath As GraphicsPath
    Private mobjDecorationPath As GraphicsPath
    Private mrctSelection As Rectangle
    Private msngZoom As Single = 1

    Private mSmoothingMode As SmoothingMode = SmoothingMode.Default
    Private mCompositingQuality As CompositingQuality = CompositingQuality.Default
    Private mInterpolationMode As InterpolationMode = InterpolationMode.Default
    Private mPixelOffsetMode As PixelOffsetMode = PixelOffsetMode.Default
    Private mDecorationStyle As DecorationStyleEnum = DecorationStyleEnum.Normal
    Private mGridStyle As GridStyleEnum = GridStyleEnum.Dot

    Private mcolBackColor As Color = Color.White
    Private mcolGridColor As Color = Color.Silver
    ''' <summary>
    ''' Shadows default to black at alpha 64 and do not pass through SetColorIntensity, so they do
    ''' not fade at low zoom.
    ''' </summary>
    Private mcolShadowColor As Color = Color.FromArgb(64, Color.Black)
    Private mobjBackgroundImage As System.Drawing.Image
    ''' <summary>
    ''' In model units, so the shadow's pixel offset grows with Zoom: 4,4 at Zoom 2 is 8 pixels.
    ''' </summary>
    Private mptShadowOffset As New Point(4, 4)
    Private mszGridSize As New Size(10, 10)

    Private mblnDrawShadows As Boolean = True
    Private mblnDrawGrid As Boolean = True
    Private mblnShowSelection As Boolean = True
    Private mblnAlphaCorrection As Boolean = True
    Private mblnFill As Boolean
    Private mblnLocked As Boolean
    ''' <summary>
    ''' Set by SuspendRender; RenderModel returns at once while it is set, leaving the previous
    ''' bitmap in place.
    ''' </summary>
    Private mblnSuspended As Boolean
    Private mblnCustomRender As Boolean

#End Region

#Region " Properties "

    <Description("Sets or retrieves the smoothing mode used to draw lines and outlines.")> _
    Public Property SmoothingMode() As SmoothingMode
        Get
            Return mSmoothingMode
        End Get
        Set(ByVal Value As SmoothingMode)
            mSmoothingMode = Value
        End Set
    End Property

    <Description("Sets or retrieves the compositing quality used when rendering.")> _
    Public Property CompositingQuality() As CompositingQuality
        Get
            Return mCompositingQuality
        End Get
        Set(ByVal Value As CompositingQuality)
            mCompositingQuality = Value
        End Set
    End Property

    <Description("Sets or retrieves the interpolation mode used to draw images.")> _
    Public Property InterpolationMode() As InterpolationMode
        Get
            Return mInterpolationMode
        End Get
        Set(ByVal Value As InterpolationMode)
            mInterpolationMode = Value
        End Set
    End Property

    <Description("Sets or retrieves the pixel offset mode used when rendering.")> _
    Public Property PixelOffsetMode() As PixelOffsetMode
        Get
            Return mPixelOffsetMode
        End Get
        Set(ByVal Value As PixelOffsetMode)
            mPixelOffsetMode = Value
        End Set
    End Property

    <Description("Determines whether shapes are drawn with a shadow.")> _
    Public Property DrawShadows() As Boolean
        Get
            Return mblnDrawShadows
        End Get
        Set(ByVal Value As Boolean)
            mblnDrawShadows = Value
        End Set
    End Property

    <Description("Sets or retrieves the offset of shape shadows in model units.")> _
    Public Property ShadowOffset() As Point
        Get
            Return mptShadowOffset
        End Get
        Set(ByVal Value As Point)
            mptShadowOffset = Value
        End Set
    End Property

    <Description("Sets or retrieves the color used to draw shape shadows.")> _
    Public Property ShadowColor() As Color
        Get
            Return mcolShadowColor
        End Get
        Set(ByVal Value As Color)
            mcolShadowColor = Value
        End Set
    End Property

    <Description("Determines whether the grab handles of selected shapes and lines are drawn.")> _
    Public Property ShowSelection() As Boolean
        Get
            Return mblnShowSelection
        End Get
        Set(ByVal Value As Boolean)
            mblnShowSelection = Value
        End Set
    End Property

    <Description("Determines whether outlines fade as the zoom drops below actual size.")> _
    Public Property AlphaCorrection() As Boolean
        Get
            Return mblnAlphaCorrection
        End Get
        Set(ByVal Value As Boolean)
            mblnAlphaCorrection = Value
        End Set
    End Property

    <Description("Determines whether the grid is drawn.")> _
    Public Property DrawGrid() As Boolean
        Get
            Return mblnDrawGrid
        End Get
        Set(ByVal Value As Boolean)
            mblnDrawGrid = Value
        End Set
    End Property

    <Description("Sets or retrieves the color used to draw the grid.")> _
    Public Property GridColor() As Color
        Get
            Return mcolGridColor
        End Get
        Set(ByVal Value As Color)
            mcolGridColor = Value
        End Set
    End Property

    <Description("Sets or retrieves the spacing of the grid in model units.")> _
    Public Property GridSize() As Size
        Get
            Return mszGridSize
        End Get
        Set(ByVal Value As Size)
            mszGridSize = Value
        End Set
    End Property

    <Description("Sets or retrieves how the grid is drawn.")> _
    Public Property GridStyle() As GridStyleEnum
        Get
            Return mGridStyle
        End Get
        Set(ByVal Value As GridStyleEnum)
            mGridStyle = Value
        End Set
    End Property

    <Description("Sets or retrieves the background color of the model.")> _
    Public Property BackColor() As Color
        Get
            Return mcolBackColor
        End Get
        Set(ByVal Value As Color)
            mcolBackColor = Value
        End Set
    End Property

    <Description("Sets or retrieves the image drawn at the model origin under the grid.")> _
    Public Property BackgroundImage() As System.Drawing.Image
        Get
            Return mobjBackgroundImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            mobjBackgroundImage = Value
        End Set
    End Property

    ''' <summary>
    ''' A factor: 1 is actual size, 2 doubles every model unit.
    ''' </summary>
    <Description("Sets or retrieves the zoom factor, where 1 is actual size.")> _
    Public Property Zoom() As Single
        Get
            Return msngZoom
        End Get
        Set(ByVal Value As Single)
            ' Example: Zoom 2 gives cp 2 and co 0.5, so a pen of width co is 0.5 model units, one
            ' pixel after scaling; a Zoom of 0 makes co infinite under Single division.
            msngZoom = Value
            cp = Value
            co = 1 / Value
        End Set
    End Property

    <Description("Returns the bitmap the model was last rendered into.")> _
    Public ReadOnly Property Bitmap() As Bitmap
        Get
            Return mobjBitmap
        End Get
    End Property

    <Description("Returns the area, in rendered pixels, covered by the bitmap.")> _
    Public ReadOnly Property RenderRectangle() As Rectangle
        Get
            Return mrctRender
        End Get
    End Property

    <Description("Sets or retrieves the shapes drawn, in drawing order.")> _
    Public Property ShapeRenderList() As RenderList
        Get
            Return mobjShapeRenderList
        End Get
        Set(ByVal Value As RenderList)
            mobjShapeRenderList = Value
        End Set
    End Property

    <Description("Sets or retrieves the lines drawn, in drawing order.")> _
    Public Property LineRenderList() As RenderList
        Get
            Return mobjLineRenderList
        End Get
        Set(ByVal Value As RenderList)
            mobjLineRenderList = Value
        End Set
    End Property

    <Description("Sets or retrieves the outline, in model units, of the current move or scale action.")> _
    Public Property ActionPath() As GraphicsPath
        Get
            Return mobjActionPath
        End Get
        Set(ByVal Value As GraphicsPath)
            mobjActionPath = Value
        End Set
    End Property

    <Description("Determines whether the action path is filled.")> _
    Public Property Fill() As Boolean
        Get
            Return mblnFill
        End Get
        Set(ByVal Value As Boolean)
            mblnFill = Value
        End Set
    End Property

    <Description("Sets or retrieves the outline, in model units, of a shape being dragged onto the model.")> _
    Public Property DecorationPath() As GraphicsPath
        Get
            Return mobjDecorationPath
        End Get
        Set(ByVal Value As GraphicsPath)
            mobjDecorationPath = Value
        End Set
    End Property

    <Description("Sets or retrieves how the action path is outlined.")> _
    Public Property DecorationStyle() As DecorationStyleEnum
        Get
            Return mDecorationStyle
        End Get
        Set(ByVal Value As DecorationStyleEnum)
            mDecorationStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' In client pixels; the size is negative when dragged up or left.
    ''' </summary>
    <Description("Sets or retrieves the rubber-band selection rectangle in client pixels.")> _
    Public Property SelectionRectangle() As Rectangle
        Get
            Return mrctSelection
        End Get
        Set(ByVal Value As Rectangle)
            mrctSelection = Value
        End Set
    End Property

    <Description("Returns whether the rendered lines and shapes are frozen by Lock.")> _
    Public ReadOnly Property Locked() As Boolean
        Get
            Return mblnLocked
        End Get
    End Property

    <Description("Determines whether the render hooks raise their events.")> _
    Public Property CustomRender() As Boolean
        Get
            Return mblnCustomRender
        End Get
        Set(ByVal Value As Boolean)
            mblnCustomRender = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

    <Description("Renders the model again over the current render rectangle.")> _
    Public Overridable Sub RenderModel()
        RenderModel(mrctRender)
    End Sub

    ''' <summary>
    ''' Does nothing while suspended. While locked, the lines and shapes frozen by Lock are
    ''' copied back and only the selections and post render are drawn again.
    ''' </summary>
    <Description("Renders the model over the supplied rectangle, in rendered pixels, into the bitmap.")> _
    Public Overridable Sub RenderModel(ByVal RenderRectangle As Rectangle)
        If mblnSuspended Then Exit Sub

        ' Stored first because NewBitmap reads mrctRender for the bitmap size.
        mrctRender = RenderRectangle
        ' NewBitmap hands back the same bitmap when the size is unchanged, so the Bitmap property
        ' keeps its object across renders of equal size.
        mobjBitmap = NewBitmap(mobjBitmap)

        Dim objGraphics As Graphics = Graphics.FromImage(mobjBitmap)
        If mblnLocked Then
            ' The snapshot already holds the layer in pixels; the two transforms rebuild the state
            ' RenderLayer leaves behind, so DrawSelections and OnPostRender still draw in model
            ' units.
            objGraphics.DrawImageUnscaled(mobjLockBitmap, 0, 0)
            objGraphics.TranslateTransform(-mrctRender.X, -mrctRender.Y)
            objGraphics.ScaleTransform(msngZoom, msngZoom)
        Else
            RenderLayer(objGraphics, mrctRender)
        End If

        ' Selections are drawn fresh on every call, so an action path or rubber band can change
        ' while a locked layer stays frozen.
        DrawSelections(objGraphics, mrctRender)
        OnPostRender(objGraphics)
        objGraphics.Dispose()
    End Sub

    <Description("Stops rendering until ResumeRender is called.")> _
    Public Sub SuspendRender()
        mblnSuspended = True
    End Sub

    ''' <summary>
    ''' Does not render; call RenderModel to show changes made while suspended.
    ''' </summary>
    <Description("Allows rendering again after SuspendRender.")> _
    Public Sub ResumeRender()
        mblnSuspended = False
    End Sub

    <Description("Freezes the rendered lines and shapes so that only the selections are drawn again.")> _
    Public Sub Lock()
        ' NewBitmap(Nothing) never reuses a bitmap, so the snapshot is separate from mobjBitmap;
        ' at an empty render rectangle it is 1 by 1.
        mobjLockBitmap = NewBitmap(Nothing)
        Dim objGraphics As Graphics = Graphics.FromImage(mobjLockBitmap)
        ' Drawn with the current lists, zoom and settings; later changes to any of them do not
        ' show until Unlock.
        RenderLayer(objGraphics, mrctRender)
        objGraphics.Dispose()
        mblnLocked = True
    End Sub

    <Description("Releases the lines and shapes frozen by Lock.")> _
    Public Sub Unlock()
        ' After Unlock, the next RenderModel draws the layer again from the lists.
        mblnLocked = False
        If Not mobjLockBitmap Is Nothing Then mobjLockBitmap.Dispose()
        mobjLockBitmap = Nothing
    End Sub

    ''' <summary>
    ''' Fills CharacterRectangles in model units: entry 0 is an empty rectangle at the start of
    ''' the text, entry n the rectangle of character n, so the caret after character n sits on
    ''' the right edge of entry n.
    ''' </summary>
    <Description("Measures the rectangle of each character of an annotation.")> _
    Public Sub MeasureCharacters(ByVal Annotation As Annotation, ByVal Graphics As Graphics)
        ' Appending an empty string turns a Nothing text into an empty string, so Length below
        ' works on it.
        Dim strText As String = Annotation.Text & ""
        ' VB array bounds are upper bounds: a text of n characters gets n + 1 entries, 0 to n.
        Dim arrRectangles(strText.Length) As RectangleF
        ' RenderAnnotation sets _InternalRectangle just before calling this, so the measurement
        ' matches where the text was last laid out.
        Dim rctLayout As RectangleF = Annotation._InternalRectangle
        Dim objFormat As StringFormat

        ' Without a font nothing is measured, and CharacterRectangles keeps its previous value.
        If Annotation.Font Is Nothing Then Exit Sub
        arrRectangles(0) = New RectangleF(rctLayout.X, rctLayout.Y, 0, Annotation.Font.GetHeight(Graphics))

        ' The format is cloned because SetMeasurableCharacterRanges changes it, and the
        ' annotation's own StringFormat must stay as it is; the clone is disposed at the end.
        If Annotation.StringFormat Is Nothing Then
            objFormat = New StringFormat(StringFormat.GenericDefault)
        Else
            objFormat = CType(Annotation.StringFormat.Clone, StringFormat)
        End If

        ' GDI+ measures at most 32 ranges per call.
        Dim intStart As Integer
        ' Example: 70 characters give batches starting at 0, 32 and 64 with counts 32, 32 and 6,
        ' and the last batch fills entries 65 to 70; empty text skips the loop and leaves only
        ' entry 0.
        For intStart = 0 To strText.Length - 1 Step 32
            Dim intCount As Integer = Math.Min(32, strText.Length - intStart)
            Dim arrRanges(intCount - 1) As CharacterRange
            Dim intIndex As Integer
            For intIndex = 0 To intCount - 1
                arrRanges(intIndex) = New CharacterRange(intStart + intIndex, 1)
            Next
            objFormat.SetMeasurableCharacterRanges(arrRanges)
            Dim arrRegions As Region() = Graphics.MeasureCharacterRanges(strText, Annotation.Font, rctLayout, objFormat)
            For intIndex = 0 To intCount - 1
                ' Region i of a batch is character intStart + i, stored one place further on
                ' because entry 0 holds the start rectangle.
                arrRectangles(intStart + intIndex + 1) = arrRegions(intIndex).GetBounds(Graphics)
            Next
        Next

        Annotation.CharacterRectangles = arrRectangles
        objFormat.Dispose()
    End Sub

    <Description("Returns a copy of a path moved by the supplied offset.")> _
    Public Function OffsetPath(ByVal Path As GraphicsPath, ByVal Offset As Point) As GraphicsPath
        ' Clones the path so the caller's path is left unchanged; RenderShape uses this to draw
        ' shadows at ShadowOffset.
        Dim objPath As GraphicsPath = CType(Path.Clone, GraphicsPath)
        Dim objMatrix As New Matrix
        objMatrix.Translate(Offset.X, Offset.Y)
        objPath.Transform(objMatrix)
        Return objPath
    End Function

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' Scales the alpha of a colour by Intensity and, with AlphaCorrection below actual size,
    ''' by the zoom as well, never below 20 unless the colour is fainter already.
    ''' </summary>
    Protected Function SetColorIntensity(ByVal Value As Color, ByVal Intensity As Single) As Color
        ' Worked numbers: alpha 255, Intensity 1 and Zoom 0.5 with AlphaCorrection give
        ' Max(Min(20, 255), 127.5) = 127.5, which CInt rounds to 128. At Zoom 0.05 the floor of 20
        ' wins over 12.75, and a colour of alpha 10 stays 10 because Min(20, 10) is 10.
        Dim sngAlpha As Single = Value.A * Intensity
        If mblnAlphaCorrection AndAlso msngZoom < 1 Then sngAlpha = Math.Max(Math.Min(20, sngAlpha), sngAlpha * msngZoom)
        ' The cap at 255 matters when Intensity is above 1; FromArgb keeps the red, green and blue
        ' of Value.
        Return Color.FromArgb(CInt(Math.Min(255, sngAlpha)), Value)
    End Function

    <Description("Causes the PreRender event to be fired for this object.")> _
    Protected Overridable Sub OnPreRender(ByVal Graphics As Graphics)
        If mblnCustomRender Then RaiseEvent PreRender(Me, Graphics)
    End Sub

    ''' <summary>
    ''' Draws every visible line of LineRenderList with its caps, pivot labels and, when
    ''' selected, its pivot handles.
    ''' </summary>
    <Description("Causes the RenderLines event to be fired for this object.")> _
    Protected Overridable Sub OnRenderLines(ByVal Graphics As Graphics)
        Dim objLine As Line
        Dim objPivot As Pivot

        For Each objLine In mobjLineRenderList
            ' Visibility is checked again here, so a hidden line left in the list is skipped.
            If Not objLine.Visible Then Continue For

            ' A CustomPen is used as given, in place of the colour, width, dash, join and caps
            ' taken from the line.
            Dim objPen As Pen = objLine.CustomPen
            If objPen Is Nothing Then
                objPen = New Pen(SetColorIntensity(objLine.BorderColor, 1), objLine.Width)
                objPen.DashStyle = objLine.BorderStyle
                objPen.LineJoin = objLine.LineJoin
                objPen.StartCap = objLine.StartCap
                objPen.EndCap = objLine.EndCap
                ' A custom cap applies only when the matching cap is Custom and a custom cap is
                ' set; otherwise the pen keeps the plain cap.
                If objLine.StartCap = LineCap.Custom AndAlso Not objLine.CustomStartCap Is Nothing Then objPen.CustomStartCap = objLine.CustomStartCap
                If objLine.EndCap = LineCap.Custom AndAlso Not objLine.CustomEndCap Is Nothing Then objPen.CustomEndCap = objLine.CustomEndCap
            End If
            ' Set again for each line because OnAfterRenderLine handlers get the same Graphics and
            ' may change it.
            Graphics.SmoothingMode = mSmoothingMode
            Graphics.DrawPath(objPen, objLine.GraphicsPath)

            For Each objPivot In objLine.Pivots
                ' Pivot annotations are placed relative to the pivot's location, not the line's.
                If Not objPivot.Annotation Is Nothing Then RenderAnnotation(Graphics, objPivot.Annotation, objPivot.Location)
            Next

            ' Handles need ShowSelection on the render and both Selected and ShowSelected on the
            ' line; SelectionPath gets white handles and LockedSelectionPath grey ones.
            If mblnShowSelection AndAlso objLine.Selected AndAlso objLine.ShowSelected Then
                Graphics.FillPath(Brushes.White, objLine.SelectionPath)
                Graphics.DrawPath(Pens.Black, objLine.SelectionPath)
                Graphics.FillPath(Brushes.Gray, objLine.LockedSelectionPath)
                Graphics.DrawPath(Pens.Black, objLine.LockedSelectionPath)
            End If

            OnAfterRenderLine(Graphics, objLine)
        Next

        ' Raised after all lines are drawn, so handlers draw above the lines and below every
        ' shape.
        If mblnCustomRender Then RaiseEvent RenderLines(Me, Graphics)
    End Sub

    <Description("Causes the BeforeRenderShape event to be fired for this object.")> _
    Protected Overridable Sub OnBeforeRenderShape(ByVal Graphics As Graphics, ByVal Shape As Shape)
        If mblnCustomRender Then RaiseEvent BeforeRenderShape(Me, Graphics, Shape)
    End Sub

    <Description("Causes the AfterRenderShape event to be fired for this object.")> _
    Protected Overridable Sub OnAfterRenderShape(ByVal Graphics As Graphics, ByVal Shape As Shape)
        If mblnCustomRender Then RaiseEvent AfterRenderShape(Me, Graphics, Shape)
    End Sub

    <Description("Causes the AfterRenderLine event to be fired for this object.")> _
    Protected Overridable Sub OnAfterRenderLine(ByVal Graphics As Graphics, ByVal Line As Line)
        If mblnCustomRender Then RaiseEvent AfterRenderLine(Me, Graphics, Line)
    End Sub

    <Description("Causes the PostRender event to be fired for this object.")> _
    Protected Overridable Sub OnPostRender(ByVal Graphics As Graphics)
        If mblnCustomRender Then RaiseEvent PostRender(Me, Graphics)
    End Sub

    ''' <summary>
    ''' Draws the action path (filled when Fill is set, dashed unless DecorationStyle is Solid),
    ''' the decoration path and the rubber-band selection rectangle.
    ''' </summary>
    Protected Overridable Sub DrawSelections(ByVal objGraphics As Graphics, ByVal RenderRectangle As Rectangle)
        ' Width co becomes one pixel after the Zoom scale, so outlines stay thin at any zoom: at
        ' Zoom 4 the pen is 0.25 model units.
        Dim objPen As New Pen(Color.Black, co)
        If mDecorationStyle = DecorationStyleEnum.Normal Then objPen.DashStyle = DashStyle.Dash
        objGraphics.SmoothingMode = mSmoothingMode

        If Not mobjActionPath Is Nothing Then
            ' With Fill set, a black wash of alpha 64 goes inside the action path before its
            ' outline.
            If mblnFill Then objGraphics.FillPath(New SolidBrush(Color.FromArgb(64, Color.Black)), mobjActionPath)
            objGraphics.DrawPath(objPen, mobjActionPath)
        End If

        If Not mobjDecorationPath Is Nothing Then
            ' The decoration path always gets a half-transparent white fill of alpha 128 under the
            ' same pen.
            objGraphics.FillPath(New SolidBrush(Color.FromArgb(128, Color.White)), mobjDecorationPath)
            objGraphics.DrawPath(objPen, mobjDecorationPath)
        End If

        ' The rubber band is in client pixels, so the world transform is cleared to draw it
        ' straight onto device pixels, and the saved state is restored afterwards.
        If Not mrctSelection.IsEmpty Then
            Dim objState As GraphicsState = objGraphics.Save()
            objGraphics.ResetTransform()
            ' Normalises a rectangle dragged up or left: (100, 100, -40, -30) becomes (60, 70, 40,
            ' 30).
            Dim rctSelection As New Rectangle(Math.Min(mrctSelection.Left, mrctSelection.Right), Math.Min(mrctSelection.Top, mrctSelection.Bottom), Math.Abs(mrctSelection.Width), Math.Abs(mrctSelection.Height))
            objGraphics.FillRectangle(New SolidBrush(Color.FromArgb(32, SystemColors.Highlight)), rctSelection)
            objGraphics.DrawRectangle(New Pen(SystemColors.Highlight), rctSelection)
            objGraphics.Restore(objState)
        End If
        objPen.Dispose()
    End Sub

#End Region

#Region " Rendering "

    ''' <summary>
    ''' Draws the model over Rectangle (rendered pixels) onto any graphics, such as a printed
    ''' page, leaving out the selections.
    ''' </summary>
    Friend Sub RenderPage(ByVal objGraphics As Graphics, ByVal objRectangle As Rectangle)
        ' Unlike RenderModel it ignores Lock and SuspendRender and draws no selections, so printed
        ' pages show only the model and the PostRender output.
        RenderLayer(objGraphics, objRectangle)
        OnPostRender(objGraphics)
    End Sub

    ''' <summary>
    ''' Returns a bitmap the size of the render rectangle, reusing Current when it fits.
    ''' </summary>
    Private Function NewBitmap(ByVal Current As Bitmap) As Bitmap
        ' A Bitmap cannot be 0 wide or high, so an empty render rectangle yields a 1 by 1 bitmap.
        Dim intWidth As Integer = Math.Max(1, mrctRender.Width)
        Dim intHeight As Integer = Math.Max(1, mrctRender.Height)
        ' Reused only on an exact size match; any other size disposes Current, so callers must not
        ' keep using the bitmap they passed in.
        If Not Current Is Nothing AndAlso Current.Width = intWidth AndAlso Current.Height = intHeight Then Return Current
        If Not Current Is Nothing Then Current.Dispose()
        Return New Bitmap(intWidth, intHeight)
    End Function

    ''' <summary>
    ''' Draws everything under the selections, leaving the graphics in model units.
    ''' </summary>
    Private Sub RenderLayer(ByVal objGraphics As Graphics, ByVal objRectangle As Rectangle)
        objGraphics.SmoothingMode = mSmoothingMode
        objGraphics.CompositingQuality = mCompositingQuality
        objGraphics.InterpolationMode = mInterpolationMode
        objGraphics.PixelOffsetMode = mPixelOffsetMode

        ' The translation comes first so the back colour fills objRectangle in pixels; the scale
        ' after it makes model point p land on p * Zoom - objRectangle.Location. Example: Zoom 2
        ' and rectangle X 100 put model x 60 on pixel 20.
        objGraphics.TranslateTransform(-objRectangle.X, -objRectangle.Y)
        objGraphics.FillRectangle(New SolidBrush(mcolBackColor), objRectangle)
        objGraphics.ScaleTransform(msngZoom, msngZoom)
        ' The image sits at the model origin, with its pixel size taken as model units, so it
        ' scales with Zoom.
        If Not mobjBackgroundImage Is Nothing Then objGraphics.DrawImage(mobjBackgroundImage, 0, 0, mobjBackgroundImage.Width, mobjBackgroundImage.Height)

        OnPreRender(objGraphics)
        ' The grid comes after PreRender and before the lines, so PreRender drawing sits under the
        ' grid.
        If mblnDrawGrid Then RenderGrid(objGraphics, objRectangle)
        OnRenderLines(objGraphics)

        Dim objShape As Shape
        ' Shapes follow the lines and draw in list order, so each one covers the lines and any
        ' earlier shapes.
        For Each objShape In mobjShapeRenderList
            If objShape.Visible Then RenderShape(objGraphics, objShape)
        Next
    End Sub

    ''' <summary>
    ''' Draws the grid one pixel wide at every GridSize step inside the rectangle.
    ''' </summary>
    Private Sub RenderGrid(ByVal objGraphics As Graphics, ByVal objRectangle As Rectangle)
        ' A zero or negative spacing draws no grid; the Step loops below need a positive step.
        If mszGridSize.Width <= 0 OrElse mszGridSize.Height <= 0 Then Exit Sub

        Dim objPen As New Pen(SetColorIntensity(mcolGridColor, 1), co)
        Dim objBrush As New SolidBrush(objPen.Color)
        ' Rounds the left edge down to a grid multiple in model units: Zoom 2, a left edge of 105
        ' pixels and spacing 10 give 52.5 / 10 = 5.25, floored to 5, so the first column is at 50.
        Dim sngLeft As Single = CInt(Math.Floor(objRectangle.Left * co / mszGridSize.Width)) * mszGridSize.Width
        Dim sngTop As Single = CInt(Math.Floor(objRectangle.Top * co / mszGridSize.Height)) * mszGridSize.Height
        ' Right and bottom are converted but not snapped; the loops stop at the last step that
        ' does not pass them.
        Dim sngRight As Single = objRectangle.Right * co
        Dim sngBottom As Single = objRectangle.Bottom * co
        Dim sngX, sngY As Single

        ' Antialiasing is turned off so the one-pixel marks stay crisp; RenderShape and
        ' OnRenderLines set SmoothingMode again.
        objGraphics.SmoothingMode = SmoothingMode.None
        If mGridStyle = GridStyleEnum.Line Then
            For sngX = sngLeft To sngRight Step mszGridSize.Width
                objGraphics.DrawLine(objPen, sngX, sngTop, sngX, sngBottom)
            Next
            For sngY = sngTop To sngBottom Step mszGridSize.Height
                objGraphics.DrawLine(objPen, sngLeft, sngY, sngRight, sngY)
            Next
        Else
            For sngX = sngLeft To sngRight Step mszGridSize.Width
                For sngY = sngTop To sngBottom Step mszGridSize.Height
                    If mGridStyle = GridStyleEnum.Cross Then
                        ' Scaled by co, each cross arm reaches 2 pixels on each side at any zoom.
                        objGraphics.DrawLine(objPen, sngX - 2 * co, sngY, sngX + 2 * co, sngY)
                        objGraphics.DrawLine(objPen, sngX, sngY - 2 * co, sngX, sngY + 2 * co)
                    Else
                        ' Each dot is a co by co square, which is one pixel at any zoom.
                        objGraphics.FillRectangle(objBrush, sngX, sngY, co, co)
                    End If
                Next
            Next
        End If

        objPen.Dispose()
        objBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Draws one shape: shadow, OnBeforeRenderShape, fill, border, annotations and images
    ''' (clipped to the outline when Clip is set), handles and OnAfterRenderShape.
    ''' </summary>
    Private Sub RenderShape(ByVal objGraphics As Graphics, ByVal objShape As Shape)
        Dim rctShape As Rectangle = objShape.Rectangle

        objGraphics.SmoothingMode = mSmoothingMode
        ' Transparent shapes cast no shadow; the shadow is drawn first so the fill covers where
        ' the two overlap.
        If mblnDrawShadows AndAlso Not objShape.Transparent Then
            objGraphics.FillPath(New SolidBrush(mcolShadowColor), OffsetPath(objShape.GraphicsPath, mptShadowOffset))
        End If

        OnBeforeRenderShape(objGraphics, objShape)

        ' Zero-size shapes skip the fill, since LinearGradientBrush throws on an empty rectangle.
        If Not objShape.Transparent AndAlso rctShape.Width > 0 AndAlso rctShape.Height > 0 Then
            ' CustomBrush is used when set, then a gradient when ShowGradient is on, then a solid
            ' BackColor.
            Dim objBrush As Brush = objShape.CustomBrush
            If objBrush Is Nothing AndAlso objShape.ShowGradient Then
                Dim objGradient As New LinearGradientBrush(rctShape, objShape.BackColor, objShape.GradientColor, objShape.GradientMode)
                If Not objShape.Blend Is Nothing Then objGradient.Blend = objShape.Blend
                objBrush = objGradient
            ElseIf objBrush Is Nothing Then
                objBrush = New SolidBrush(objShape.BackColor)
            End If
            objGraphics.FillPath(objBrush, objShape.GraphicsPath)
        End If

        If objShape.ShowBorder Then
            ' A CustomPen replaces the border pen; otherwise the pen follows BorderColor,
            ' BorderWidth and BorderStyle.
            Dim objPen As Pen = objShape.CustomPen
            If objPen Is Nothing Then
                objPen = New Pen(SetColorIntensity(objShape.BorderColor, 1), objShape.BorderWidth)
                objPen.DashStyle = objShape.BorderStyle
            End If
            objGraphics.DrawPath(objPen, objShape.GraphicsPath)
        End If

        ' Saved so the clip to the outline covers only annotations and images; handles drawn after
        ' Restore may reach past the outline.
        Dim objState As GraphicsState = objGraphics.Save()
        If objShape.Clip Then objGraphics.SetClip(objShape.GraphicsPath, CombineMode.Intersect)

        Dim objEntry As DictionaryEntry
        For Each objEntry In objShape.Annotations
            ' Shape annotations are placed from the shape's top-left corner.
            RenderAnnotation(objGraphics, CType(objEntry.Value, Annotation), rctShape.Location)
        Next

        For Each objEntry In objShape.Images
            Dim objImage As Image = CType(objEntry.Value, Image)
            If objImage.Visible AndAlso Not objImage.Bitmap Is Nothing Then
                Dim objImageState As GraphicsState = objGraphics.Save()
                ' Each image moves to its place within the shape, turns by Rotation about its own
                ' top-left, and is drawn at _currentsize in model units.
                objGraphics.TranslateTransform(rctShape.X + objImage._currentposition.X, rctShape.Y + objImage._currentposition.Y)
                objGraphics.RotateTransform(objImage.Rotation)
                objGraphics.DrawImage(objImage.Bitmap, 0, 0, objImage._currentsize.Width, objImage._currentsize.Height)
                objGraphics.Restore(objImageState)
            End If
        Next
        objGraphics.Restore(objState)

        If mblnShowSelection AndAlso objShape.Selected AndAlso objShape.ShowSelected Then
            objGraphics.FillPath(Brushes.White, objShape.SelectionPath)
            objGraphics.DrawPath(Pens.Black, objShape.SelectionPath)
        End If

        OnAfterRenderShape(objGraphics, objShape)
    End Sub

    ''' <summary>
    ''' Records where an annotation lands relative to Origin (_InternalLocation and
    ''' _InternalRectangle, for hit tests) and draws it when visible, turned about its top-left
    ''' by Rotation. With no text rectangle size the text is measured and drawn from a point.
    ''' </summary>
    Private Sub RenderAnnotation(ByVal objGraphics As Graphics, ByVal objAnnotation As Annotation, ByVal Origin As PointF)
        ' Without a font, the method returns before updating the hit-test location and rectangle,
        ' so they keep their previous values.
        If objAnnotation.Font Is Nothing Then Exit Sub

        Dim rctText As RectangleF
        ' Recorded before the visibility test, so hit tests also have a place for hidden or empty
        ' annotations.
        objAnnotation._InternalLocation = New PointF(Origin.X + objAnnotation.Location.X, Origin.Y + objAnnotation.Location.Y)
        ' A TextRectangle with zero width or height means the box takes the size MeasureString
        ' gives for the text.
        If objAnnotation.TextRectangle.Width = 0 OrElse objAnnotation.TextRectangle.Height = 0 Then
            rctText = New RectangleF(New PointF(0, 0), objGraphics.MeasureString(objAnnotation.Text, objAnnotation.Font))
        Else
            rctText = New RectangleF(New PointF(0, 0), objAnnotation.TextRectangle.Size)
        End If
        objAnnotation._InternalRectangle = New RectangleF(objAnnotation._InternalLocation, rctText.Size)

        If objAnnotation.Visible AndAlso objAnnotation.Text <> "" Then
            Dim objState As GraphicsState = objGraphics.Save()
            ' Moving the origin to the annotation makes Rotation turn it about its top-left, with
            ' rctText sitting at 0,0.
            objGraphics.TranslateTransform(objAnnotation._InternalLocation.X, objAnnotation._InternalLocation.Y)
            objGraphics.RotateTransform(objAnnotation.Rotation)

            ' Background, then border, then text, so the text is drawn on top of both.
            If objAnnotation.ShowBackcolor Then objGraphics.FillRectangle(New SolidBrush(objAnnotation.BackColor), rctText)
            If objAnnotation.ShowBorder Then
                Dim objPen As New Pen(Color.Black)
                objPen.DashStyle = objAnnotation.BorderStyle
                objGraphics.DrawRectangle(objPen, Rectangle.Round(rctText))
                objPen.Dispose()
            End If

            objGraphics.TextRenderingHint = objAnnotation.TextRenderingHint
            objGraphics.TextContrast = objAnnotation.TextRenderingContrast
            Dim objBrush As New SolidBrush(objAnnotation.ForeColor)
            ' With no width or no StringFormat the text is drawn from the top-left point without
            ' wrapping; otherwise it is laid out in rctText with the format.
            If objAnnotation.TextRectangle.Width = 0 OrElse objAnnotation.StringFormat Is Nothing Then
                objGraphics.DrawString(objAnnotation.Text, objAnnotation.Font, objBrush, New PointF(0, 0))
            Else
                objGraphics.DrawString(objAnnotation.Text, objAnnotation.Font, objBrush, rctText, objAnnotation.StringFormat)
            End If
            objBrush.Dispose()
            objGraphics.Restore(objState)
        End If

        ' Editable annotations are measured even when hidden or empty, so the caret has a place.
        If objAnnotation.AllowEdit Then MeasureCharacters(objAnnotation, objGraphics)
    End Sub

#End Region

End Class
