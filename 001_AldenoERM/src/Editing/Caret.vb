' Blinks a solid black caret on a window surface by alternately drawing a filled bitmap and
' painting a saved background bitmap back over the same spot. A System.Timers.Timer calls Blink on
' each tick, and Blink flips mblnErase so that drawing and restoring alternate. Callers set
' RenderHandle, RenderBitmap and DrawRectangle before enabling the caret; DrawRectangle rebuilds
' the caret bitmap to the rectangle's size. When the attached Annotation reports that it is no
' longer selected, the caret switches itself off.
Imports System.Array
Imports System.Drawing
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace Editing

    'Blinking text caret drawn onto a surface
    Public NotInheritable Class Caret

        ''' <summary>
        ''' Window handle that Blink wraps with Graphics.FromHwnd on every tick.
        ''' </summary>
        Private mhwnd As IntPtr
        Private mbmpRender As Bitmap
        Private mobjBlink As Timers.Timer
        ''' <summary>
        ''' True while the caret is on screen, which means the next Blink erases instead of drawing.
        ''' </summary>
        Private mblnErase As Boolean
        ''' <summary>
        ''' Nothing on a structure gives an all-zero rectangle, so until DrawRectangle is set there
        ''' is no caret bitmap and Blink draws nothing but still toggles.
        ''' </summary>
        Private mrctCaret As RectangleF = Nothing
        Private mbmpCaret As Bitmap
        Private mobjAnnotation As Annotation

        Public Sub New()
            MyBase.New()
            ' Interval is in milliseconds, so by default the caret changes state twice a second;
            ' Elapsed is raised on a thread pool thread, not the UI thread.
            Me.mobjBlink = New Timers.Timer(500)
            Me.mobjBlink.AutoReset = True

            AddHandler Me.mobjBlink.Elapsed, AddressOf Me.mobjBlink_Elapsed
        End Sub

        <Description("Sets the handle for the surface onto which the caret is rendered.")>
        Public WriteOnly Property RenderHandle() As IntPtr
            Set(ByVal Value As IntPtr)
                Me.mhwnd = Value
            End Set
        End Property

        <Description("Sets the bitmap which the caret uses for draw and restore operations.")>
        Public WriteOnly Property RenderBitmap() As Bitmap
            Set(ByVal Value As Bitmap)
                Me.mbmpRender = Value
            End Set
        End Property

        <Description("Gets or sets the current rectangle for drawing.")>
        Public Property DrawRectangle() As RectangleF
            Get
                Return Me.mrctCaret
            End Get
            Set(ByVal Value As RectangleF)
                Me.mrctCaret = Value
                ' Each new rectangle gets a fresh black bitmap of its own size.
                Me.BuildBitmap()
            End Set
        End Property

        <Description("Gets or sets whether the caret is active.")>
        Public Property Enabled() As Boolean
            Get
                Return Me.mobjBlink.Enabled
            End Get
            Set(ByVal Value As Boolean)

                ' Enabling calls Blink at once so the caret shows without waiting a full interval.
                If Value Then
                    Me.Blink()
                Else
                    ' Disabling erases a visible caret first and then clears the flag, so the next
                    ' enable starts by drawing.
                    If Me.mblnErase Then Me.Blink()
                    Me.mblnErase = False
                End If

                Me.mobjBlink.Enabled = Value

            End Set
        End Property

        <Description("Gets or sets the rate at which the caret blinks.")>
        Public Property BlinkRate() As Double
            Get
                Return Me.mobjBlink.Interval
            End Get
            Set(ByVal Value As Double)
                Me.mobjBlink.Interval = Value
            End Set

        End Property

        Public Property Annotation() As Annotation
            Get
                Return Me.mobjAnnotation
            End Get
            Set(ByVal Value As Annotation)

                Me.mobjAnnotation = Value
                ' Hooks the new annotation's SelectedChanged so that deselecting it turns the
                ' caret off through mobjAnnotation_SelectedChanged.
                AddHandler Value.SelectedChanged, AddressOf Me.mobjAnnotation_SelectedChanged

            End Set
        End Property

        Private Sub mobjAnnotation_SelectedChanged(ByVal sender As Object)

            If TypeOf sender Is Annotation Then
                If Not CType(sender, Annotation).Selected Then
                    Me.Enabled = False
                End If
            End If

        End Sub

        'The private object used to flicker the carat
        Private Sub mobjBlink_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

            Me.Blink()

        End Sub

        'Draws the text caret
        Private Sub Blink()

            Dim objGraphicsCaret As Graphics
            objGraphicsCaret = Graphics.FromHwnd(Me.mhwnd)

            ' The restore draws the whole RenderBitmap with its top-left corner at the caret's X
            ' and Y, so it relies on that bitmap holding the pixels that belong under the caret.
            If Me.mblnErase Then
                'If the text caret is currently visible then erase it
                If Not Me.mbmpRender Is Nothing Then objGraphicsCaret.DrawImage(Me.mbmpRender, Me.mrctCaret.X, Me.mrctCaret.Y)
            Else
                'If it is not visible then draw it
                If Not Me.mbmpCaret Is Nothing Then objGraphicsCaret.DrawImage(Me.mbmpCaret, Me.mrctCaret.X, Me.mrctCaret.Y)
            End If

            ' Flipping after every call keeps draw and erase strictly alternating, even when the
            ' bitmap for that step was missing.
            Me.mblnErase = Not (Me.mblnErase)

        End Sub

        'Builds the bitmap for the carat
        Private Sub BuildBitmap()

            Dim intX As Integer
            Dim intY As Integer
            Dim intWidth As Integer
            Dim intHeight As Integer

            intWidth = CInt(mrctCaret.Width)
            intHeight = CInt(mrctCaret.Height)
            ' CInt rounds the float size, so 2.4 by 15.6 gives 2 by 16; a zero or negative size is
            ' raised to 1 so the Bitmap constructor gets a valid size.
            If intWidth < 1 Then intWidth = 1
            If intHeight < 1 Then intHeight = 1

            Me.mbmpCaret = New Bitmap(intWidth, intHeight)

            'Draws the original image of the text caret
            For intX = 0 To Me.mbmpCaret.Width - 1
                For intY = 0 To Me.mbmpCaret.Height - 1
                    ' Every pixel is set black, so the caret is a solid block the size of
                    ' DrawRectangle.
                    Me.mbmpCaret.SetPixel(intX, intY, Color.Black)
                Next
            Next

        End Sub

    End Class

End Namespace
