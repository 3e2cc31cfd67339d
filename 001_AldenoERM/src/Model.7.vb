Imports Aldeno.ERM.Drawing

Partial Public Class Model
    Inherits System.Windows.Forms.UserControl

#Region " Event Delegates "

    Public Delegate Sub AnnotationClickEventHandler(ByVal sender As Object)
    Public Delegate Sub AnnotationDoubleClickEventHandler(ByVal sender As Object)
    Public Delegate Sub AnnotationEnterEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub AnnotationInvalidEventHandler(ByVal sender As Object)
    Public Delegate Sub AnnotationLeaveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub AnnotationMouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub AnnotationMouseUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub AnnotationSelectedChangedEventHandler(ByVal sender As Object)
    Public Delegate Sub AnnotationTextChangedEventHandler(ByVal sender As Object)
    Public Delegate Sub ClearedEventHandler(ByVal sender As Object)
    Public Delegate Sub ImageClickEventHandler(ByVal sender As Object)
    Public Delegate Sub ImageDoubleClickEventHandler(ByVal sender As Object)
    Public Delegate Sub ImageEnterEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub ImageLeaveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub ImageMouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub ImageMouseUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub LineAddedEventHandler(ByVal sender As Object)
    Public Delegate Sub LineClickEventHandler(ByVal sender As Object)
    Public Delegate Sub LineDoubleClickEventHandler(ByVal sender As Object)
    Public Delegate Sub LineEnterEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub LineInvalidEventHandler(ByVal sender As Object)
    Public Delegate Sub LineLeaveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub LineMouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub LineMouseUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub LineMoveEventHandler(ByVal sender As Object)
    Public Delegate Sub LineRemovedEventHandler(ByVal sender As Object)
    Public Delegate Sub LineSelectedChangedEventHandler(ByVal sender As Object)
    Public Delegate Sub ModelDrawEventHandler(ByVal DrawRectangle As System.Drawing.Rectangle)
    Public Delegate Sub PivotAddedEventHandler(ByVal sender As Object)
    Public Delegate Sub PivotAnchorChangedEventHandler(ByVal sender As Object)
    Public Delegate Sub PivotClickEventHandler(ByVal sender As Object)
    Public Delegate Sub PivotDockChangedEventHandler(ByVal sender As Object)
    Public Delegate Sub PivotDoubleClickEventHandler(ByVal sender As Object)
    Public Delegate Sub PivotEnterEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub PivotInvalidEventHandler(ByVal sender As Object)
    Public Delegate Sub PivotLeaveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub PivotLocationChangedEventHandler(ByVal sender As Object)
    Public Delegate Sub PivotMouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub PivotMouseUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub ScrollEventHandler(ByVal dx As Integer, ByVal dy As Integer)
    Public Delegate Sub ShapeAddedEventHandler(ByVal sender As Object)
    Public Delegate Sub ShapeClickEventHandler(ByVal sender As Object)
    Public Delegate Sub ShapeDoubleClickEventHandler(ByVal sender As Object)
    Public Delegate Sub ShapeEnterEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub ShapeHandleChangedEventHandler(ByVal sender As Object, ByVal Handle As Shape.HandleType)
    Public Delegate Sub ShapeInvalidEventHandler(ByVal sender As Object)
    Public Delegate Sub ShapeLeaveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub ShapeMouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub ShapeMouseUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub ShapeMoveEventHandler(ByVal sender As Object)
    Public Delegate Sub ShapeRemovedEventHandler(ByVal sender As Object)
    Public Delegate Sub ShapeResizeEventHandler(ByVal sender As Object)
    Public Delegate Sub ShapeRotateEventHandler(ByVal sender As Object)
    Public Delegate Sub ShapeSelectedChangedEventHandler(ByVal sender As Object)
    Public Delegate Sub ZoomChangedEventHandler(ByVal sender As Object, ByVal Zoom As Single)

#End Region

