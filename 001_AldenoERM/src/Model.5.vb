Imports System.Drawing.Drawing2D

Imports Aldeno.ERM.Editing

Partial Public Class Model
    Inherits System.Windows.Forms.UserControl

#Region " Public Declarations "

    ''' <summary>
    ''' The groups used by the model.
    ''' </summary>
    Private mGrouping As New Grouping

    ''' <summary>
    ''' The items found under the pointer when the mouse button was pressed.
    ''' </summary>
    Private mdownitem As Shape
    Private mdownline As Line
    Private mobjAnnotationEdit As Annotation
    Private mobjImageEdit As Image
    ''' <summary>
    ''' hh is the pivot of the pressed line. It is Nothing when the press landed on a shape.
    ''' </summary>
    Private mobjSelectedPivot As Pivot

    ''' <summary>
    ''' The annotation being edited.
    ''' </summary>
    Private mobjTextEdit As Annotation

    ''' <summary>
    ''' The items found under the pointer during the last mouse move.
    ''' </summary>
    Private mobjCurrentShape As Shape
    Private ffe3c5ab861b6d1e As Line
    Private he As Annotation
    Private a72cfe930e213208 As Pivot
    Private hf As Image

    ''' <summary>
    ''' The list of shapes checked against the pointer location.
    ''' </summary>
    Private c90fed8eeb0769ef As RenderList

    ''' <summary>
    ''' The list of lines near the current pointer location.
    ''' </summary>
    Private a36f28c0096af636 As RenderList

    ''' <summary>
    ''' The total list of selected shapes and lines at the moment.
    ''' </summary>
    Private hl As RenderList

    ''' <summary>
    ''' The handle type being used by the pointer.
    ''' </summary>
    Private hm As Shape.HandleType

    ''' <summary>
    ''' Holds the link to the caret object.
    ''' </summary>
    Private be0905729e73ee83 As Caret

    ''' <summary>
    ''' Determines if dragging takes place on a grid.
    ''' </summary>
    Private mAlignGrid As Boolean

    ''' <summary>
    ''' The client rectangle of the window at the start of the drag.
    ''' </summary>
    Private mrctModelRect As Rectangle

    ''' <summary>
    ''' The cached working rectangle.
    ''' </summary>
    Private hr As Rectangle

    ''' <summary>
    ''' Holds the scale factors and offsets worked out by SetScale and applied in OffsetList.
    ''' </summary>
    Private hs As ScaleAction

    ''' <summary>
    ''' Set True for the span of each batch update that suspends rendering, and reset afterwards.
    ''' </summary>
    Private ht As Boolean


#End Region

#Region " Private Procedures "


#Region " Model Public "

    Protected Friend Sub CreateLineRenderList(ByVal objRect As Rectangle)

        'Create the line render list with the possible lines near the pointer. Ensure that lines connected to selected shapes are included.

        Dim enmLines As IDictionaryEnumerator
        Dim dteLines As DictionaryEntry
        Dim objLine As Line
        Dim objCliprect As Rectangle

        objCliprect = WorkingRectangle(objRect)

        a36f28c0096af636 = New RenderList(RenderList.RenderListType.Lines)

        'Build a select list
        enmLines = mobjLines.GetEnumerator
        Do While enmLines.MoveNext
            dteLines = CType(enmLines.Current, DictionaryEntry)
            objLine = CType(dteLines.Value, Line)
            If objLine.Visible Then
                Dim objBounds As Rectangle = objLine.Rectangle
                If objBounds.IntersectsWith(objCliprect) Then
                    a36f28c0096af636.AddLine(objLine)
                ElseIf Not objLine.FirstPivot.Shape Is Nothing AndAlso objLine.FirstPivot.Shape.Selected Then
                    'Ensure that selected connected lines are in the list
                    a36f28c0096af636.AddLine(objLine)
                ElseIf Not objLine.LastPivot Is Nothing AndAlso Not objLine.LastPivot.Shape Is Nothing AndAlso objLine.LastPivot.Shape.Selected Then
                    'Ensure that selected connected lines are in the list
                    a36f28c0096af636.AddLine(objLine)
                End If
            End If
        Loop

        mrenSourceRender.LineRenderList = a36f28c0096af636

    End Sub

#End Region

#Region " Shape Selection "

    Private Function RectanglePointer(ByVal objShape As Shape, ByVal objRect As Rectangle) As Boolean

        'Determine if the rectangle pointer intersects the shape
        Dim objCliprect As Rectangle

        objCliprect = WorkingRectangle(objRect)

        Return objShape.Rectangle.IntersectsWith(objCliprect)

    End Function

    Private Sub ClearShapeSelection(ByVal bolSelect As Boolean, Optional ByRef objExclude As Shape = Nothing)

        'Clears the selected property of the shapes.
        Dim enmShapes As IDictionaryEnumerator
        Dim dteShape As DictionaryEntry
        Dim objShape As Shape

        ' Rendering is suspended so each Selected change does not redraw. One RenderModel follows
        ' the batch.
        mrenSourceRender.SuspendRender()

        ht = True

        'Loop and create a select list
        enmShapes = mobjShapes.GetEnumerator
        Do While enmShapes.MoveNext
            dteShape = CType(enmShapes.Current, DictionaryEntry)
            objShape = CType(dteShape.Value, Shape)

            ' Annotations are deselected on every shape, the excluded one included.
            ClearAnnotationSelection(objShape, False)

            ' Only shapes whose state differs are changed, and objExclude keeps whatever state it
            ' had.
            If Not objShape.Selected = bolSelect And Not objShape Is objExclude Then
                objShape.Selected = bolSelect
            End If

        Loop

        mrenSourceRender.ResumeRender()
        ht = False

        mrenSourceRender.RenderModel()

        'Cache visible rectangle
        d608439917c47866(hr)

    End Sub

    Private Sub ClearLineSelection(ByVal bolSelect As Boolean, Optional ByRef objExclude As Line = Nothing)

        'Clears the selected property of the lines.
        Dim enmLines As IDictionaryEnumerator
        Dim dteLine As DictionaryEntry
        Dim objLine As Line

        mrenSourceRender.SuspendRender()

        ht = True

        'Loop and create a select list
        enmLines = mobjLines.GetEnumerator

        Do While enmLines.MoveNext
            dteLine = CType(enmLines.Current, DictionaryEntry)
            objLine = CType(dteLine.Value, Line)
            If Not objLine.Selected = bolSelect And Not objLine Is objExclude Then
                objLine.Selected = bolSelect
                ' Each changed line is invalidated on its own.
                objLine.Invalidate()
            End If
        Loop

        mrenSourceRender.ResumeRender()
        ht = False

        mrenSourceRender.RenderModel()

        'Cache visible rectangle
        d608439917c47866(hr)

    End Sub

#End Region

#Region " Render Lists "

    Private Sub CreateShapeSelectList()

        'Create the selected shape list
        Dim enmShapes As IDictionaryEnumerator
        Dim dteShape As DictionaryEntry
        Dim objShape As Shape

        ' hl is shared by shape and line selections, so whichever list was built last replaces the
        ' other.
        hl = New RenderList(RenderList.RenderListType.Shapes)

        'Loop and create a select list
        enmShapes = mobjShapes.GetEnumerator
        Do While enmShapes.MoveNext
            dteShape = CType(enmShapes.Current, DictionaryEntry)
            objShape = CType(dteShape.Value, Shape)
            If objShape.Selected Then
                'Selected shapes are inserted at the back of the selection list
                hl.AddShape(objShape)
            End If
        Loop

    End Sub

    Private Sub CreateLineSelectList()

        'Create a list of the selected lines
        Dim enmLines As IDictionaryEnumerator
        Dim dteLine As DictionaryEntry
        Dim objLine As Line

        hl = New RenderList(RenderList.RenderListType.Lines)

        'Build a select list
        enmLines = mobjLines.GetEnumerator
        Do While enmLines.MoveNext
            dteLine = CType(enmLines.Current, DictionaryEntry)
            objLine = CType(dteLine.Value, Line)
            If objLine.Selected Then
                hl.AddLine(objLine)
            End If

        Loop

    End Sub

    Private Function GetSelectedShapes() As Shapes

        'Create the selected shape list
        Dim enmShapes As IDictionaryEnumerator
        Dim dteShape As DictionaryEntry
        Dim objShape As Shape
        Dim dctShapes As New Shapes

        'Loop and create a select list
        enmShapes = mobjShapes.GetEnumerator
        Do While enmShapes.MoveNext
            dteShape = CType(enmShapes.Current, DictionaryEntry)
            objShape = CType(dteShape.Value, Shape)
            If objShape.Selected Then
                dctShapes.Add(objShape.Key, objShape)
            End If
        Loop

        dctShapes.Sorted = False

        Return dctShapes

    End Function

    Private Function GetSelectedLines() As Lines

        'Create a list of the selected lines
        Dim enmLines As IDictionaryEnumerator
        Dim dteLine As DictionaryEntry
        Dim objLine As Line
        Dim dctLines As New Lines

        'Build a select list
        enmLines = mobjLines.GetEnumerator
        Do While enmLines.MoveNext
            dteLine = CType(enmLines.Current, DictionaryEntry)
            objLine = CType(dteLine.Value, Line)
            If objLine.Selected Then
                dctLines.Add(objLine.Key, objLine)
            End If
        Loop

        dctLines.Sorted = False

        Return dctLines

    End Function


#End Region

#Region " Mouse Pointer "

    Private Sub ModelMouseDown(ByVal e As MouseEventArgs)

        'Allow the user to select a shape or line from the model.
        Dim objShape As Shape
        Dim objLine As Line
        Dim objLocation As Point
        Dim objPivot As Pivot
        Dim objAnnotation As Annotation
        Dim objImage As Image

        objLocation = jt(e.X, e.Y)

        objShape = ShapeFromLocation(objLocation, False)
        objLine = LineFromLocation(objLocation)

        ' A pivot is looked for only on a line that is already selected. Pressing a pivot drops
        ' the shape hit, so the press goes to the line.
        If Not objLine Is Nothing AndAlso objLine.Selected Then
            'Check to see if the pivot was clicked
            objPivot = objLine.PivotFromLocation(objLocation)
            If Not objPivot Is Nothing Then objShape = Nothing
        End If

        ' objPivot is set only when objShape was cleared above, so this branch runs whenever no
        ' shape is taken.
        If objShape Is Nothing Or Not objPivot Is Nothing Then
            ClearShapeSelection(False)
            ' Pivot annotations of lines are searched only when neither a shape nor a line was
            ' hit.
            If objLine Is Nothing Then objAnnotation = AnnotationFromLocation(objLocation)
        Else
            'Shape found. Get annotations and images.
            ClearAnnotationSelection(objShape, False)
            objAnnotation = AnnotationFromLocation(objShape, objLocation)
            If objAnnotation Is Nothing Then objImage = ImageFromLocation(objShape, objLocation)

            ' The modifier test needs exactly Ctrl, so Ctrl+Shift does not count. Pressing an
            ' already selected shape keeps the rest of the selection, so a multiple selection can
            ' be dragged together.
            If Not Control.ModifierKeys = Keys.Control And Not objShape.Selected Then
                ClearShapeSelection(False, objShape)
            End If

            'Raise the mouse down event
            OnShapeMouseDown(objShape, e)

            ' OnShapeMouseDown runs before the selection changes, so handlers see the shape's
            ' state from before the press. The group is raised first and the pressed shape brought
            ' to front last, which leaves it above its group.
            If Not objShape.Selected Then
                'Select if not 
                RaiseGroup(objShape, True)
                objShape.Selected = True
                mobjShapes.BringToFront(objShape)
            End If

        End If

        ' A shape hit always clears the line selection, so a single press never selects both
        ' shapes and lines.
        If objLine Is Nothing Or Not objShape Is Nothing Then
            ClearLineSelection(False)
        Else
            'Line found. Check for control
            If Not Control.ModifierKeys = Keys.Control And Not objLine.Selected Then
                ClearLineSelection(False, objLine)
            End If

            ' Unlike a shape, a pressed line is set selected even when it already was.
            objLine.Selected = True
            OnLineMouseDown(objLine, e)

            'Check to see if the pivot was clicked
            objPivot = objLine.PivotFromLocation(objLocation)
            ' The pivot is looked up again because the line is now selected. Before this press, an
            ' unselected line yielded no pivot.
            If Not objPivot Is Nothing Then OnPivotMouseDown(objPivot, e)

        End If

        If Not objAnnotation Is Nothing Then OnAnnotationMouseDown(objAnnotation, e)
        If Not objImage Is Nothing Then OnImageMouseDown(objImage, e)

        If Not objAnnotation Is Nothing Then
            If objAnnotation.AllowEdit Then
                mobjTextEdit = objAnnotation
                Me.StartAnnotationEdit(objLocation)
            End If
        End If

        'Save off the pointers made during the down operation
        If Not mobjAnnotationEdit Is Nothing And mdownitem Is Nothing Then
            ' The previously pressed annotation is deselected when the last press hit no shape and
            ' this press is on a different annotation or on none.
            If Not mobjAnnotationEdit Is objAnnotation Then
                mobjAnnotationEdit.Selected = False
            End If
        End If

        ' These values feed the drag that follows. OffsetList reads a28e7b29a63127a2.
        mdownitem = objShape
        mdownline = objLine
        mobjAnnotationEdit = objAnnotation
        mobjSelectedPivot = objPivot
        mobjImageEdit = objImage

    End Sub

    Private Sub ModelMouseMove(ByVal e As MouseEventArgs)

        'Allow the user to select a shape or line from the model.
        Dim objShape As Shape
        Dim objLine As Line
        Dim objLocation As Point
        Dim objPivot As Pivot
        Dim objAnnotation As Annotation
        Dim objImage As Image

        objLocation = jt(e.X, e.Y)

        objShape = ShapeFromLocation(objLocation, False)
        objLine = LineFromLocation(objLocation)

        If Not objLine Is Nothing AndAlso objLine.Selected Then
            'Check to see if the pivot was clicked
            objPivot = objLine.PivotFromLocation(objLocation)
        End If

        ' Enter and leave events fire on a change from the values kept from the previous move, so
        ' each fires once per crossing.
        If objShape Is Nothing Then
            If Not mobjCurrentShape Is Nothing Then
                'Raise the leave event
                kb()
                OnShapeLeave(mobjCurrentShape, e)
            End If

            If objLine Is Nothing Then objAnnotation = AnnotationFromLocation(objLocation)
        Else

            If Not objShape Is mobjCurrentShape Then
                OnShapeEnter(objShape, e)
                ka(objShape)
            End If

            objAnnotation = AnnotationFromLocation(objShape, objLocation)
            If objAnnotation Is Nothing Then objImage = ImageFromLocation(objShape, objLocation)

        End If

        If objLine Is Nothing Then

            If Not ffe3c5ab861b6d1e Is Nothing Then
                kb()
                OnLineLeave(ffe3c5ab861b6d1e, e)
            End If

            If Not a72cfe930e213208 Is Nothing Then
                kb()
                OnPivotLeave(a72cfe930e213208, e)
            End If

        Else

            If Not objLine Is ffe3c5ab861b6d1e Then
                OnLineEnter(objLine, e)
                ka(objLine)
            End If

            If objPivot Is Nothing Then
                If Not a72cfe930e213208 Is Nothing Then
                    OnPivotLeave(a72cfe930e213208, e)
                End If
            ElseIf Not objPivot Is a72cfe930e213208 Then
                OnPivotEnter(objPivot, e)
                ka(objPivot)
            End If

        End If

        If objAnnotation Is Nothing Then
            If Not he Is Nothing Then
                OnAnnotationLeave(he, e)
            End If
        ElseIf Not he Is objAnnotation Then
            If Not he Is Nothing Then OnAnnotationLeave(he, e)
            If Not objShape Is Nothing Then OnAnnotationEnter(objAnnotation, e)
        End If

        If objImage Is Nothing Then
            If Not hf Is Nothing Then
                OnImageLeave(hf, e)
            End If
        ElseIf Not hf Is objImage Then
            If Not hf Is Nothing Then OnImageLeave(hf, e)
            If Not objShape Is Nothing Then OnImageEnter(objImage, e)
        End If

        ' These are kept for the next move's comparison and for SetPointer, which reads he.
        mobjCurrentShape = objShape
        ffe3c5ab861b6d1e = objLine
        he = objAnnotation
        a72cfe930e213208 = objPivot
        hf = objImage

    End Sub

    Private Function ShapeFromLocation(ByVal objLocation As Point, ByVal bolAll As Boolean) As Shape

        'Go through the shape render list and see if the point is in any of them.
        Dim objShape As Shape

        Dim objReturn As Shape

        For Each objShape In c90fed8eeb0769ef

            ' A shape whose path test throws is skipped, and the search goes on with the next
            ' shape.
            Try
                'Check if the shape is selected. Selected shapes overrule z order.
                If objShape.Selected AndAlso objShape.SelectionPath.IsVisible(objLocation) Then
                    ' The lowest RenderOrder wins across every test in this loop, whether the
                    ' match came from the selection path or from the body.
                    If objReturn Is Nothing OrElse objShape.Zorder < objReturn.Zorder Then
                        objReturn = objShape
                    End If
                End If

                ' With bolAll set, only selected shapes are tested against their outline or body.
                ' Without it, every shape is tested.
                If Not bolAll OrElse bolAll = True And objShape.Selected = True Then
                    If objShape.Transparent Then
                        ' Transparent shapes are hit only near their outline, never inside. The
                        ' test pen is BorderWidth + 2 wide, so a border of 1 gives a 3-pixel band
                        ' centred on the path.
                        If objShape.GraphicsPath.IsOutlineVisible(objLocation, New Pen(Color.Black, objShape.BorderWidth + 2)) Then
                            'Check the z order and get the best match
                            If objReturn Is Nothing OrElse objShape.Zorder < objReturn.Zorder Then
                                objReturn = objShape
                            End If
                        End If
                    ElseIf objShape.GraphicsPath.IsVisible(objLocation) Then
                        'Check the z order and get the best match. Earlier shapes will overrule later ones.
                        If objReturn Is Nothing OrElse objShape.Zorder < objReturn.Zorder Then
                            objReturn = objShape
                        End If
                    End If
                End If
            Catch
            End Try

        Next

        Return objReturn

    End Function

    Private Function LineFromLocation(ByVal objLocation As Point) As Line

        'Go through the line render list and see if the point is on any of them.
        Dim objLine As Line
        Dim objReturn As Line
        Dim penTemp As New Pen(Color.Black)

        Try

            For Each objLine In a36f28c0096af636

                'Check if the line is selected. Selected lines are returned first.
                If objLine.Selected Then
                    ' A selected line under the pointer is returned at once, ahead of any
                    ' unselected line earlier in the list.
                    Dim rgnLine As New Region(objLine.SelectionPath)
                    If rgnLine.IsVisible(objLocation) Then
                        Return objLine
                    End If
                End If

                Dim objBounds As Rectangle = objLine.Rectangle

                ' A horizontal or vertical line has a zero-height or zero-width bounding box, and
                ' Rectangle.Contains is never true for such a box, so it is widened by 3 on each
                ' side. Example: a line at y = 50 from x = 10 to 90 gives bounds x 7..93 and y
                ' 47..53.
                If objBounds.Height = 0 OrElse objBounds.Width = 0 Then objBounds.Inflate(3, 3)

                If objBounds.Contains(objLocation) Then
                    'Find the outline
                    penTemp.Width = objLine.Width

                    'Ensure a minimum value for pen width
                    If penTemp.Width < 3 Then penTemp.Width = 3

                    ' Lines thinner than 3 are still tested with a 3-wide pen.
                    If objLine.GraphicsPath.IsOutlineVisible(objLocation, penTemp) Then
                        Return objLine
                    End If

                End If

            Next

        Catch
        End Try

        ' objReturn is never assigned, so reaching here means no line was hit or a test threw, and
        ' the result is Nothing.
        Return objReturn

    End Function

    Private Function AnnotationFromLocation(ByVal objLocation As Point) As Annotation

        'Go through the pivots of the lines and see if the point is in any of their annotations.

        Dim objLine As Line
        Dim objPivot As Pivot

        For Each objLine In a36f28c0096af636

            For Each objPivot In objLine.Pivots

                If Not objPivot.Annotation Is Nothing AndAlso objPivot.Annotation._InternalRectangle.Contains(objLocation.X, objLocation.Y) Then
                    Return objPivot.Annotation
                End If

            Next
        Next

        Return Nothing

    End Function

    Private Sub SetPointer(ByVal objShape As Shape, ByVal intX As Integer, ByVal intY As Integer)

        'Set the cursor for the shape type.   
        Dim henCurrent As Shape.HandleType

        ' An editable annotation under the pointer overrides every other cursor and leaves hm
        ' untouched.
        If Not he Is Nothing AndAlso he.AllowEdit Then
            Me.Cursor = Cursors.IBeam
        Else
            henCurrent = Shape.HandleType.None

            If objShape Is Nothing Then
                Me.Cursor = Cursors.Default
            Else
                henCurrent = objShape.GetHandle(intX, intY, New Size(6, 6))

                ' Resize cursors appear only for a selected, scalable shape. Otherwise the body
                ' shows SizeAll and a handle leaves the cursor as it was.
                If objShape.Selected And objShape.AllowScale Then

                    'Set the cursor for the current operations
                    Select Case henCurrent
                        Case Shape.HandleType.None
                            Me.Cursor = Cursors.SizeAll

                        Case Shape.HandleType.TopLeft, Shape.HandleType.BottomRight
                            Me.Cursor = Cursors.SizeNWSE

                        Case Shape.HandleType.Top, Shape.HandleType.Bottom
                            Me.Cursor = Cursors.SizeNS

                        Case Shape.HandleType.TopRight, Shape.HandleType.BottomLeft
                            Me.Cursor = Cursors.SizeNESW

                        Case Shape.HandleType.Left, Shape.HandleType.Right
                            Me.Cursor = Cursors.SizeWE

                    End Select

                ElseIf henCurrent = Shape.HandleType.None Then
                    Me.Cursor = Cursors.SizeAll
                End If

                ' A shape that cannot move shows the default cursor over its body, while resize
                ' cursors still show on its handles.
                If Not objShape.AllowMove And henCurrent = Shape.HandleType.None Then
                    Me.Cursor = Cursors.Default
                End If

            End If

            ' The event receives the old handle type, because hm is updated after it. Moving over
            ' empty canvas resets hm to None and passes objShape as Nothing.
            If hm <> henCurrent Then
                OnShapeHandleChanged(objShape, hm)
                hm = henCurrent
            End If
        End If

    End Sub

    Private Sub SetPointer(ByVal objLine As Line, ByVal objLocation As Point)

        'Set the cursor for the shape type.
        If objLine Is Nothing Then
            Me.Cursor = Cursors.Default
        Else

            If objLine.Selected Then

                Dim rgnLine As New Region(objLine.SelectionPath)

                ' The selection path of a selected line shows a diagonal resize cursor. Elsewhere
                ' on the line the cursor is SizeAll.
                If rgnLine.IsVisible(objLocation) Then
                    Me.Cursor = Cursors.SizeNESW
                Else
                    Me.Cursor = Cursors.SizeAll
                End If

            Else

                Me.Cursor = Cursors.SizeAll

            End If
        End If

    End Sub


#End Region

#Region " Annotations "

    Private Function AnnotationFromLocation(ByVal objShape As Shape, ByVal objLocation As Point) As Annotation

        'Get the annotation of the shape at the specified location
        Dim enmAnnotations As IDictionaryEnumerator
        Dim dteAnnotation As DictionaryEntry
        Dim objAnnotation As Annotation

        If Not objShape Is Nothing Then
            enmAnnotations = objShape.Annotations.GetEnumerator
            Do While enmAnnotations.MoveNext
                dteAnnotation = CType(enmAnnotations.Current, DictionaryEntry)
                objAnnotation = CType(dteAnnotation.Value, Annotation)
                ' The first annotation in enumeration order whose rectangle holds the point wins.
                If objAnnotation._InternalRectangle.Contains(objLocation.X, objLocation.Y) Then
                    Return objAnnotation
                End If
            Loop
        End If

        Return Nothing

    End Function

    Private Sub ClearAnnotationSelection(ByVal objShape As Shape, ByVal bolSelect As Boolean)

        'Clears the selected property of the shape annotations.
        Dim enmAnnotations As IDictionaryEnumerator
        Dim dteAnnotation As DictionaryEntry

        ' objShape must not be Nothing.
        enmAnnotations = objShape.Annotations.GetEnumerator
        Do While enmAnnotations.MoveNext
            dteAnnotation = CType(enmAnnotations.Current, DictionaryEntry)
            CType(dteAnnotation.Value, Annotation).Selected = bolSelect
        Loop

    End Sub

#End Region

#Region " Annotation Edit "

    Protected Sub StartAnnotationEdit(ByVal objLocation As Point)

        ' The caret is disabled before the Nothing check, so it stays off when there is no
        ' annotation to edit.
        be0905729e73ee83.Enabled = False

        If Not mobjTextEdit Is Nothing Then
            mobjTextEdit.Selected = True
            ' SetCaret must come before CreateEditCaret, which reads the caret index it sets.
            mobjTextEdit.SetCaret(objLocation)
            CreateEditCaret(mobjTextEdit)
        End If

    End Sub

    Protected Sub StopAnnotationEdit()

        be0905729e73ee83.Enabled = False

        If Not mobjTextEdit Is Nothing Then
            mobjTextEdit.Selected = False
            mobjTextEdit = Nothing
        End If

    End Sub

    Private Sub CreateEditCaret(ByVal objAnnotation As Annotation)

        'Calculate the new bounds of the editing caret
        Dim intCaret As Integer
        Dim intX, intY As Integer
        Dim objDisplay, objRect As RectangleF
        Dim objBitmap As System.Drawing.Bitmap
        Dim objGraphics As Graphics
        Dim sngzoom As Single

        ' Any error jumps to the end, which leaves the caret disabled by the line below.
        On Error GoTo L0

        be0905729e73ee83.Enabled = False
        intCaret = objAnnotation.Caret

        objDisplay = New RectangleF
        objRect = New RectangleF

        If objAnnotation.CharacterRectangles Is Nothing Then
            'No text
            Exit Sub
        End If

        If intCaret < 0 Then
            'Nothing initialised yet
            Exit Sub
        End If

        ' intCaret must index an existing character rectangle.
        If objAnnotation.CharacterRectangles.GetUpperBound(0) < intCaret Then
            Exit Sub
        End If

        With objAnnotation
            If .CharacterRectangles(intCaret).Height = 0 Then
                'Character is invisible or blank
                Exit Sub
            End If

            ' The caret sits on the right edge of character intCaret and is 1 canvas unit wide.
            objDisplay.X = .CharacterRectangles(intCaret).Right
            objDisplay.Y = .CharacterRectangles(intCaret).Top
            objDisplay.Height = .CharacterRectangles(intCaret).Height
            objDisplay.Width = 1
        End With

        ' Canvas coordinates are scaled by the zoom and shifted by DisplayRectangle. Example:
        ' right 40, top 10 and height 12 at zoom 1.5, with DisplayRectangle at (-20, 0), give (40,
        ' 15, 1.5, 18).
        sngzoom = mrenSourceRender.Zoom

        'Convert to screen coordinates
        be0905729e73ee83.DrawRectangle = New RectangleF(objDisplay.X * sngzoom + Me.DisplayRectangle.X, objDisplay.Y * sngzoom + Me.DisplayRectangle.Y, objDisplay.Width * sngzoom, objDisplay.Height * sngzoom)

        'Cache the original drawrectangle
        objRect = be0905729e73ee83.DrawRectangle

        ' CType rounds to nearest with ties to even, so a width of 1.5 becomes 2.
        intX = CType(objDisplay.Width * sngzoom, Integer)
        intY = CType(objDisplay.Height * sngzoom, Integer)

        ' Bitmap throws on a zero size, so both sides are kept at 1 or more.
        If intX < 1 Then intX = 1
        If intY < 1 Then intY = 1

        objBitmap = New System.Drawing.Bitmap(intX, intY)
        objGraphics = Graphics.FromImage(objBitmap)

        ' This copies the pixels of m_sdMain.Bitmap inside the caret rectangle into the caret's
        ' own bitmap.
        objGraphics.DrawImage(mrenSourceRender.Bitmap, 0, 0, objRect, GraphicsUnit.Pixel)
        objGraphics.Dispose()

        be0905729e73ee83.RenderBitmap = objBitmap
        be0905729e73ee83.RenderHandle = Me.Handle
        be0905729e73ee83.Annotation = objAnnotation

        ' Enabled is reached only when every step above succeeded.
        be0905729e73ee83.Enabled = True
L0:
    End Sub

#End Region

#Region " Images "

    Private Function ImageFromLocation(ByVal objShape As Shape, ByVal objLocation As Point) As Image

        'Get the image of the shape at the specified location
        Dim enmImages As IDictionaryEnumerator
        Dim dteImage As DictionaryEntry
        Dim objImage As Image
        Dim rtgImage As Rectangle

        If Not objShape Is Nothing Then
            enmImages = objShape.Images.GetEnumerator
            Do While enmImages.MoveNext
                dteImage = CType(enmImages.Current, DictionaryEntry)
                objImage = CType(dteImage.Value, Image)

                If Not objImage.Bitmap Is Nothing Then

                    ' Location is reset from the shape on each pass, so nothing carries over from
                    ' the previous image. Example: a shape at (100, 50) with image offset (10, 5)
                    ' and a 16 by 16 bitmap covers x 110..125 and y 55..70.
                    rtgImage.Location = objShape.Location
                    rtgImage.X += objImage.Location.X
                    rtgImage.Y += objImage.Location.Y
                    rtgImage.Width = objImage.Bitmap.Width
                    rtgImage.Height = objImage.Bitmap.Height
                    If rtgImage.Contains(objLocation.X, objLocation.Y) Then
                        Return objImage
                    End If

                End If

            Loop
        End If

        Return Nothing

    End Function

#End Region

#Region " Zorder "


    Private Function SelectNextShape() As Boolean

        'Select the shape above the selected shapes in the z order
        Dim objShape, objBest As Shape
        Dim dctShapes As Shapes
        Dim dctLines As Lines
        Dim enmShapes As IDictionaryEnumerator
        Dim dteEntry As DictionaryEntry
        Dim objCurrent As Shape

        dctShapes = SelectedShapes()
        dctLines = SelectedLines()

        If dctShapes.Count = 0 AndAlso dctLines.Count = 0 Then
            Return False
        End If

        If dctShapes.Count > 0 Then

            'Find the largest z order
            enmShapes = mobjShapes.GetEnumerator
            Do While enmShapes.MoveNext
                dteEntry = CType(enmShapes.Current, DictionaryEntry)
                objCurrent = CType(dteEntry.Value, Shape)
                If objCurrent.Selected Then
                    If objBest Is Nothing OrElse objCurrent.Zorder > objBest.Zorder Then objBest = objCurrent
                End If
            Loop

            objShape = objBest

            enmShapes = mobjShapes.GetEnumerator
            Do While enmShapes.MoveNext
                dteEntry = CType(enmShapes.Current, DictionaryEntry)
                objCurrent = CType(dteEntry.Value, Shape)
                If objCurrent.Zorder > objShape.Zorder Then
                    If objCurrent.Zorder > objBest.Zorder Then objShape = objCurrent
                End If
            Loop

            'Check to see that the zorder hasnt gone off the top
            If objShape Is objBest Then Return False

            ' The whole shape selection is replaced by the single new shape.
            ClearShapeSelection(False)

            objShape.Selected = True

            If Not RectanglePointer(objShape, mrctModelRect) Then
                'The shape is out of the window and the view is moved to the item
                jp(objShape)
            End If

        End If

        ' True is returned only when no lines were selected. Any selected lines are cleared and
        ' the result is False, even if a shape was selected.
        If dctLines.Count > 0 Then
            ClearLineSelection(False)
            Return False
        Else
            Return True
        End If

    End Function

#End Region

#Region " Toolbar Property Operations "

    Private Function GetVirtualPoint(ByVal e As MouseEventArgs) As Point

        Dim objLocation As Point
        Dim szeGrid As Size

        objLocation = jt(e.X, e.Y)
        szeGrid = mrenSourceRender.GridSize

        'Modify the point if dragging with a grid is required.
        If mAlignGrid Then
            'Modify the location
            objLocation = New Point(objLocation.X \ szeGrid.Width * szeGrid.Width, objLocation.Y \ szeGrid.Height * szeGrid.Height)
        End If

        Return objLocation

    End Function

#End Region

#Region " Shape Dragging "

    Private Sub RaiseGroup(ByVal objShape As Shape, ByVal bolSelect As Boolean)

        'Sets other shapes in the group to the same selection setting
        If mGrouping Is Nothing Then Exit Sub

        ' Rendering is suspended for the batch, but no RenderModel call is made here.
        mrenSourceRender.SuspendRender()

        ht = True

        'Raises other shapes in the group
        Dim enmGroups As IDictionaryEnumerator
        Dim dteGroup As DictionaryEntry
        Dim objGroup As Group
        Dim objOptions As Group.Options

        enmGroups = mGrouping.GetEnumerator

        'Find other groups that this shape is in
        Do While enmGroups.MoveNext
            dteGroup = CType(enmGroups.Current, DictionaryEntry)
            objGroup = CType(dteGroup.Value, Group)
            ' Only enabled groups whose options for this shape set ActivatesGroup are affected. A
            ' shape in several such groups selects all of them.
            If objGroup.Enabled AndAlso objGroup.Contains(objShape.Key) Then
                objOptions = objGroup.GetOptions(objShape)
                If objOptions.ActivatesGroup Then
                    'Select or de-select group
                    RaiseGroup(objGroup, bolSelect)
                End If
            End If
        Loop

        mrenSourceRender.ResumeRender()

        ht = False

    End Sub

    Private Sub RaiseGroup(ByVal objGroup As Group, ByVal bolSelect As Boolean)

        'Set selection for all shapes in the group
        Dim enmGroup As IDictionaryEnumerator
        Dim dteShape As DictionaryEntry
        Dim objShape As Shape

        enmGroup = objGroup.GetEnumerator

        Do While enmGroup.MoveNext
            dteShape = CType(enmGroup.Current, DictionaryEntry)
            objShape = CType(dteShape.Value, Shape)

            objShape.Selected = bolSelect

            ' Members are brought to front in enumeration order, so the last one enumerated ends
            ' on top.
            mobjShapes.BringToFront(objShape)
        Loop

    End Sub

    Private Function GetLinesFromShape(ByVal objShape As Shape) As Lines

        Dim enmLines As IDictionaryEnumerator
        Dim dteLine As DictionaryEntry
        Dim objLine As Line
        Dim dctNew As New Lines

        enmLines = mobjLines.GetEnumerator

        Do While enmLines.MoveNext
            dteLine = CType(enmLines.Current, DictionaryEntry)
            objLine = CType(dteLine.Value, Line)
            ' Only the first and last pivots are compared, and both must be non-Nothing here.
            If objLine.FirstPivot.Shape Is objShape OrElse objLine.LastPivot.Shape Is objShape Then
                If Not dctNew.ContainsKey(objLine.Key) Then dctNew.Add(objLine.Key, objLine)
            End If
        Loop

        Return dctNew

    End Function

    Private Function GetShapesFromLine(ByVal objLine As Line) As Shapes

        Dim objPivot As Pivot
        Dim objShapes As New Shapes

        For Each objPivot In objLine.Pivots
            If Not objPivot.Shape Is Nothing Then
                If Not objShapes.ContainsKey(objPivot.Shape.Key) Then objShapes.Add(objPivot.Shape.Key, objPivot.Shape)
            End If
        Next

        Return objShapes

    End Function

#End Region

#Region " Dragging "


    Private Sub DragList()

        Dim objShape As Shape

        If hl Is Nothing Then Exit Sub
        ' Only shape lists produce a drag outline. A line list leaves ActionPath untouched.
        Select Case hl.Type
            Case RenderList.RenderListType.Shapes

                'Get the paths only since the boundary is based on the outside of the path
                mrenSourceRender.ActionPath = New GraphicsPath
                For Each objShape In hl
                    If objShape.AllowMove Then
                        ' False keeps each shape a separate figure instead of joining it to the
                        ' previous one. Shapes that cannot move are left out of the outline.
                        mrenSourceRender.ActionPath.AddPath(objShape.GraphicsPath, False)
                    End If
                Next

                mrenSourceRender.Fill = True

        End Select

    End Sub

    Private Sub OffsetList(ByVal e As MouseEventArgs, ByVal intX As Integer, ByVal intY As Integer, ByVal bolShift As Boolean)

        'Drag the shape to the relocation spot
        Dim objShape As Shape
        Dim objLocation As Point

        If hl Is Nothing Then Exit Sub
        ' a28e7b29a63127a2, the shape pressed in ModelMouseDown, alone decides whether the drag
        ' may go ahead, so it must be set. hm, kept by SetPointer, chooses between moving and
        ' scaling.
        If hm = Shape.HandleType.None Then
            If Not mdownitem.AllowMove Then Exit Sub
        Else
            If Not mdownitem.AllowScale Then Exit Sub
        End If

        objLocation = jt(e.X, e.Y)

        ' Suspending rendering stops each Offset or Scale from rendering on its own. One
        ' RenderModel follows the loop.
        mrenSourceRender.SuspendRender()

        ht = True

        ' SetScale runs whenever the pressed shape is scalable, even on a plain move.
        If mdownitem.AllowScale Then
            d594a00831d10526(mdownitem, objLocation.X, objLocation.Y, hm, bolShift)
        End If

        For Each objShape In hl

            If hm = Shape.HandleType.None Then
                If objShape.AllowMove Then objShape.Offset(intX, intY)
            Else
                ' Every scalable selected shape takes the factors and shift that were computed for
                ' the pressed shape.
                If objShape.AllowScale Then
                    'Scale the shape
                    objShape.Scale(hs.sx, hs.sy, hs.dx - hs.ox, hs.dy - hs.oy)
                End If
            End If

        Next

        mrenSourceRender.ResumeRender()
        ht = False

        'Render the objects in the old position and redraw
        mrenSourceRender.RenderModel(mrctModelRect)

        'Cache visible rectangle
        d608439917c47866(hr)

    End Sub


#End Region

#End Region

End Class
