' Wraps the diagram control's event raising, extra style settings and Windows Forms overrides for
' mouse, click, refresh, colour and key handling. A drag runs in three stages that share the
' fields mdown, mlast, mdownitem, mdownline, mobjSelectedPivot, hl and hm. OnMouseDown records the
' press point and suspends undo. OnMouseMove applies movement measured from the last pointer
' position. OnMouseUp commits the total movement measured from the press point, adds undo entries,
' resumes undo and resets the drag fields. Click and key handling then act on whichever shape,
' line, pivot, annotation or image the last press left set.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Aldeno.ERM.Canvas
Imports Aldeno.ERM.Common
Imports Aldeno.ERM.Layout
Imports Aldeno.ERM.Editing
Imports Aldeno.ERM.Serialize
Imports Aldeno.ERM.Printing

Partial Public Class Model
    Inherits System.Windows.Forms.UserControl
    Implements System.Runtime.Serialization.ISerializable

#Region " Events "

#Region " Shape Events "

    '#############################################################################################################
    '# Shape Events
    '#############################################################################################################

    <Description("Raises the shape SelectedChanged event")> _
    Protected Overridable Sub OnShapeSelectedChanged(ByVal sender As Object)
        ' Each On* raiser follows the Protected Overridable pattern, so a derived control can add
        ' work around the event or stop it by not calling the base method; the object passed in is
        ' handed to handlers unchanged.
        RaiseEvent ShapeSelectedChanged(sender)
    End Sub

    <Description("Raises the shape Invalid event")> _
    Protected Overridable Sub OnShapeInvalid(ByVal sender As Object)
        RaiseEvent ShapeInvalid(sender)
    End Sub

#End Region

#Region " Line Events "

    '#############################################################################################################
    '# Line Events
    '#############################################################################################################

    <Description("Raises the lines Add event")> _
    Protected Overridable Sub OnLineAdded(ByVal sender As Object)
        RaiseEvent LineAdded(sender)
    End Sub

    <Description("Raises the line LineRemoved event")> _
    Protected Overridable Sub OnLineRemoved(ByVal key As Object)
        ' The argument is named key here, not sender, but it is forwarded to LineRemoved as given,
        ' with no lookup.
        RaiseEvent LineRemoved(key)
    End Sub

    <Description("Raises the line SelectedChanged event")> _
    Protected Overridable Sub OnLineSelectedChanged(ByVal sender As Object)
        RaiseEvent LineSelectedChanged(sender)
    End Sub

    <Description("Raises the line Click event")> _
    Protected Overridable Sub OnLineClick(ByVal sender As Object)
        RaiseEvent LineClick(sender)
    End Sub

    <Description("Raises the line MouseUp event")> _
    Protected Overridable Sub OnLineMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent LineMouseUp(sender, e)
    End Sub

    <Description("Raises the line MouseDown event")> _
    Protected Overridable Sub OnLineMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent LineMouseDown(sender, e)
    End Sub

    <Description("Raises the line Enter event")> _
    Protected Overridable Sub OnLineEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent LineEnter(sender, e)
    End Sub

    <Description("Raises the line Exit event")> _
    Protected Overridable Sub OnLineLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent LineLeave(sender, e)
    End Sub

    <Description("Raises the line Click event")> _
    Protected Overridable Sub OnLineDoubleClick(ByVal sender As Object)
        RaiseEvent LineDoubleClick(sender)
    End Sub

    <Description("Raises the line Move event")> _
    Protected Overridable Sub OnLineMove(ByVal sender As Object)
        RaiseEvent LineMove(sender)
    End Sub

    <Description("Raises the line Invalid event")> _
    Protected Overridable Sub OnLineInvalid(ByVal sender As Object)
        RaiseEvent LineInvalid(sender)
    End Sub

#End Region