#Region " Enums "

    Public Enum InteractiveModeEnum
        None
        AddShapes
        AddLines
        AddShapesLines
        Interactive
    End Enum

    Public Enum ActionStyleEnum
        Wireframe
        Realtime
        Pan
    End Enum

    Public Enum DeleteModeEnum
        None
        DeleteShapesLines
    End Enum

    Public Enum SyncModeEnum
        SyncModeNormal
        SyncModeDragScroll
    End Enum

    Public Enum ControlStyles
        AnnotationDock
        PreRenderFactor
    End Enum

#End Region

#Region " Structures "

    Private Structure ClipboardData
        Public ShapesBuffer As ArrayList
        Public LinesBuffer As ArrayList
        Public IsCopy As Boolean
    End Structure

    Private Structure InternalControlStyles
        Public AnnotationDock As Boolean
        Public PreRenderFactor As Integer
    End Structure

#End Region

#Region " Model Variables "

    Private hx As Boolean

#End Region

#Region " Model Clipboard "

    ''' <summary>
    ''' Copy, cut or delete the selection. Every call replaces the clipboard, so a delete-only call
    ''' (copyToBuffer False) leaves both buffers empty, and IsCopy is always reset to False.
    ''' </summary>
    Private Sub b566247fc0a3f06c(ByVal copyToBuffer As Boolean, ByVal removeSelected As Boolean)

        'Clear the model clipboard
        ib = New ClipboardData

        ' Holds line keys first, then Shape objects. It is cleared in between because the shape
        ' loop casts every entry to Shape.
        Dim removeBuffer As New ArrayList
        ib.ShapesBuffer = New ArrayList()
        ib.LinesBuffer = New ArrayList()

        'Suspend the model from updating  
        SuspendModel()

        'Copy selected lines to the drag lines buffer
        Dim allLines As Boolean

        For Each entry As DictionaryEntry In mobjLines
            Dim modelLine As Line = CType(entry.Value, Line)

            'Detach pivots docked to selected shapes - if required
            If Not modelLine.Selected And removeSelected Then
                For Each linePivot As Pivot In modelLine.Pivots
                    If Not linePivot.Shape Is Nothing AndAlso linePivot.Shape.Selected Then
                        linePivot.Dock = Pivot.DockEnum.None
                        linePivot.Anchor = Pivot.AnchorEnum.None
                        linePivot.Shape = Nothing
                        linePivot.DockAnnotation = Nothing
                    End If
                Next
            End If

            ' allLines is never set here, so only selected lines are buffered or removed.
            If allLines Or modelLine.Selected Then

                'Add lines to copy buffer
                If copyToBuffer Then ib.LinesBuffer.Add(modelLine)

                'Add line to remove buffer if required
                If removeSelected Then removeBuffer.Add(modelLine.Key)

            End If

        Next

        'Delete selected lines 
        If removeSelected Then
            ' Removal is collected first and done after the loop, because a Hashtable-style
            ' collection cannot be changed while it is enumerated.
            SyncLock mobjLines.SyncRoot
                For Each lineKey As Object In removeBuffer
                    mobjLines.Remove(lineKey)
                Next
            End SyncLock

            removeBuffer.Clear()
        End If

        'Copy selected shapes to the drag shapes buffer
        For Each entry As DictionaryEntry In mobjShapes

            Dim modelShape As Shape = CType(entry.Value, Shape)

            If modelShape.Selected Then

                'Add shapes to copy buffer
                If copyToBuffer Then ib.ShapesBuffer.Add(modelShape)

                'Add shape to remove buffer if required
                If removeSelected Then removeBuffer.Add(modelShape)

            End If

        Next

        'Delete selected shapes
        If removeSelected Then
            SyncLock mobjShapes.SyncRoot
                ' Shapes are removed through b89b124d086cea02 with the Shape itself, not by key.
                For Each selectedShape As Shape In removeBuffer
                    b89b124d086cea02(selectedShape)
                Next
            End SyncLock
        End If

        ' ResumeModel is paired with the SuspendModel above; every path through this method must
        ' reach it.
        ResumeModel()

        'Refresh the drawing surface
        Refresh()

    End Sub

    ''' <summary>
    ''' Pastes the clipboard. Lines go in before shapes, and every pasted pivot is undocked, so
    ''' pasted lines are never attached to pasted or existing shapes.
    ''' </summary>
    Private Sub jy(ByVal pasteLocation As System.Drawing.Point)

        'Code assumes all shapes lines have been added to the model w/o adding themselves to the model

        'Add copied lines    
        If Not ib.LinesBuffer Is Nothing Then

            For Each bufferedLine As Line In ib.LinesBuffer

                ' A new Line is built from the serialized form instead of reusing the buffered
                ' instance. This lets the same buffer be pasted more than once.
                Dim newLine As Line = CType(Activator.CreateInstance(bufferedLine.GetType, New Object() {bufferedLine.Serialize(bufferedLine.Key), mobjShapes}), Line)

                Dim linePivot As Pivot
                For Each linePivot In newLine.Pivots

                    linePivot.Dock = Pivot.DockEnum.None
                    linePivot.Anchor = Pivot.AnchorEnum.None
                    linePivot.Shape = Nothing
                    linePivot.DockAnnotation = Nothing

                    'Offset pivots and the line - because its a copy
                    If ib.IsCopy Then linePivot.Location = New Point(linePivot.Location.X + 50, linePivot.Location.Y + 50)

                Next

                'Add the line (without a call to AddLine() to avoid calling Pivots.Add() and Lines.AddRange for each line) 
                If ib.IsCopy Then newLine.m_key = mobjLines.CreateKey()
                mobjLines.Add(newLine.Key, newLine)

            Next

        End If

        'Add copied shapes
        If Not ib.ShapesBuffer Is Nothing Then

            'Dont add the shape to the IModel suspend events
            ClearShapeSelection(False, Nothing)

            For Each bufferedShape As Shape In ib.ShapesBuffer

                Dim newShape As Shape = CType(Activator.CreateInstance(bufferedShape.GetType, New Object() {bufferedShape.Serialize(bufferedShape.Key)}), Shape)
                newShape.Tag = bufferedShape.Tag

                ' Point.IsEmpty is True for (0,0), so pasting at the origin counts as no location.
                ' Every shape gets the same pasteLocation.
                If ib.IsCopy Or Not pasteLocation.IsEmpty Then

                    If pasteLocation.IsEmpty Then
                        newShape.Offset(50, 50)
                    Else
                        newShape.Location = pasteLocation
                    End If

                End If

                ' Pasted shapes become selected, so a repeated copy or cut acts on them.
                newShape.Selected = True

                ' Same key rule as for lines: a copy takes a new key, a cut keeps its original
                ' one.
                If ib.IsCopy Then newShape.vntKey = mobjShapes.CreateKey()
                mobjShapes.Add(newShape.Key, newShape)
                ' Each shape is brought to the front in buffer order, so later buffered shapes sit
                ' on top.
                mobjShapes.BringToFront(newShape)

            Next

        End If

    End Sub
