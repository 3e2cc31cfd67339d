' Renders the palette's background as a linear gradient from BackColor to GradientColor across the
' rectangle the palette supplies. Before each shape is drawn, it fills a copy of the shape's path,
' moved by ShadowOffset, with a path gradient that fades from a fairly opaque shadow colour at the
' centre to clear at the edges. It draws selection decoration as a translucent white fill with a
' black outline. The constructor sets the palette defaults, with alpha correction, selection,
' shadows and the grid turned off.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing

Namespace Palettes

    Public Class PaletteRender
        Inherits Render

#Region " Declarations "

        Private mcolGradientColor As Color
        Private mGradientMode As LinearGradientMode = LinearGradientMode.ForwardDiagonal
        Private mrectGradient As Rectangle

#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New()
            Me.AlphaCorrection = False
            ' The shadow offset is applied in OnBeforeRenderShape, moving each shadow 8 right and
            ' 6 down.
            Me.ShadowOffset = New Point(8, 6)
            Me.ShowSelection = False
            Me.DrawShadows = False
            Me.DrawGrid = False
            Me.BackColor = Color.FromArgb(255, 150, 230, 190)
            Me.ShadowColor = Color.FromArgb(160, Color.Black)
            ' The gradient runs from this darker green to the lighter BackColor green set just
            ' above.
            mcolGradientColor = Color.FromArgb(255, 108, 180, 146)
        End Sub

#End Region

#Region " Public Properties "

        <DescriptionAttribute("The color used to combine with the background color when drawing the backgound gradient effect.")> _
        Public Overridable Property GradientColor() As Color
            Get
                Return mcolGradientColor
            End Get
            Set(ByVal Value As Color)
                mcolGradientColor = Value
            End Set
        End Property

        <DescriptionAttribute("The mode used when drawing the background gradient effect.")> _
        Public Overridable Property GradientMode() As LinearGradientMode
            Get
                Return mGradientMode
            End Get
            Set(ByVal Value As LinearGradientMode)
                mGradientMode = Value
            End Set
        End Property

        <DescriptionAttribute("The mode used when drawing the backgound gradient effect.")> _
        Public Overridable Property GradientRectangle() As Rectangle
            Get
                Return mrectGradient
            End Get
            Set(ByVal Value As Rectangle)
                mrectGradient = Value
            End Set
        End Property


#End Region

#Region " Event Methods "

        <DescriptionAttribute("Causes the PreRender event to be fired for this object.")> _
         Protected Overrides Sub OnPreRender(ByVal Graphics As System.Drawing.Graphics)
            If mrectGradient.IsEmpty Then Exit Sub
            ' A LinearGradientBrush cannot be made from a rectangle with no width or height, so
            ' such a rectangle draws nothing.
            If mrectGradient.Width = 0 OrElse mrectGradient.Height = 0 Then Exit Sub
            Dim objBrush As Brush = New LinearGradientBrush(mrectGradient, Me.BackColor, mcolGradientColor, mGradientMode)
            Graphics.FillRectangle(objBrush, mrectGradient)
        End Sub

        <DescriptionAttribute("Causes the BeforeRenderShape event to be fired for this object.")> _
        Protected Overrides Sub OnBeforeRenderShape(ByVal Graphics As Graphics, ByVal Shape As Shape)
            ' The copy is moved, not the shape's own path, so the shape itself still draws in
            ' place.
            Dim objPath As GraphicsPath = OffsetPath(Shape.GraphicsPath, ShadowOffset)
            ' A PathGradientBrush needs points, so a shape with an empty path gets no shadow.
            If objPath.PointCount <= 0 Then Exit Sub

            ' Winding fill mode fills overlapping parts of the outline as solid instead of leaving
            ' holes.
            objPath.FillMode = FillMode.Winding
            Dim objBrush As New PathGradientBrush(objPath)
            ' Alpha 150 at the centre replaces the colour's own alpha (160 by default), and alpha
            ' 0 at the edges gives the soft fade.
            objBrush.CenterColor = Color.FromArgb(150, Me.ShadowColor)
            objBrush.SurroundColors = New Color() {Color.FromArgb(0, Me.ShadowColor)}
            Graphics.FillPath(objBrush, objPath)
            objBrush.Dispose()

        End Sub

#End Region

#Region " Rendering - Drawing "

        Protected Overrides Sub DrawSelections(ByVal objGraphics As Graphics, ByVal RenderRectangle As Rectangle)
            ' With no Graphics, or with no decoration path (checked inside the With block),
            ' nothing is drawn.
            If objGraphics Is Nothing Then Exit Sub

            'Generate the graphics object, pen and fill brush
            Dim objFillBrush As New SolidBrush(Color.White)
            Dim objPen As New Pen(Color.Black)
            With objGraphics

                'Check the Graphics path exists
                If DecorationPath Is Nothing Then Exit Sub

                'Use smoothing and draw the path
                .SmoothingMode = SmoothingMode

                'Draw the fill
                objFillBrush.Color = Color.FromArgb(192, Color.White)
                ' White at alpha 192 lets the shapes show faintly through the selection area.
                .FillPath(objFillBrush, DecorationPath)

                'Draw the border
                objPen.Color = Color.Black
                ' The black outline is drawn after the fill, so it stays visible on top of it.
                .DrawPath(objPen, DecorationPath)

            End With
        End Sub

#End Region

    End Class

End Namespace
