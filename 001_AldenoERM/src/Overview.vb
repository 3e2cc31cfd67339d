Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Drawing
Imports System.ComponentModel.Design
Imports System.Windows.Forms


<ToolboxBitmap(GetType(Overview), "overview.GIF"), LicenseProviderAttribute(GetType(LicenseProvider))> _
Partial Public Class Overview
    Inherits UserControl

#Region " Declarations "

    ''' <summary>
    ''' Thumbnail of Model. The visible part is rendered into mobjBitmap at Zoom percent and
    ''' painted from there, and clicks or scrolls are mapped back to the model's
    ''' AutoScrollPosition.
    ''' </summary>
    Private mobjModel As Model
    Private mintZoom As Integer
    Private mdblInverseZoom As Single
    ''' <summary>
    ''' Zoom 20 gives mdblZoom 0.2 and mdblInverseZoom 5.
    ''' </summary>
    Private mdblZoom As Single
    Private mobjBitmap As Bitmap
    Private mrectOverview As Rectangle
    Private mSmoothingMode As System.Drawing.Drawing2D.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
    Private mblnTransparent As Boolean = False
    Private mblnAlphaCorrection As Boolean = True

#End Region

#Region " Public Properties "

    <CategoryAttribute("Data"), DescriptionAttribute("Gets or sets the model object use to produce the overview.")> _
    Public Overridable Property Model() As Model
        Get
            Return Me.mobjModel
        End Get
        Set(ByVal Value As Model)
            'Assign the model
            Me.mobjModel = Value

            ' CalculateSize must run first because it creates the bitmap that UpdateAll draws
            ' into.
            Me.CalculateSize()
            Me.UpdateAll()
        End Set
    End Property

    <CategoryAttribute("Behaviour"), DescriptionAttribute("Sets or retrieves the current zoom level as a percentage.")> _
    Public Overridable Property Zoom() As Integer
        Get
            Return mintZoom
        End Get
        Set(ByVal Value As Integer)
            ' Because mintZoom starts at 0, the constructor's first assignment passes this
            ' check. A Zoom of 0 makes mdblInverseZoom infinite.
            If Value = mintZoom Then Exit Property

            ' Changing Zoom neither recalculates the size nor redraws; the size is
            ' recalculated only when Model is assigned.
            mintZoom = Value
            mdblInverseZoom = CType(100 / Value, Single)
            mdblZoom = CType(Value / 100, Single)
        End Set
    End Property

    <DescriptionAttribute("Returns the current overview as a bitmap.") _
     , CategoryAttribute("Data"), Browsable(False)> ReadOnly Property Bitmap() As Bitmap
        Get
            Bitmap = CType(mobjBitmap, Bitmap)
        End Get
    End Property

    <CategoryAttribute("Appearance"), DescriptionAttribute("Specifies the mode used to draw the model shapes and lines.")> _
    Public Overridable Property SmoothingMode() As System.Drawing.Drawing2D.SmoothingMode
        Get
            Return mSmoothingMode
        End Get
        Set(ByVal Value As System.Drawing.Drawing2D.SmoothingMode)
            mSmoothingMode = Value
        End Set
    End Property

    <CategoryAttribute("Appearance"), DescriptionAttribute("Specifies whether to draw the overview with transparent shapes.")> _
    Public Overridable Property Transparent() As Boolean
        Get
            Return mblnTransparent
        End Get
        Set(ByVal Value As Boolean)
            mblnTransparent = Value
        End Set
    End Property

    <CategoryAttribute("Appearance"), DescriptionAttribute("Specifies whether to use alpha correction when rendering the overview.")> _
    Public Overridable Property AlphaCorrection() As Boolean
        Get
            Return mblnAlphaCorrection
        End Get
        Set(ByVal Value As Boolean)
            mblnAlphaCorrection = Value
        End Set
    End Property

    <DescriptionAttribute("Updates the overview from the specified model.")> _
    Public Overloads Sub Update()
        ' Overloads hides Control.Update. It re-renders the bitmap, then paints it straight
        ' onto the control.
        Me.UpdateAll()
        Me.Draw()
    End Sub

    <DescriptionAttribute("Position model according to overview click.")> _
    Public Overridable Overloads Sub PositionModel(ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.PositionDocument(e)
    End Sub

    <DescriptionAttribute("Position model according to overview position.")> _
    Public Overridable Overloads Sub PositionModel()
        Me.PositionDocument()
    End Sub


#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        LicenseManager.IsValid(GetType(Overview))
        Me.Zoom = 20
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Sets the scroll area from the model size and recreates the bitmap at client size. Only
    ''' the visible part is ever rendered, shifted by the scroll offset.
    ''' </summary>
    Private Sub CalculateSize()
        If Me.mobjModel Is Nothing Then Exit Sub

        'Get the model width and height according to zoom
        Dim intWidth As Integer = CInt(Me.mobjModel.ModelSize.Width * Me.mdblZoom)
        ' Scaled model size; for example, a 2000 by 1500 model at Zoom 20 becomes 400 by 300.
        Dim intHeight As Integer = CInt(Me.mobjModel.ModelSize.Height * Me.mdblZoom)

        'Keep to a minimum size according to current client area
        If intWidth < Me.Width Then intWidth = Me.Width
        If intHeight < Me.Height Then intHeight = Me.Height
        ' Raised to at least the client size, so on the default control 400 by 300 becomes 410
        ' by 341.
        Me.AutoScrollMinSize = New Size(intWidth, intHeight)

        'Create the overview back end bitmap
        Me.mobjBitmap = New Bitmap(Me.Width, Me.Height)

    End Sub

#End Region

#Region " Draw and Render "

#Region " Draw "

    ''' <summary>
    ''' Does nothing when there is no model, because GetRenderGraphics then returns Nothing.
    ''' </summary>
    Private Sub UpdateAll()
        Dim objGraphics As Drawing.Graphics = Me.GetRenderGraphics()

        'Make sure model is not null
        If objGraphics Is Nothing Then Exit Sub

        'Render the shapes and lines
        Me.RenderOverview(objGraphics)

        'Clean up the resources
        objGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' Returns Nothing without a model, and the caller disposes the result. Points are scaled
    ''' first, then shifted by the scroll offset: model x 500 at Zoom 20 becomes 100, and with
    ''' DisplayRectangle.X at -40 it lands at 60 in the bitmap. mrectOverview keeps that offset
    ''' so OnPaint can detect a scroll.
    ''' </summary>
    Protected Overridable Function GetRenderGraphics() As Drawing.Graphics
        If Not Me.mobjModel Is Nothing Then

            'Assign the overview graphics object to the backbone bitmap
            Dim objGraphics As Graphics = Graphics.FromImage(mobjBitmap)

            'Translate the rendering space
            objGraphics.TranslateTransform(Me.DisplayRectangle.X, Me.DisplayRectangle.Y)

            'Scale to the overview percentage
            objGraphics.ScaleTransform(Me.mdblZoom, Me.mdblZoom)

            'Get the rectangle to be rendered next time by overview - simulates viewable area of the model
            Me.mrectOverview = Me.DisplayRectangle

            Return objGraphics
        End If

    End Function

    Protected Overridable Overloads Sub RenderOverview(ByVal objGraphics As Drawing.Graphics)

        If Me.mobjModel Is Nothing Then Exit Sub

        'Make a copy of the current render rectangle to exclude the current visible area
        Dim objRegion As Region = objGraphics.Clip.Clone

        'Create the graphics objects
        Dim objFillBrush As New SolidBrush(Me.mobjModel.BackColor)
        Dim objPen As New Pen(Color.Black)

        'Create an alpha color for the shapes
        Dim intAlpha As Integer = CType(255 * Me.mdblZoom, Integer)
        ' Alpha follows zoom and is clamped to 20..255. Zoom 20 gives 51, while Zoom 5 would
        ' give 13 and is raised to 20.
        If intAlpha > 255 Then intAlpha = 255
        If intAlpha < 20 Then intAlpha = 20

        'Draw the model back color
        objGraphics.Clear(Me.mobjModel.BackColor)

        'Render the lines 
        If Not Me.mobjModel.Lines Is Nothing Then
            Dim objEntry As DictionaryEntry
            Dim objLine As Line, objNewLine As ERM.Line
            For Each objEntry In Me.mobjModel.Lines
                objLine = CType(objEntry.Value, ERM.Line)

                'If the line is visible draw it
                If Not objLine.Visible Then Continue For
                objNewLine = objLine

                'Use smoothing and draw the path
                With objGraphics
                    .SmoothingMode = Me.mSmoothingMode
                    If Me.mblnAlphaCorrection Then
                        ' Only the alpha is replaced and RGB is kept, so lines fade as the
                        ' overview shrinks.
                        objPen.Color = Color.FromArgb(intAlpha, objNewLine.BorderColor.R, objNewLine.BorderColor.G, objNewLine.BorderColor.B)
                    Else
                        objPen.Color = objNewLine.BorderColor
                    End If
                    objPen.Width = objNewLine.Width
                    objPen.DashStyle = objNewLine.BorderStyle
                    objPen.StartCap = objNewLine.StartCap

                    ' An AdjustableArrowCap is replaced by a zoom-scaled copy, and other
                    ' custom caps are used as they are. The pen is shared by all lines, so
                    ' every cap property is set again for each line.
                    If objNewLine.StartCap = LineCap.Custom AndAlso Not objNewLine.CustomStartCap Is Nothing Then
                        If TypeOf objNewLine.CustomStartCap Is AdjustableArrowCap Then
                            objPen.CustomStartCap = Me.GetScaledAdjustableArrowCap(CType(objNewLine.CustomStartCap, AdjustableArrowCap), Me.mintZoom / 100)
                        Else
                            objPen.CustomStartCap = objNewLine.CustomStartCap
                        End If
                    End If

                    objPen.EndCap = objNewLine.EndCap

                    If objNewLine.EndCap = LineCap.Custom AndAlso Not objNewLine.CustomEndCap Is Nothing Then
                        If TypeOf objNewLine.CustomEndCap Is AdjustableArrowCap Then
                            objPen.CustomEndCap = Me.GetScaledAdjustableArrowCap(CType(objNewLine.CustomEndCap, AdjustableArrowCap), Me.mintZoom / 100)
                        Else
                            objPen.CustomEndCap = objNewLine.CustomEndCap
                        End If
                    End If

                    .DrawPath(objPen, objNewLine.GraphicsPath)

                    'reset the smoothing mode so as not to flow into the next render cycle
                    .SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None
                End With

                objNewLine = Nothing

            Next
        End If

        'Render the shapes
        objPen.StartCap = LineCap.Flat
        ' Because the pen is shared, caps from the last line would otherwise carry over into
        ' shape borders.
        objPen.EndCap = LineCap.Flat
        Dim objShapeEntry As DictionaryEntry, objShape As Shape
        For Each objShapeEntry In Me.mobjModel.Shapes
            objShape = CType(objShapeEntry.Value, ERM.Shape)

            'If the shape is visible draw it
            If Not objShape.Visible Then Continue For
            Dim objNewShape As Shape = objShape
            With objGraphics

                'Use smoothing and draw the path
                .SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None

                'Draw the fill
                If objNewShape.Rectangle.Width > 0 AndAlso objNewShape.Rectangle.Height > 0 Then
                    ' The enclosing size check is needed because LinearGradientBrush throws on
                    ' a zero-size rectangle. The fill is also skipped for transparent shapes
                    ' or when the whole overview is Transparent, but borders are drawn in
                    ' every case.
                    If Not objNewShape.Transparent And Not Me.mblnTransparent Then
                        If objNewShape.ShowGradient Then
                            Dim objBrush As Brush = New LinearGradientBrush(objNewShape.Rectangle, objNewShape.BackColor, objNewShape.GradientColor, objNewShape.GradientMode)
                            .FillPath(objBrush, objNewShape.GraphicsPath)
                        Else
                            objFillBrush.Color = objNewShape.BackColor
                            .FillPath(objFillBrush, objNewShape.GraphicsPath)
                        End If
                    End If
                End If

                'Draw the border
                .SmoothingMode = Me.mSmoothingMode
                If objNewShape.ShowBorder Then

                    If Me.mblnAlphaCorrection Then
                        objPen.Color = Color.FromArgb(intAlpha, objNewShape.BorderColor.R, objNewShape.BorderColor.G, objNewShape.BorderColor.B)
                    Else
                        objPen.Color = objNewShape.BorderColor
                    End If

                    objPen.DashStyle = objNewShape.BorderStyle
                    objPen.Width = objNewShape.BorderWidth
                    .DrawPath(objPen, objNewShape.GraphicsPath)
                End If

            End With
            objNewShape = Nothing
        Next

    End Sub

#End Region

#Region " Render "

    ''' <summary>
    ''' Paints the bitmap directly, outside the Paint cycle. Update uses this right after
    ''' re-rendering.
    ''' </summary>
    Private Sub Draw()
        Dim objGraphics As Graphics = Me.CreateGraphics
        objGraphics.DrawImage(Me.mobjBitmap, New Point(0, 0))
        objGraphics.Dispose()

    End Sub

#End Region

#End Region

#Region " Scrolling "

    Private Overloads Sub PositionDocument(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.mobjModel Is Nothing Then Exit Sub

        'Get the new location - this needs to be corrected by the zoom levels and the current visible model
        Dim intX As Integer
        Dim intY As Integer
        ' Click to model coordinates: x 60 with DisplayRectangle.X at -40 and Zoom 20 gives
        ' (60 + 40) * 5 = 500.
        Dim objPoint As Point = Me.ConvertToModelPoint(e.X, e.Y)

        'Get the current zoom increment
        Dim dblIncrement As Double = Me.mobjModel.Zoom / 100

        'Get the new location - first remove the displayrectangle offset, correct for zoom then half of the visible scroll
        'this will position the visible middle with where the user clicked 
        intX = CInt((objPoint.X - Me.mobjModel.Width \ 2) * dblIncrement)
        intY = CInt((objPoint.Y - Me.mobjModel.Height \ 2) * dblIncrement)
        If intX < 0 Then intX = 0
        If intY < 0 Then intY = 0

        'Update the position of the model
        Me.mobjModel.AutoScrollPosition = New Point(intX, intY)
    End Sub

    Private Overloads Sub PositionDocument()
        If Me.mobjModel Is Nothing Then Exit Sub

        'Take the middle of the shown viewport and match it to the zoom in the model
        Dim intX As Integer
        Dim intY As Integer
        Dim rectOverview As Rectangle = Me.DisplayRectangle
        ' DisplayRectangle.X and Y are zero or negative when scrolled, so Abs yields the
        ' scroll offset.
        intX = CInt(Math.Abs(rectOverview.X))
        intY = CInt(Math.Abs(Me.DisplayRectangle.Y))
        Dim dblIncrement As Double = Me.mobjModel.Zoom / 100

        'Scue the points according to the overview percentage and convert it to the document zoom
        intX = CInt((intX * Me.mdblInverseZoom) * dblIncrement)
        ' An offset of 40 at Zoom 20 with a model Zoom of 100 gives 40 * 5 * 1 = 200.
        intY = CInt((intY * Me.mdblInverseZoom) * dblIncrement)

        'Set the new scroll location
        Me.mobjModel.AutoScrollPosition = New Point(intX, intY)
    End Sub

#End Region

#Region " Helper Methods "

    Private Function ConvertToModelPoint(ByVal intX As Integer, ByVal intY As Integer) As Point
        Dim dblX As Single = (intX * mdblInverseZoom) - (Me.DisplayRectangle.X * Me.mdblInverseZoom)
        Dim dblY As Single = intY * mdblInverseZoom

        Return Point.Round(New PointF(dblX, dblY - (Me.DisplayRectangle.Y * Me.mdblInverseZoom)))
    End Function

    Private Function GetScaledAdjustableArrowCap(ByVal objSource As AdjustableArrowCap, ByVal dblScale As Single) As AdjustableArrowCap
        ' At scale 1 the line's own cap is returned. Otherwise a clone is resized, so the
        ' source cap is never changed; scale 0.2 turns a 5 by 5 cap into 1 by 1. The copy is made
        ' as a new AdjustableArrowCap, as Clone may hand back a plain CustomLineCap.
        If dblScale = 1 Then Return objSource

        Dim objCap As New AdjustableArrowCap(objSource.Width, objSource.Height, objSource.Filled)
        objCap.Width = objSource.Width * dblScale
        objCap.Height = objSource.Height * dblScale
        Return objCap
    End Function

#End Region

#Region " On... "

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Until a model is assigned there is no bitmap, so the control is only cleared.
        If Me.mobjBitmap Is Nothing Then
            e.Graphics.Clear(Me.BackColor)
        Else

            'Check if the display rectangle has been shifted in either direction
            If Me.DisplayRectangle.X <> Me.mrectOverview.X OrElse Me.DisplayRectangle.Y <> Me.mrectOverview.Y Then

                ' Scrolling the overview shifts DisplayRectangle, so the bitmap is re-rendered
                ' to show the newly visible part.
                Me.UpdateAll()

            End If

            e.Graphics.DrawImageUnscaled(Me.mobjBitmap, New Point(0, 0))
        End If
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' The background erase is skipped because the bitmap or Clear covers the client area,
    ''' which avoids flicker between erase and draw.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
    End Sub

#End Region

End Class
