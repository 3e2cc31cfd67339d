' Draws the flowchart's background columns as bands laid side by side, then lets the base renderer
' draw the child items over them. A running offset grows by each column's Size, so the order of
' the collection sets where each band lands. The orientation setting decides whether the bands are
' vertical strips placed left to right or horizontal strips placed top to bottom. While drawing,
' each visible annotation's position and box are written back into its internal location and
' rectangle.
Imports System.ComponentModel

Namespace FlowCharting

''' <exclude/>
Public Class FlowChartRender
    Inherits Render

    ''' <summary>
    ''' Must be assigned before rendering, since a For Each over Nothing throws; its order is the
    ''' order the bands appear in.
    ''' </summary>
    Friend Columns As Columns
	''' <summary>
	''' Defaults to Vertical: each strip runs the full layout height, and strips follow one another
	''' along X.
	''' </summary>
	Private objColumnOrientation As Layouts.Layout.OrientationEnum = Layouts.Layout.OrientationEnum.Vertical

    ''' <exclude/>
    <Description("Sets or returns whether flowchart columns are drawn vertically or horizontally.")> _
    Public Overridable Property ColumnOrientation() As Layouts.Layout.OrientationEnum
        Get
            Return objColumnOrientation
        End Get
        Set(ByVal Value As Layouts.Layout.OrientationEnum)
            objColumnOrientation = Value
        End Set
    End Property

    ''' <exclude/>
    <Description("Causes the RenderLines event to be fired for this object.")> _
    Protected Overrides Sub OnRenderLines(ByVal objGraphics As System.Drawing.Graphics)

        'Set the style
        Dim a As Integer
        ' One pen serves both column borders and annotation borders, so its color and dash style
        ' are set again at the start of every column.
        Dim objPen As New Pen(Color.Black)
        Dim objColumn As Column
        Dim objBrush As Brush
        Dim objRectangle As Rectangle
        Dim objTextRectangle As RectangleF
        Dim objLayoutRectangle As Rectangle

        'Check zoom direction
        If Zoom > 1 Then

            ' The layout rectangle sets the length of every band and border line; with Zoom 2, a
            ' 400 by 300 render area gives 800 by 600.
            objLayoutRectangle = New Rectangle(0, 0, RenderRectangle.Width * Zoom, RenderRectangle.Height * Zoom)

        Else

            ' A Zoom of zero cannot be used here, because dividing by it fails.
            objLayoutRectangle = New Rectangle(0, 0, RenderRectangle.Width / Zoom, RenderRectangle.Height / Zoom)

        End If

        'Step through each column in the collection and draw
        For Each objColumn In Columns

            With objColumn

                'Set the pen and brush
                objPen.Color = SetColorIntensity(.BorderColor, 1)
                objPen.DashStyle = .BorderStyle

                'Set the column rectangle

                If objColumnOrientation = Layouts.Layout.OrientationEnum.Vertical Then

                    ' The band covers X from a to a+Size; with sizes 100 then 150 the bands are
                    ' 0–100 and 100–250.
                    objRectangle = New Rectangle(a, 0, .Size, objLayoutRectangle.Height)

                Else

                    objRectangle = New Rectangle(0, a, objLayoutRectangle.Width, .Size)

                End If

                ' The gradient brush is sized to this band, so the gradient runs across this one
                ' column only.
                If .ShowGradient Then

                    objBrush = New Drawing2D.LinearGradientBrush(objRectangle, .BackColor, .GradientColor, .GradientMode)

                Else

                    objBrush = New SolidBrush(.BackColor)

                End If

                'Draw the rectangle, shadow and border, clean up.
                objGraphics.FillRectangle(objBrush, objRectangle)

                If .ShowBorder Then

                    'Draw the border
                    If objColumnOrientation = Layouts.Layout.OrientationEnum.Vertical Then

                        ' The border is a single line on the band's far edge at a+Size, not an
                        ' outline of the whole rectangle.
                        objGraphics.DrawLine(objPen, a + .Size, 0, a + .Size, objLayoutRectangle.Height)

                    Else

                        objGraphics.DrawLine(objPen, 0, a + .Size, objLayoutRectangle.Width, a + .Size)

                    End If
                End If

                'Draw the annotation text
                Dim objAnnotation As Annotation = objColumn.Annotation

                If objAnnotation.Visible AndAlso objAnnotation.Text <> "" Then

                    'Check if a text rectangle has been specified for the first time
                    'Annotation text is always drawn from the base top left

                    If objColumnOrientation = Layouts.Layout.OrientationEnum.Vertical Then

                        ' Annotation Location is relative to its column, so the running offset is
                        ' added along the stacking axis; a Location of (10,5) in the second of two
                        ' columns sized 100 and 150 becomes (110,5).
                        objAnnotation._InternalLocation = New PointF(objAnnotation.Location.X + a, objAnnotation.Location.Y)

                    Else

                        objAnnotation._InternalLocation = New PointF(objAnnotation.Location.X, objAnnotation.Location.Y + a)

                    End If

                    ' A zero width or height means no text box was set, so the box takes the
                    ' measured size of the text instead.
                    If objAnnotation.TextRectangle.Width = 0 OrElse objAnnotation.TextRectangle.Height = 0 Then

                        objAnnotation._InternalRectangle = New RectangleF(objAnnotation._InternalLocation, objGraphics.MeasureString(objAnnotation.Text, objAnnotation.Font))
                        ' The text rectangle sits at the origin because drawing takes place after
                        ' the graphics has been moved to the annotation's location.
                        objTextRectangle = New RectangleF(New PointF(0, 0), objAnnotation._InternalRectangle.Size)

                    Else

                        objAnnotation._InternalRectangle = New RectangleF(objAnnotation._InternalLocation, objAnnotation.TextRectangle.Size)
                        objTextRectangle = New RectangleF(0, 0, objAnnotation.TextRectangle.Width, objAnnotation.TextRectangle.Height)

                    End If

                    objRectangle = Rectangle.Round(objTextRectangle)

                    ' Translating first and then rotating turns the text about its own top-left
                    ' corner, not the page origin.
                    objGraphics.TranslateTransform(objAnnotation._InternalLocation.X, objAnnotation._InternalLocation.Y)
                    objGraphics.RotateTransform(objAnnotation.Rotation)

                    If objAnnotation.ShowBackcolor Then

                        'Setup a brush
                        objBrush = New SolidBrush(objAnnotation.BackColor)

                        'Draw the background
                        objGraphics.FillRectangle(objBrush, objRectangle)

                    End If

                    If objAnnotation.ShowBorder Then

                        'Draw the border
                        objPen.Width = 1
                        objPen.DashStyle = objAnnotation.BorderStyle
                        objPen.Color = Color.Black
                        objGraphics.DrawRectangle(objPen, objRectangle)

                    End If

                    'Setup a brush
                    objBrush = New SolidBrush(objAnnotation.ForeColor)

                    'Draw the text for the shape
                    'Set the text render options
                    objGraphics.TextRenderingHint = objAnnotation.TextRenderingHint
                    objGraphics.TextContrast = objAnnotation.TextRenderingContrast

                    ' Only a zero width selects the point overload, which draws the text unbounded
                    ' and without StringFormat; a set width lays the text out inside the box using
                    ' the annotation's format.
                    If objAnnotation.TextRectangle.Width = 0 Then

                        objGraphics.DrawString(objAnnotation.Text, objAnnotation.Font, objBrush, New PointF(0, 0))

                    Else

                        objGraphics.DrawString(objAnnotation.Text, objAnnotation.Font, objBrush, objTextRectangle, objAnnotation.StringFormat)

                    End If

                    ' The transforms are undone in reverse order so that later columns and the
                    ' base class draw in plain page coordinates.
                    objGraphics.RotateTransform(-objAnnotation.Rotation)
                    objGraphics.TranslateTransform(-objAnnotation._InternalLocation.X, -objAnnotation._InternalLocation.Y)

                End If

                ' Runs for every editable annotation, even a hidden or empty one, and only after
                ' the transforms have been restored.
                If objAnnotation.AllowEdit Then MeasureCharacters(objColumn.Annotation, objGraphics)

                ' Advancing by Size places the next band straight after this one, with no gap.
                a += objColumn.Size

            End With
        Next

        'Draw children
        MyBase.OnRenderLines(objGraphics)

    End Sub

End Class
End Namespace