#Region " Pivot Events "

    '#############################################################################################################
    '# Pivot Events
    '#############################################################################################################

    <Description("Causes the PivotAdded event to be raised.")> _
    Protected Overridable Sub OnPivotAdded(ByVal sender As Object)
        RaiseEvent PivotAdded(sender)
    End Sub

    <Description("Raises the Pivot Click event")> _
    Protected Overridable Sub OnPivotClick(ByVal sender As Object)
        RaiseEvent PivotClick(sender)
    End Sub

    <Description("Raises the Pivot MouseUp event")> _
    Protected Overridable Sub OnPivotMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent PivotMouseUp(sender, e)
    End Sub

    <Description("Raises the Pivot MouseDown event")> _
    Protected Overridable Sub OnPivotMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent PivotMouseDown(sender, e)
    End Sub

    <Description("Raises the Pivot Enter event")> _
    Protected Overridable Sub OnPivotEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent PivotEnter(sender, e)
    End Sub

    <Description("Raises the Pivot Leave event")> _
    Protected Overridable Sub OnPivotLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent PivotLeave(sender, e)
    End Sub


    <Description("Raises the Pivot DoubleClick event")> _
    Protected Overridable Sub OnPivotDoubleClick(ByVal sender As Object)
        RaiseEvent PivotDoubleClick(sender)
    End Sub


    <Description("Causes the PivotDockChanged event to be raised.")> _
    Protected Overridable Sub OnPivotDockChanged(ByVal sender As Object)
        RaiseEvent PivotDockChanged(sender)
    End Sub


    <Description("Causes the PivotAnchorChanged event to be raised.")> _
    Protected Overridable Sub OnPivotAnchorChanged(ByVal sender As Object)
        RaiseEvent PivotAnchorChanged(sender)
    End Sub


    <Description("Causes the PivotLocationChanged event to be raised.")> _
    Protected Overridable Sub OnPivotLocationChanged(ByVal sender As Object)
        RaiseEvent PivotLocationChanged(sender)
    End Sub

    <Description("Causes the PivotInvalid event to be raised.")> _
    Protected Overridable Sub OnPivotInvalid(ByVal sender As Object)
        RaiseEvent PivotInvalid(sender)
    End Sub


#End Region

#Region " Annotation Events "

    '#############################################################################################################
    '# Annotation Events
    '#############################################################################################################

    <Description("Raises the Annotation Click event")> _
    Protected Overridable Sub OnAnnotationClick(ByVal sender As Object)
        RaiseEvent AnnotationClick(sender)
    End Sub

    <Description("Raises the Annotation MouseUp event")> _
    Protected Overridable Sub OnAnnotationMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent AnnotationMouseUp(sender, e)
    End Sub

    <Description("Raises the Annotation MouseDown event")> _
    Protected Overridable Sub OnAnnotationMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent AnnotationMouseDown(sender, e)
    End Sub

    <Description("Raises the Annotation Enter event")> _
    Protected Overridable Sub OnAnnotationEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent AnnotationEnter(sender, e)
    End Sub

    <Description("Raises the Annotation Leave event")> _
    Protected Overridable Sub OnAnnotationLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent AnnotationLeave(sender, e)
    End Sub


    <Description("Raises the Annotation DoubleClick event")> _
    Protected Overridable Sub OnAnnotationDoubleClick(ByVal sender As Object)
        RaiseEvent AnnotationDoubleClick(sender)
    End Sub

#End Region

#Region " Image Events "

    '#############################################################################################################
    '# Image Events
    '#############################################################################################################

    <Description("Raises the Image Click event")> _
    Protected Overridable Sub OnImageClick(ByVal sender As Object)
        RaiseEvent ImageClick(sender)
    End Sub

    <Description("Raises the Image MouseUp event")> _
    Protected Overridable Sub OnImageMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent ImageMouseUp(sender, e)
    End Sub

    <Description("Raises the Image MouseDown event")> _
    Protected Overridable Sub OnImageMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent ImageMouseDown(sender, e)
    End Sub

    <Description("Raises the Image Enter event")> _
    Protected Overridable Sub OnImageEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent ImageEnter(sender, e)
    End Sub

    <Description("Raises the Image Leave event")> _
    Protected Overridable Sub OnImageLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent ImageLeave(sender, e)
    End Sub


    <Description("Raises the Image DoubleClick event")> _
    Protected Overridable Sub OnImageDoubleClick(ByVal sender As Object)
        RaiseEvent ImageDoubleClick(sender)
    End Sub

#End Region

#Region " Canvas Events "

    '#############################################################################################################
    '# Canvas Events
    '#############################################################################################################

    <Description("Raises the AnnotationSelectedChanged event")> _
    Protected Overridable Sub OnAnnotationSelectedChanged(ByVal sender As Object)
        RaiseEvent AnnotationSelectedChanged(sender)
    End Sub

    <Description("Raises the AnnotationTextChanged event")> _
    Protected Overridable Sub OnAnnotationTextChanged(ByVal sender As Object)
        RaiseEvent AnnotationTextChanged(sender)
    End Sub

    <Description("Raises the AnnotationInvalid event")> _
    Protected Overridable Sub OnAnnotationInvalid(ByVal sender As Object)
        RaiseEvent AnnotationInvalid(sender)
    End Sub

