' Shows a set of shapes as a fixed grid instead of letting the user move them. Each added shape is
' locked in place, given the palette's size limits and a small centred caption, and kept in a
' private list until it is removed. Arranging copies the shapes into a temporary Layout, which
' works out grid positions for the current width; those positions are then written back while
' model rendering is suspended. With AutoArrange on, a layout pass that changes the column count
' starts a timer, and its Elapsed handler runs the arrange. The gradient and shadow properties
' pass straight through to the PaletteRender and then re-render and redraw the model.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Timers

Namespace Palettes

    <LicenseProviderAttribute(GetType(LicenseProvider))> _
    Partial Public Class Palette
        Inherits Model


#Region " Declarations "

        Public Event Arranging()
        ''' <summary>
        ''' Setting SynchronizingObject to the control in the constructor makes Elapsed run on the
        ''' control's thread, so ArrangeElapsed can move shapes and refresh the control directly.
        ''' </summary>
        Private WithEvents mobjLayoutTimer As System.Timers.Timer
        Private mobjRender As Palettes.PaletteRender
        ''' <summary>
        ''' Filled by OnShapeAdded and emptied by OnShapeRemoved; this is the list that Sort
        ''' reorders.
        ''' </summary>
        Private mobjShapes As ArrayList
        Private mMinimumSize As System.Drawing.Size
        Private mMaximumSize As System.Drawing.Size
        Private mSpacing As System.Drawing.Size
        Private mPadding As System.Drawing.Size
        Private mblnAutoArrange As Boolean
        Private mArrangeSize As System.Drawing.Size
        ''' <summary>
        ''' Column count from the last auto-arrange check, so the timer only starts when the number
        ''' of columns actually changes.
        ''' </summary>
        Private mintHorizontal As Integer

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Creates the shape list, the palette renderer and the arrange timer before the designer
        ''' settings are applied, since those settings render through them.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            mobjShapes = New ArrayList
            mobjRender = New Palettes.PaletteRender
            Me.Render = mobjRender
            mobjLayoutTimer = New System.Timers.Timer
            mobjLayoutTimer.SynchronizingObject = Me

            InitializeComponent()
        End Sub

#End Region

#Region " Public Properties "

        <DescriptionAttribute("Determines whether items re automatically arranged when added to the palette.")> _
        Public Overridable Property AutoArrange() As Boolean
            Get
                Return mblnAutoArrange
            End Get
            Set(ByVal Value As Boolean)
                Me.mblnAutoArrange = Value
                ' Turning the option on arranges at once; turning it off leaves the shapes where
                ' they are.
                If Value Then Me.Arrange()
            End Set
        End Property

        <DescriptionAttribute("The color used to combine with the background color when drawing the backgound gradient effect.")> _
        Public Overridable Property GradientColor() As System.Drawing.Color
            Get
                Return mobjRender.GradientColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                mobjRender.GradientColor = Value
                ' The renderer is updated first, so the re-render picks up the new colour and the
                ' draw then shows the result.
                Me.RenderModel()
                Me.DrawModel()
            End Set
        End Property

        <DescriptionAttribute("The mode used when drawing the backgound gradient effect.")> _
        Public Overridable Property GradientMode() As System.Drawing.Drawing2D.LinearGradientMode
            Get
                Return mobjRender.GradientMode
            End Get
            Set(ByVal Value As System.Drawing.Drawing2D.LinearGradientMode)
                mobjRender.GradientMode = Value
                Me.RenderModel()
                Me.DrawModel()
            End Set
        End Property

        <DescriptionAttribute("The color used to draw shadows.")> _
        Public Overridable Property ShadowColor() As System.Drawing.Color
            Get
                Return mobjRender.ShadowColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                mobjRender.ShadowColor = Value
                Me.RenderModel()
                Me.DrawModel()
            End Set
        End Property

        <DescriptionAttribute("Determines the minimum width and height for the shape when added to the palette.")> _
        Public Overridable Property MinimumSize() As System.Drawing.Size
            Get
                Return mMinimumSize
            End Get
            Set(ByVal Value As System.Drawing.Size)
                ' Applied to a shape only in OnShapeAdded, so changing this later does not resize
                ' shapes already on the palette.
                mMinimumSize = Value
            End Set
        End Property

        <DescriptionAttribute("Determines the maximum width and height for the shape when added to the palette.")> _
        Public Overridable Property MaximumSize() As System.Drawing.Size
            Get
                Return mMaximumSize
            End Get
            Set(ByVal Value As System.Drawing.Size)
                mMaximumSize = Value
            End Set
        End Property

        Public Overridable Property Spacing() As System.Drawing.Size
            Get
                Return mSpacing
            End Get
            Set(ByVal Value As System.Drawing.Size)
                ' Arranges only on a real change, so setting the same size again does not cause a
                ' relayout.
                If Not Value.Equals(Me.mSpacing) Then
                    mSpacing = Value
                    Me.Arrange()
                End If
            End Set
        End Property

        Public Overridable Property Padding() As System.Drawing.Size
            Get
                Return mPadding
            End Get
            Set(ByVal Value As System.Drawing.Size)
                If Not mPadding.Equals(Value) Then
                    Me.mPadding = Value
                    Me.Arrange()
                End If
            End Set
        End Property
#End Region


#Region " Palette public methods "

        <DescriptionAttribute("Sorts the palette items using the comparer provided.")> _
        Public Overridable Sub Sort(ByVal Comparer As IComparer)
            ' Sorts the private list in place with the given comparer.
            mobjShapes.Sort(Comparer)
        End Sub

        <DescriptionAttribute("Arranges the palette items using the internal padding and spacing values.")> _
        Public Overridable Sub Arrange()
            ' All arrange overloads end in the private four-integer Arrange; this one uses the
            ' stored spacing and padding.
            Arrange(mSpacing.Width, mSpacing.Height, mPadding.Width, mPadding.Height)
        End Sub

        <DescriptionAttribute("Arranges the palette items using the parameters provided.")> _
        Public Overridable Sub Arrange(ByVal Spacing As Size)
            ' For example, Arrange(New Size(60, 50)) spaces items 60 by 50 and keeps the stored
            ' padding.
            Arrange(Spacing.Width, Spacing.Height, mPadding.Width, mPadding.Height)
        End Sub

        <DescriptionAttribute("Arranges the palette items using the parameters provided.")> _
        Public Overridable Sub Arrange(ByVal Spacing As Size, ByVal Padding As Size)
            Arrange(Spacing.Width, Spacing.Height, Padding.Width, Padding.Height)
        End Sub

#End Region

#Region " Palette protected methods "

        <DescriptionAttribute("Raises the arranging event.")> _
        Protected Overridable Sub OnArranging()
            RaiseEvent Arranging()
        End Sub


#End Region

#Region " Event Methods "

        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            ' Resize can happen before the constructor has created the renderer, so nothing is
            ' rendered until it exists.
            If Not Me.mobjRender Is Nothing Then
                Me.UpdateGradientRectangle()

                'Render and redraw the model
                Me.RenderModel()
                Me.DrawModel()
            End If

            MyBase.OnResize(e)

        End Sub

        Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
            If Not Me.mobjRender Is Nothing Then
                Me.UpdateGradientRectangle()

                'Render and redraw the model
                Me.RenderModel()
                Me.DrawModel()
            End If

            MyBase.OnLayout(levent)

            ' The column check runs after the base layout, so it sees the width that layout has
            ' just set.
            Me.CheckAutoArrange()
        End Sub

        <DescriptionAttribute("Raises the shapes ShapeAdd event")> _
        Protected Overrides Sub OnShapeAdded(ByVal sender As Object)
            Dim objShape As Shape = CType(sender, Aldeno.ERM.Shape)

            With objShape
                .MinimumSize = mMinimumSize
                .MaximumSize = mMaximumSize
                ' After the limits are set, the current size is assigned back through the Size
                ' setter.
                .Size = .Size
                .AllowMove = False
                .AllowScale = False
                .ShowSelected = False
                .Clip = False
            End With

            Dim objAnnotation As Annotation
            ' If the lookup throws, objAnnotation stays Nothing and the caption formatting below
            ' is skipped.
            Try
                objAnnotation = objShape.Annotations("Text")
            Catch
            End Try

            If Not objAnnotation Is Nothing Then
                With objAnnotation
                    ' The caption box is 54 wide starting at x -17, so it covers -17 to 37, and 25
                    ' tall from y 25 to 50.
                    .TextRectangle = New RectangleF(-17, 25, 54, 25)
                    .StringFormat.Alignment = StringAlignment.Center
                    .ShowBorder = False
                    ' Builds a fixed 7-point font in the palette's font family, so captions do not
                    ' grow with the control font.
                    .Font = New Font(Me.Font.FontFamily, 7, FontStyle.Regular, GraphicsUnit.Point)
                End With
            End If

            ' A shape is tracked only after its settings have been applied.
            mobjShapes.Add(objShape)

        End Sub

        <DescriptionAttribute("Raises the shapes ShapeRemoved event")> _
        Protected Overrides Sub OnShapeRemoved(ByVal sender As Object)
            Dim objShape As Shape = CType(sender, Aldeno.ERM.Shape)

            ' ArrayList.Remove does nothing if the shape is not in the list.
            mobjShapes.Remove(objShape)
        End Sub

        <DescriptionAttribute("Raises the shape SelectedChanged event")> _
        Protected Overrides Sub OnShapeSelectedChanged(ByVal sender As Object)
            Dim objShape As Shape = CType(sender, Aldeno.ERM.Shape)
            ' Palette shapes have ShowSelected turned off, so the caption border is used as the
            ' selection mark instead; this needs a "Text" annotation on the shape.
            objShape.Annotations("Text").ShowBorder = objShape.Selected
        End Sub

        <DescriptionAttribute("Raises the shape Enter event")> _
        Protected Overrides Sub OnShapeEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' SizeAll is shown while over a shape; OnShapeLeave puts back the arrow.
            Me.Cursor = Cursors.SizeAll
            MyBase.OnShapeEnter(sender, e)
        End Sub

        <DescriptionAttribute("Raises the shape Exit event")> _
        Protected Overrides Sub OnShapeLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Me.Cursor = Cursors.Arrow
            MyBase.OnShapeLeave(sender, e)
        End Sub

#End Region

#Region " Private Methods "

        Private Sub CheckAutoArrange()

            'Check that the autoarrange feature is enabled
            If Not mblnAutoArrange Then Exit Sub

            'Check if the horizontal column count has been reduced
            Dim intHorizontal As Integer = (Me.Width - Me.mPadding.Width) \ Me.mSpacing.Width
            ' Columns are (Width - Padding.Width) \ Spacing.Width, for example (200 - 20) \ 60 =
            ' 3. Spacing.Width must not be zero, because integer division by zero throws.
            If intHorizontal = Me.mintHorizontal Then Exit Sub
            Me.mintHorizontal = intHorizontal

            'Arrange the shapes
            mobjLayoutTimer.Enabled = True
            ' Arranging is raised when the timer starts, before the shapes move, because the
            ' arrange itself happens later in ArrangeElapsed.
            Me.OnArranging()
        End Sub


        ''' <summary>
        ''' Lays the shapes out in a temporary Layout at the current width, then copies each node
        ''' location to the shape that node was made from. The grid follows the shape keys in
        ''' sorted order.
        ''' </summary>
        Private Sub Arrange(ByVal SpacingWidth As Integer, ByVal SpacingHeight As Integer, ByVal PaddingWidth As Integer, ByVal PaddingHeight As Integer)

            'Generate a temporary model and copy the palette shapes into it
            Dim objLayout As New Layouts.Layout
            Me.mArrangeSize = Me.Size

            'Suspend rendering of the model
            Me.SuspendModel()

            'Add copies of all the shapes to the layout
            objLayout.NodesFromShapes(Me.Shapes)

            'Arrange the model
            Call objLayout.Arrange(Me.Width, SpacingWidth, SpacingHeight, PaddingWidth, PaddingHeight)

            'Copy the shape locations to the palette shapes
            Dim objEntry As DictionaryEntry
            Dim objNode As ERM.Layouts.Node
            Dim objShape As Shape
            Dim intIndex As Integer
            For Each objEntry In objLayout.Nodes
                objNode = CType(objEntry.Value, ERM.Layouts.Node)
                objShape = objNode.Shape
                ' Node locations are PointF and are rounded to whole pixels, for example (12.6,
                ' 7.4) becomes (13, 7).
                objShape.Location = System.Drawing.Point.Round(objNode.Location)
                intIndex += 1
            Next

            ' Rendering resumes only after every shape has moved, and Refresh then repaints the
            ' new layout once.
            Me.ResumeModel()
            Me.Refresh()

        End Sub

        Private Sub UpdateGradientRectangle()
            If Me.AutoScroll Then
                ' With scrolling on, the gradient covers the whole scrollable area, so it
                ' continues when the palette is scrolled; an empty AutoScrollMinSize gives an
                ' empty rectangle, and no gradient is drawn.
                Me.mobjRender.GradientRectangle = New Rectangle(New Point(0, 0), MyBase.AutoScrollMinSize)
            Else
                Me.mobjRender.GradientRectangle = New Rectangle(0, 0, Me.Width, Me.Height)
            End If
        End Sub

#End Region

#Region " Timer Methods "

        Private Sub ArrangeElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mobjLayoutTimer.Elapsed
            ' The timer is turned off before arranging, so each column change leads to only one
            ' arrange.
            Me.mobjLayoutTimer.Enabled = False
            Me.Arrange()
        End Sub

#End Region

    End Class

End Namespace