#End Region

#Region " Model Methods "

    ''' <summary>
    ''' Sets ModelSize to the furthest right and bottom edges of all shapes and lines, measured from
    ''' (0,0). Content at negative coordinates never enlarges it, and an empty model gives (0,0).
    ''' </summary>
    Private Sub jz(ByVal fitToControl As Boolean)

        Dim extent As New System.Drawing.Size(0, 0)

        'Find the lower bottom right hand corner of all shapes and lines
        For Each entry As DictionaryEntry In mobjShapes

            Dim modelShape As Shape = CType(entry.Value, Shape)

            If modelShape.Rectangle.Right > extent.Width Then extent.Width = modelShape.Rectangle.Right
            If modelShape.Rectangle.Bottom > extent.Height Then extent.Height = modelShape.Rectangle.Bottom

        Next

        For Each entry As DictionaryEntry In mobjLines

            Dim modelLine As Line = CType(entry.Value, Line)

            If modelLine.Rectangle.Right > extent.Width Then extent.Width = modelLine.Rectangle.Right
            If modelLine.Rectangle.Bottom > extent.Height Then extent.Height = modelLine.Rectangle.Bottom

        Next

        ' Example: shapes reach 300 wide and lines reach 450, with hy 600 wide. The width is 450
        ' without fitting and 600 with it.
        If fitToControl Then

            'Make sure the content is not smaller than the control size 
            If extent.Width < hy.Width Then extent.Width = hy.Width
            If extent.Height < hy.Height Then extent.Height = hy.Height

        End If

        ModelSize = extent

    End Sub

    ''' <summary>
    ''' Called after a cut or copy has filled the clipboard buffers: the buffered shapes and lines
    ''' are replaced by copies made from their xml, so later changes to the originals do not
    ''' change what is pasted.
    ''' </summary>
    Private Sub b6539b3735e99edd()

        Dim snapShapes As New Shapes
        Dim bufferShapes As New ArrayList
        Dim bufferLines As New ArrayList

        For Each bufferedShape As Shape In ib.ShapesBuffer
            Dim copyShape As Shape = CType(Activator.CreateInstance(bufferedShape.GetType, New Object() {bufferedShape.Serialize(bufferedShape.Key)}), Shape)
            ' The xml keeps only the Tag's type name, so the copy takes the Tag itself.
            copyShape.Tag = bufferedShape.Tag
            bufferShapes.Add(copyShape)
            snapShapes.Add(copyShape.Key, copyShape)
        Next

        ' Lines are rebuilt against the copied shapes, so no copy is tied to a shape of the model.
        For Each bufferedLine As Line In ib.LinesBuffer
            bufferLines.Add(Activator.CreateInstance(bufferedLine.GetType, New Object() {bufferedLine.Serialize(bufferedLine.Key), snapShapes}))
        Next

        ib.ShapesBuffer = bufferShapes
        ib.LinesBuffer = bufferLines

    End Sub

    ''' <summary>
    ''' Called before a paste: a paste with nothing cut or copied finds empty buffers.
    ''' </summary>
    Private Sub bbc5814d5c2cdaa1()

        If ib.ShapesBuffer Is Nothing Then ib.ShapesBuffer = New ArrayList
        If ib.LinesBuffer Is Nothing Then ib.LinesBuffer = New ArrayList

    End Sub

    ''' <summary>
    ''' Sets up what the field declarations do not: the text caret, the template shape used to
    ''' add shapes interactively, the default action style and tooltips, the scroll bar sizes and
    ''' the model size, which starts at the control size.
    ''' </summary>
    Private Sub InitializeModel()

        be0905729e73ee83 = New Editing.Caret

        jw()

        d228e0b071bd6b3a = ActionStyleEnum.Realtime
        hx = True

        gz = SystemInformation.VerticalScrollBarWidth
        ha = SystemInformation.HorizontalScrollBarHeight

        hy = New Size(Me.Width, Me.Height)

    End Sub

    ''' <summary>
    ''' A press that comes while a drag is still open (its MouseUp never arrived) first closes that
    ''' drag: the renderer is unlocked, the action path dropped and the undo list resumed. The
    ''' items under the pointer are then found for the new press.
    ''' </summary>
    Private Sub BeginNestedAction(ByVal e As MouseEventArgs)

        If Not mdown.IsEmpty Then
            If mrenSourceRender.Locked Then mrenSourceRender.Unlock()
            mrenSourceRender.ActionPath = Nothing
            If Not mobjAction.mblnInternalSuspend Then mobjAction.ResumeUndo()
            mobjAction.mblnInternalSuspend = False
        End If

        ModelMouseDown(e)

    End Sub

    ''' <summary>
    ''' Alt and a press selects every group the shape under the pointer activates.
    ''' </summary>
    Private Sub SelectModeMulti(ByVal e As MouseEventArgs)

        Dim objShape As Shape = ShapeFromLocation(jt(e.X, e.Y), False)

        If Not objShape Is Nothing Then RaiseGroup(objShape, True)

    End Sub

    ''' <summary>
    ''' The additive form of js and bcac159b11826792: shapes and lines inside the selection
    ''' rectangle (client coordinates) are selected, and the selection outside it is kept.
    ''' </summary>
    Private Sub SelectMulti(ByVal rctSelection As Rectangle)

        Dim rctModel As Rectangle
        Dim shpShape As Shape

        rctModel.Location = jt(rctSelection.X, rctSelection.Y)
        rctModel.Size = New Size(CType(rctSelection.Width * mrenSourceRender.co, Integer), CType(rctSelection.Height * mrenSourceRender.co, Integer))

        SuspendModel()

        For Each shpShape In c90fed8eeb0769ef
            If rctModel.IntersectsWith(shpShape.Rectangle) Then shpShape.Selected = True
        Next shpShape

        For Each dcEntry As DictionaryEntry In mobjLines
            If rctModel.IntersectsWith(CType(dcEntry.Value, Line).Rectangle) Then CType(dcEntry.Value, Line).Selected = True
        Next

        ResumeModel()

    End Sub

    ''' <summary>
    ''' Ends the drag-scroll tracking started in OnMouseDown: the timer no longer reaches
    ''' mobjTimer_Elapsed.
    ''' </summary>
    Private Sub MouseTrackEnd()

        RemoveHandler msyncTimer.Elapsed, AddressOf mobjTimer_Elapsed

    End Sub

    ''' <summary>
    ''' Drops the pressed line and pivot when the line is no longer in the model (for example
    ''' after an undo), so no removed pivot is drawn or dragged.
    ''' </summary>
    Private Sub CheckDrawPivots()

        If Not mdownline Is Nothing AndAlso Not mobjLines.ContainsValue(mdownline) Then
            mdownline = Nothing
            mobjSelectedPivot = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Stops text editing when the edited annotation can no longer be edited.
    ''' </summary>
    Private Sub CheckDrawAnnotations()

        If Not mobjTextEdit Is Nothing AndAlso Not mobjTextEdit.AllowEdit Then StopAnnotationEdit()

    End Sub

    ''' <summary>
    ''' Shows an edit of the annotation's text: the model is rendered again, which measures the
    ''' characters, and the caret is placed from the new measures.
    ''' </summary>
    Private Sub UpdateTextEdit(ByVal objAnnotation As Annotation)

        mrenSourceRender.RenderModel(mrctModelRect)
        d608439917c47866(hr)

        CreateEditCaret(objAnnotation)

    End Sub