#End Region

#Region " Model Events "

    '#############################################################################################################
    '# Model Events
    '#############################################################################################################

    <Description("Causes the Model Draw event to be fired for this object.")> _
    Protected Overridable Sub OnModelDraw(ByVal DrawRectangle As Rectangle)
        RaiseEvent ModelDraw(DrawRectangle)
    End Sub


    <Description("Causes the Model Draw event to be fired for this object.")> _
    Protected Overridable Sub OnZoomChanged(ByVal Zoom As Single)
        ' Unlike the other raisers, ZoomChanged gets the control itself as its first argument and
        ' the zoom value as its second.
        RaiseEvent ZoomChanged(Me, Zoom)
    End Sub

    <Description("Causes the Scroll event to be fired for this object.")> _
    Protected Overridable Sub OnScroll(ByVal dx As Integer, ByVal dy As Integer)
        ' The two scroll amounts are forwarded as given, so their sign and units depend on the
        ' caller.
        RaiseEvent Scroll(dx, dy)
    End Sub


    <Description("Sets additional parameters for this control.")> _
    Public Overloads Sub SetStyle(ByVal ControlStyles As ControlStyles, ByVal Flag As Boolean)
        ' Only the AnnotationDock style is acted on by the Boolean overload; any other
        ' Model.ControlStyles value is ignored with no error.
        If ControlStyles = Model.ControlStyles.AnnotationDock Then
            ic.AnnotationDock = Flag
        End If
    End Sub


    <Description("Sets additional parameters for this control.")> _
    Public Overloads Sub SetStyle(ByVal ControlStyles As ControlStyles, ByVal Value As Integer)
        ' Only PreRenderFactor is acted on by the Integer overload; other style values are
        ' ignored, and the integer reaches ic without any range check here.
        If ControlStyles = Model.ControlStyles.PreRenderFactor Then
            ic.PreRenderFactor = Value
        End If
    End Sub


#End Region

#End Region

#Region " Implementations "

#Region " Control "


    <Description("Gets or sets the minimum size of the auto-scroll.")> _
    Public Overloads Property AutoScrollMinSize() As Size
        Get
            ' The getter reads the base value directly, so it reflects the base property rather
            ' than ModelSize.
            Return MyBase.AutoScrollMinSize
        End Get
        Set(ByVal value As Size)
            ' Assigning the size the base already holds does nothing; a new size is routed through
            ' ModelSize rather than written to the base property here.
            If Not value.Equals(MyBase.AutoScrollMinSize) Then
                Me.ModelSize = value
            End If
        End Set
    End Property

    <Description("Gets or sets a value indicating whether the container will allow the user to scroll to any controls placed outside of its visible boundaries.")> _
    Public Overrides Property AutoScroll() As Boolean
        Get
            Return MyBase.AutoScroll
        End Get
        Set(ByVal value As Boolean)
            If value <> MyBase.AutoScroll Then
                ' Before scrolling is switched off, the model is resized to the control's current
                ' Width and Height; switching it on leaves ModelSize as it is. Assigning the
                ' current value does nothing.
                If Not value Then
                    Me.ModelSize = New Size(Me.Width, Me.Height)
                End If
                MyBase.AutoScroll = value
            End If
        End Set
    End Property

    Public Shadows Property BackgroundImage() As System.Drawing.Image
        Get
            ' Shadows hides the base property rather than overriding it, so the image lives on the
            ' renderer; code holding the control as a plain UserControl reaches the base property
            ' instead.
            Return mrenSourceRender.BackgroundImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            mrenSourceRender.BackgroundImage = Value

            ' A new image only shows after the model is rendered again into mrctModelRect and
            ' d608439917c47866 is called with hr, the same pair used after each visual change in
            ' this file.
            mrenSourceRender.RenderModel(mrctModelRect)
            d608439917c47866(hr)
        End Set
    End Property


#Region " Rerender "

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        'If the drag is being handled by a drag drop operation
        'then simply return the base action
        If SyncMode = Model.SyncModeEnum.SyncModeDragScroll Then
            ' Returning before MyBase.OnMouseDown means MouseDown handlers do not run at all while
            ' drag-scroll sync is active.
            Return
        End If

        ' Kept so later code can reuse the most recent mouse arguments; OnMouseUp clears it.
        mobjLastMouseEventArgs = e


        'Create undo point and suspend the undo stack if mid drag
        'MouseDown cannot be nested and if it is the DrawablePath
        'will be in an invalid state
        BeginNestedAction(e)

        'Calculates the starting and last mouse location
        mdown = GetVirtualPoint(e)
        ' mlast starts at the press point so the first move is measured from there. OnMouseUp
        ' compares mlast with mdown to decide whether anything moved at all.
        mlast = mdown

        'Add shapes, lines or pivots in the interactive modes
        If mInteractiveMode <> InteractiveModeEnum.None Then jr(e)

        'Sets the marker for the start of the selection rectangle
        If Me.DragSelect Then
            mobjNewMouse = New Point(e.X, e.Y)
        End If

        'Add a group selection if the alt key is pressed
        If Control.ModifierKeys = Keys.Alt Then
            SelectModeMulti(e)
        End If

        'Perform an OnMouseDown Line action
        If mdownline IsNot Nothing Then
            CreateLineSelectList()
        End If

        'Perform an OnMouseDown Shape action
        If mdownitem IsNot Nothing Then
            CreateShapeSelectList()
        End If

        ' In wireframe style the drag list is built and the renderer locked for the whole drag;
        ' OnMouseUp clears the action path and unlocks it.
        If d228e0b071bd6b3a = Model.ActionStyleEnum.Wireframe Then
            If mdownline IsNot Nothing OrElse mdownitem IsNot Nothing Then
                DragList()
                mrenSourceRender.Lock()
            End If
        End If

        ' Whether undo was already suspended is recorded before suspending it, so OnMouseUp
        ' resumes undo only if this press did the suspending. For example, if a caller had
        ' suspended undo beforehand, mblnInternalSuspend is True and the later ResumeUndo is
        ' skipped.
        mobjAction.mblnInternalSuspend = mobjAction.IsSuspended
        mobjAction.SuspendUndo()

        'Starts a timer to track if the mouse has become inactive
        'or is hovering
        If DragScroll Then
            ' A 500 ms timer watches for an idle or hovering pointer, and the starting scroll
            ' position is kept in mscroll; OnMouseUp stops and disposes this timer.
            msyncTimer = New System.Timers.Timer(500)
            AddHandler msyncTimer.Elapsed, AddressOf mobjTimer_Elapsed
            msyncTimer.Start()
            mscroll = MyBase.AutoScrollPosition
        End If

        ' The base handler runs last, so MouseDown handlers see the selection lists and drag state
        ' already prepared.
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        'If the drag is being handled by a drag drop operation
        'then simply return the base action
        If SyncMode = Model.SyncModeEnum.SyncModeDragScroll Then
            Return
        End If

        mobjLastMouseEventArgs = e

        'Raises mouse enter or mouse leave events if necessary
        ModelMouseMove(e)

        ' Movement deltas and the virtual pointer position are filled in only in the left-button
        ' branch.
        Dim intX As Integer
        Dim intY As Integer
        Dim blnMod As Boolean
        Dim ptScreen As Point


        ' Only a plain hover and a left-button drag do anything here; other buttons fall through
        ' to the base handler.
        Select Case e.Button
            Case MouseButtons.None
                'Checks for a reroute of a pivot or line and hilites the connection
                SetHoverCursor(e)
            ' An existing comment below describes what SetPivotCursor is called for; here it is
            ' only reached when a movable pivot is selected.
            Case MouseButtons.Left
                If mobjSelectedPivot IsNot Nothing Then
                    If mobjSelectedPivot.AllowMove = True Then
                        'DragPivot from one line to another link
                        SetPivotCursor(e)
                    End If
                End If

                'Get offset from last movement
                ptScreen = GetVirtualPoint(e)

                ' The delta is taken since the previous move, in virtual coordinates. For example,
                ' with mlast at (100,50) and the pointer at (104,47), intX is 4 and intY is -3.
                intX = ptScreen.X - mlast.X
                intY = ptScreen.Y - mlast.Y

                ' Shapes and lines are not dragged while an annotation is open for editing with
                ' AllowEdit set.
                If mobjAnnotationEdit Is Nothing OrElse Not mobjAnnotationEdit.AllowEdit Then
                    If mdownitem IsNot Nothing Then
                        If Not (intX = 0) OrElse Not (intY = 0) Then
                            'Calculate mod keys
                            blnMod = (Control.ModifierKeys = Keys.Shift) And (hm = Shape.HandleType.TopLeft Or hm = Shape.HandleType.TopRight Or hm = Shape.HandleType.BottomLeft Or hm = Shape.HandleType.BottomRight)

                            ' In wireframe style a handle of None moves the outline and any other
                            ' handle scales it; otherwise the shapes are moved live through
                            ' OffsetList.
                            If d228e0b071bd6b3a = Model.ActionStyleEnum.Wireframe Then
                                'Offset Wireframe shapes
                                If hm = Shape.HandleType.None Then
                                    jl(intX, intY)
                                Else
                                    'Scale wireframe shapes

                                    'Calculate some scaling bounds parameters
                                    ea098db871d87130(ptScreen.X, ptScreen.Y, hm, blnMod, mdownitem)
                                End If
                            Else
                                'Perform normal offset for realtime dragging
                                OffsetList(e, intX, intY, blnMod)
                            End If
                        End If
                    ElseIf mdownline IsNot Nothing Then
                        ' Docking is suspended for the whole line adjustment and resumed at the
                        ' end of this branch, whichever path runs between.
                        mdownline.SuspendDock()
                        'Perform an offset action for a selected line

                        If mobjSelectedPivot Is Nothing Then
                            ' The whole line is offset only when no pivot is selected and the
                            ' pointer has moved.
                            If Not (intX = 0) OrElse Not (intY = 0) Then
                                'Only offset if a two points or more or yet to be created
                                jk(intX, intY)
                            End If
                        End If

                        'Moves the pivot to the correct location
                        If mobjSelectedPivot IsNot Nothing AndAlso mobjSelectedPivot.AllowMove Then
                            'Drag the Pivot to the new location
                            If Not mobjSelectedPivot.Location.X = ptScreen.X OrElse Not mobjSelectedPivot.Location.Y = ptScreen.Y Then
                                ' A pivot anchored at a line or pivot centre loses that anchor
                                ' once dragged, and any dock is cleared. Without this the pivot
                                ' would not stay where the pointer put it.
                                If mobjSelectedPivot.Anchor = Pivot.AnchorEnum.LineCentre OrElse mobjSelectedPivot.Anchor = Pivot.AnchorEnum.PivotCentre Then
                                    mobjSelectedPivot.Anchor = Pivot.AnchorEnum.None
                                End If

                                If Not mobjSelectedPivot.Dock = Pivot.DockEnum.None Then
                                    mobjSelectedPivot.Dock = Pivot.DockEnum.None
                                End If

                                ' The pivot is moved only when the pointer is not already at its
                                ' location.
                                jm(mdownline, mobjSelectedPivot, ptScreen.X, ptScreen.Y)
                            End If
                        End If
                        mdownline.ResumeDock()
                    End If
                End If


                ' A rubber-band selection is drawn only when the press hit no shape, line or
                ' annotation edit.
                If mdownitem Is Nothing AndAlso mdownline Is Nothing AndAlso mobjAnnotationEdit Is Nothing AndAlso Me.DragSelect Then
                    'Draw a selection rectangle if then mouse is down and not
                    'over an object
                    mrenSourceRender.SelectionRectangle = New Rectangle(mobjNewMouse, New Size(e.X - mobjNewMouse.X, e.Y - mobjNewMouse.Y))

                    ' With Shift held, items in the band are passed to SelectMulti; otherwise js
                    ' and bcac159b11826792 are both applied to the rectangle.
                    If Control.ModifierKeys = Keys.Shift Then
                        SelectMulti(mrenSourceRender.SelectionRectangle)
                    Else
                        js(mrenSourceRender.SelectionRectangle) : bcac159b11826792(mrenSourceRender.SelectionRectangle)
                    End If

                    mrenSourceRender.RenderModel(mrctModelRect)
                    d608439917c47866(hr)
                End If
                ' mlast moves on every left-button move, including rubber-band moves, so the next
                ' delta starts from here.
                mlast = ptScreen
        End Select

        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Unlike OnMouseDown and OnMouseMove, this handler does not check SyncMode, and it always
    ''' resets mSyncMode to normal at the end.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim intX As Integer
        Dim intY As Integer
        Dim itmItem As Shape
        Dim linLine As Line
        'Clear the wireframe



        If d228e0b071bd6b3a = Model.ActionStyleEnum.Wireframe Then
            ' Clears the wireframe outline and releases the lock that OnMouseDown took on the
            ' renderer.
            mrenSourceRender.ActionPath = Nothing
            If mrenSourceRender.Locked Then
                mrenSourceRender.Unlock()
            End If
        End If


        'Selects all objects in the rectangle if no objects
        'on the rearend
        If mdownitem Is Nothing AndAlso mdownline Is Nothing AndAlso mobjAnnotationEdit Is Nothing Then
            'Selects all the pivots or shapes that fall within the selection rectangle
            If Me.DragSelect Then
                ' An empty rectangle removes the rubber band; the model is redrawn at once only in
                ' Realtime style.
                mrenSourceRender.SelectionRectangle = New Rectangle

                If d228e0b071bd6b3a = Model.ActionStyleEnum.Realtime Then
                    mrenSourceRender.RenderModel(mrctModelRect)
                    d608439917c47866(hr)
                End If
            End If
        End If

        If Not mobjSelectedPivot Is Nothing Then
            ' A pivot still selected when the mouse is released is docked.
            DockSelectedPivot()
        End If

        ' The line from this press is copied to ff5ad9d513b08229 before any state is reset.
        ff5ad9d513b08229 = mdownline

        If d228e0b071bd6b3a = Model.ActionStyleEnum.Wireframe Then
            ' The total offset is measured from the press point, not from the last move. For
            ' example, a press at (10,10) and a release at (40,25) give an offset of (30,15),
            ' applied once to each item.
            Dim ptLocal As Point = GetVirtualPoint(e)

            'Calculate shape or pivot movement
            intX = ptLocal.X - mdown.X
            intY = ptLocal.Y - mdown.Y

            'Move the pivot or shape
            mrenSourceRender.SuspendRender()
            ' Rendering is suspended and ht set True around the batch, so the items are redrawn
            ' once at the end rather than after each change.
            ht = True
            If Not (mdownline Is Nothing) Then
                mdownline.Visible = True
            End If
            If Not (mdownitem Is Nothing) Then
                mdownitem.Visible = True
            End If

            If Not mdownitem Is Nothing OrElse Not (mdownline Is Nothing) Then
                ' Nothing is applied if the pointer ended where it was pressed.
                If Not mlast.Equals(mdown) Then
                    If Not hl Is Nothing Then
                        If hl.Type = RenderList.RenderListType.Shapes Then
                            For Each itmItem In hl
                                ' hm chooses between moving and scaling; scaling uses the factors
                                ' and offsets held in hs, and each item is changed only if it
                                ' allows that action.
                                If hm = Shape.HandleType.None Then
                                    If itmItem.AllowMove Then
                                        itmItem.Offset(intX, intY)
                                        itmItem.Update()
                                    End If
                                Else
                                    If itmItem.AllowScale Then
                                        itmItem.Scale(hs.sx, hs.sy, hs.dx - hs.ox, hs.dy - hs.oy)
                                    End If
                                End If
                            Next
                        ElseIf mobjSelectedPivot Is Nothing Then

                            'Move a line
                            For Each linLine In hl
                                ' Lines are not offset here; OnLineMove is raised for each line in
                                ' hl, and only when no pivot is selected.
                                OnLineMove(linLine)
                            Next
                        End If
                    End If
                End If
            End If

            ht = False
            mrenSourceRender.ResumeRender()
            mrenSourceRender.RenderModel(mrctModelRect)
            d608439917c47866(hr)

        End If


        'Calls mouse events
        If Not mdownitem Is Nothing Then
            ' Mouse-up events are raised for each kind of element that is set, so one release can
            ' raise several of them.
            OnShapeMouseUp(mdownitem, e)
        End If

        If Not mdownline Is Nothing Then
            OnLineMouseUp(mdownline, e)
        End If


        If Not mobjSelectedPivot Is Nothing Then
            OnPivotMouseUp(mobjSelectedPivot, e)
        End If
        If Not mobjAnnotationEdit Is Nothing Then
            OnAnnotationMouseUp(mobjAnnotationEdit, e)
        End If

        If Not mobjImageEdit Is Nothing Then
            OnImageMouseUp(mobjImageEdit, e)
        End If

        If DragScroll Then
            ' This assumes the timer created in OnMouseDown exists; it is stopped and disposed
            ' here.
            MouseTrackEnd()
            msyncTimer.Stop()
            CType(msyncTimer, System.ComponentModel.Component).Dispose()
        End If

        If Not mobjAction.mblnInternalSuspend Then
            mobjAction.ResumeUndo()
        End If
        ' The flag is cleared on every mouse-up so the next press starts fresh.
        mobjAction.mblnInternalSuspend = False

        'Add the Undo Stack
        If Not mlast.Equals(mdown) Then
            If Not hl Is Nothing Then
                If hl.Type = RenderList.RenderListType.Shapes Then
                    For Each itmItem In hl
                        If hm = Shape.HandleType.None Then
                            mobjAction.Add(itmItem, UndoPoint.UndoActionEnum.Edit, "Shape Move")
                        Else
                            mobjAction.Add(itmItem, UndoPoint.UndoActionEnum.Edit, "Shape Resize")
                        End If
                    Next
                Else
                    'Move a line
                    For Each linLine In hl
                        mobjAction.Add(linLine, UndoPoint.UndoActionEnum.Edit, "Line Move")
                    Next
                End If
            End If
        End If

        ' The base MouseUp is raised before the drag state is reset, so its handlers still see
        ' mdown, mlast and hl.
        MyBase.OnMouseUp(e)

        ' The press point, last point, drag list, scroll mark and stored arguments are cleared;
        ' mdownitem, mdownline and the selected pivot stay set.
        mlast = New Point
        mdown = New Point
        hl = Nothing
        mscroll = New Point
        mobjLastMouseEventArgs = Nothing

        mSyncMode = Model.SyncModeEnum.SyncModeNormal
    End Sub

    ''' <summary>
    ''' Windows Forms raises Click after MouseUp, and the fields that mark the pressed elements are
    ''' not cleared there, so click events target the elements from the last press.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        'Raise click events
        If Not mdownitem Is Nothing Then
            OnShapeClick(mdownitem)
        End If

        If Not mdownline Is Nothing Then
            OnLineClick(mdownline)
        End If

        If Not mobjSelectedPivot Is Nothing Then
            OnPivotClick(mobjSelectedPivot)
        End If

        If Not mobjAnnotationEdit Is Nothing Then
            OnAnnotationClick(mobjAnnotationEdit)
        End If


        If Not mobjImageEdit Is Nothing Then
            OnImageClick(mobjImageEdit)
        End If

        MyBase.OnClick(e)
    End Sub
    ''' <summary>
    ''' Double-click events are dispatched the same way as clicks, one for each element kind that is
    ''' set.
    ''' </summary>
    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)

        'Raise Double Click events
        If Not mdownitem Is Nothing Then
            OnShapeDoubleClick(mdownitem)
        End If

        If Not mdownline Is Nothing Then
            OnLineDoubleClick(mdownline)
        End If


        If Not mobjSelectedPivot Is Nothing Then
            OnPivotDoubleClick(mobjSelectedPivot)
        End If


        If Not mobjAnnotationEdit Is Nothing Then
            OnAnnotationDoubleClick(mobjAnnotationEdit)
        End If

        If Not mobjImageEdit Is Nothing Then
            OnImageDoubleClick(mobjImageEdit)
        End If

        MyBase.OnDoubleClick(e)
    End Sub

    <Description("Rerenders and repaints the control.")> _
    Public Overloads Overrides Sub Refresh()
        ' Each line is updated and each shape refreshed before the pivots, annotations and render
        ' lists for mrctModelRect are rebuilt, so the render uses current geometry.
        Dim dicEntry As DictionaryEntry

        'Update all the lines an shapes
        For Each dicEntry In mobjLines
            CType(dicEntry.Value, Line).Update()
        Next

        For Each dicEntry In mobjShapes
            CType(dicEntry.Value, Shape).Refresh()
        Next

        'Regenerate the rendered list and draw it
        CheckDrawPivots()
        CheckDrawAnnotations()

        CreateShapeRenderList(mrctModelRect)
        CreateLineRenderList(mrctModelRect)

        mrenSourceRender.RenderModel(mrctModelRect)
        ' This ends with MyBase.Refresh rather than the d608439917c47866(hr) call the property
        ' setters use.
        MyBase.Refresh()
    End Sub

    Public Overloads Overrides Property BackColor() As System.Drawing.Color
        Get
            ' The colour is read back from the renderer, which the setter keeps in step with the
            ' base property.
            Return mrenSourceRender.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.BackColor = Value
            mrenSourceRender.BackColor = Value
            mrenSourceRender.RenderModel(mrctModelRect)
            d608439917c47866(hr)
        End Set
    End Property

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' 0x100 is the Windows WM_KEYDOWN message, so only key-down messages are handled below.
        Const WM_KEYDOWN As Integer = &H100

        ' Tab returns whatever SelectNextShape returns; if that is False, the key is not taken and
        ' normal Tab processing continues.
        If msg.Msg = WM_KEYDOWN AndAlso keyData = Keys.Tab Then
            Return SelectNextShape()
        End If

        'Undo
        If msg.Msg = WM_KEYDOWN AndAlso keyData = (Keys.Control Or Keys.Z) Then
            ' hu is True only for the length of the undo. The model is suspended while the undo
            ' runs and selections are cleared, then everything is refreshed.
            hu = True
            SuspendModel()
            mobjAction.Undo(mobjShapes, mobjLines)
            ClearShapeSelection(False, Nothing)
            ClearLineSelection(False, Nothing)
            ResumeModel()
            Refresh()
            hu = False
            Return True
        End If

        'Redo
        If msg.Msg = WM_KEYDOWN And keyData = (Keys.Control Or Keys.Y) Then
            ' Redo calls the action stack directly, without the suspend, selection clearing or
            ' refresh used for undo.
            mobjAction.Redo(mobjShapes, mobjLines)
            Return True
        End If

        ' Delete is handled in DeleteShapesLines mode before the text-editing keys are checked, so
        ' in that mode it never reaches the text-edit branch.
        If msg.Msg = WM_KEYDOWN AndAlso keyData = Keys.Delete AndAlso mDeleteMode = Model.DeleteModeEnum.DeleteShapesLines Then
            b566247fc0a3f06c(False, True)
            Return True
        End If

        'Text editing keys
        If mobjTextEdit IsNot Nothing AndAlso mobjTextEdit.AllowEdit Then
            ' keyData includes modifier keys, so only unmodified keys match here; for example,
            ' Shift+Left is passed on to the base.
            If msg.Msg = WM_KEYDOWN And keyData = Keys.Enter Then
                ' Enter ends the edit: be0905729e73ee83 is disabled and the text element is
                ' deselected and released.
                be0905729e73ee83.Enabled = False
                mobjTextEdit.Selected = False
                mobjTextEdit = Nothing
                Return True
            End If

            If msg.Msg = WM_KEYDOWN And keyData = Keys.Left Then
                ' Each arrow key is sent to the text element, followed by UpdateTextEdit, and is
                ' always reported as handled.
                mobjTextEdit.SendArrow(Keys.Left)
                UpdateTextEdit(mobjTextEdit)
                Return True
            End If

            If msg.Msg = WM_KEYDOWN And keyData = Keys.Right Then
                mobjTextEdit.SendArrow(Keys.Right)
                UpdateTextEdit(mobjTextEdit)
                Return True
            End If

            If msg.Msg = WM_KEYDOWN And keyData = Keys.Up Then
                mobjTextEdit.SendArrow(Keys.Up)
                UpdateTextEdit(mobjTextEdit)
                Return True
            End If

            If msg.Msg = WM_KEYDOWN And keyData = Keys.Down Then
                mobjTextEdit.SendArrow(Keys.Down)
                UpdateTextEdit(mobjTextEdit)
                Return True
            End If

            If msg.Msg = WM_KEYDOWN And keyData = Keys.Back Then
                ' Backspace and Delete also disable be0905729e73ee83 before changing the text.
                be0905729e73ee83.Enabled = False
                mobjTextEdit.SendBackSpace()
                UpdateTextEdit(mobjTextEdit)
                Return True
            End If

            If msg.Msg = WM_KEYDOWN And keyData = Keys.Delete Then
                be0905729e73ee83.Enabled = False
                mobjTextEdit.SendDelete()
                UpdateTextEdit(mobjTextEdit)
                Return True
            End If

            If msg.Msg = WM_KEYDOWN And keyData = Keys.Home Then
                ' Home and End move within the text in the same way as the arrow keys.
                mobjTextEdit.SendHome()
                UpdateTextEdit(mobjTextEdit)
                Return True
            End If

            If msg.Msg = WM_KEYDOWN And keyData = Keys.End Then
                mobjTextEdit.SendEnd()
                UpdateTextEdit(mobjTextEdit)
                Return True
            End If
        End If

        ' Any other key, or any key when no text edit is active, goes to the standard processing.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function


#End Region

#End Region

#End Region


End Class