#End Region

#Region " Tooltip Methods "

    ''' <summary>
    ''' kb runs first, so at most one ToolTip exists. An empty tooltip or hx False leaves none at
    ''' all.
    ''' </summary>
    Private Sub ka(ByVal modelShape As Shape)
        kb()

        If hx Then
            If modelShape.Tooltip = "" Then Return
            sb = New System.Windows.Forms.ToolTip
            sb.SetToolTip(Me, modelShape.Tooltip)
        End If

    End Sub

    Private Sub ka(ByVal modelLine As Line)

        'Erase any existing tooltip contents
        kb()

        If hx Then
            If modelLine.Tooltip = "" Then Return
            sb = New System.Windows.Forms.ToolTip
            sb.SetToolTip(Me, modelLine.Tooltip)
        End If

    End Sub

    Private Sub ka(ByVal linePivot As Pivot)

        'Erase any existing tooltip contents
        kb()

        If hx Then
            If linePivot.Tooltip = "" Then Return
            sb = New System.Windows.Forms.ToolTip
            sb.SetToolTip(Me, linePivot.Tooltip)
        End If

    End Sub

    Private Sub kb()
        If Not sb Is Nothing Then
            ' Deactivated before disposal so the old tip is not left showing.
            sb.Active = False
            sb.Dispose()
            sb = Nothing
        End If
    End Sub

#End Region

End Class
