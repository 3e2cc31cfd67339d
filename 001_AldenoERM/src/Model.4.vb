' Holds the serialization, painting, drag-and-drop, collection-event and cursor logic of the Model
' user control. Settings are written to an XML string and read back from it. Its root Model
' element carries behaviour flags and a nested Render element with drawing settings, optionally
' followed by the shapes, lines and grouping markup. Most shape and line collection events follow
' one pattern: rebuild a render list when needed, call mrenSourceRender.RenderModel, pass hr to
' d608439917c47866, raise the control's own event and add an undo point to mobjAction. During
' drag-and-drop, mrenSourceRender.DecorationPath is kept under the mouse, and the cursor chosen by
' SetPivotCursor is read back by DockSelectedPivot to decide how a pivot docks or anchors.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports System.Runtime.Serialization
Imports Aldeno.ERM.Editing

Partial Public Class Model
    Inherits System.Windows.Forms.UserControl
    Implements ISerializable

    'Private Class vars
    Private OffsetX As Integer = 16
    Private OffsetY As Integer = 16

    'Private declarations
    Friend WithEvents mobjAction As New Editing.UndoList

    'Scroll timer
    Private msyncTimer As New System.Timers.Timer

    'Handle types

    'Carets

    'Tools

    'Private render variables
    Private mrenSourceRender As New Render

    'Private renderlist variables



#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Order matters here: designer setup and InitializeModel run first, then the license check,
    ''' then both render lists are built over mrctModelRect, so the lists exist before the first
    ''' paint.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitializeModel()

        ' mobjLicense is passed by reference and receives the granted license object, which
        ' Dispose later releases.
        Dim t As Type = GetType(Model)
        LicenseManager.IsValid(t, Me, mobjLicense)

        'Create the render lists
        CreateShapeRenderList(mrctModelRect)
        CreateLineRenderList(mrctModelRect)

        'Set the styles
        SetStyle(System.Windows.Forms.ControlStyles.UserPaint, True)
        ' UserPaint, AllPaintingInWmPaint and Opaque together make the control skip the background
        ' erase and do all drawing through OnPaint.
        SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(System.Windows.Forms.ControlStyles.Opaque, True)
        SetStyle(Model.ControlStyles.AnnotationDock, True)
        SetStyle(Model.ControlStyles.PreRenderFactor, 2)


    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Members are released only when disposing is True; the license release is nested inside
        ' the components check.
        If disposing Then

            If Not (components Is Nothing) Then
                components.Dispose()
                If Not (mobjLicense Is Nothing) Then
                    mobjLicense.Dispose()
                End If
            End If

        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        '
        'Model
        '
        Me.Name = "Model"
        Me.BackColor = System.Drawing.SystemColors.Window

    End Sub

#End Region

    ''' <summary>
    ''' The whole model is stored under the single key Data, as whatever Serialize returns.
    ''' </summary>
    Public Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("Data", Serialize())

    End Sub

    ''' <summary>
    ''' Booleans go through CInt, so True is written as "-1" and False as "0", and colours are
    ''' written as ToArgb integers (opaque white gives "-1"); DeserializeModel turns these strings
    ''' back with CType and Color.FromArgb.
    ''' </summary>
    Private Function SerializeModel(ByVal doc As Boolean) As String
        'Create document declaration
        Dim elmRender, elmElement As XmlElement
        Dim nodDeclare As XmlNode

        Dim docXml As New XmlDocument
        ' The declaration is attached to the document, but only the Model element's OuterXml is
        ' returned, so it never appears in the output.
        nodDeclare = docXml.CreateXmlDeclaration("1.0", "", "yes")
        docXml.AppendChild(nodDeclare)

        Dim elmModel As XmlElement = docXml.CreateElement("Model")
        elmModel.SetAttribute("AlignGrid", CInt(mAlignGrid).ToString)
        elmModel.SetAttribute("BackColor", mrenSourceRender.BackColor.ToArgb.ToString)
        elmModel.SetAttribute("ActionStyle", CInt(d228e0b071bd6b3a).ToString)
        elmModel.SetAttribute("DragScroll", CInt(mDragScroll).ToString)
        elmModel.SetAttribute("DragSelect", CInt(mDragSelect).ToString)
        elmModel.SetAttribute("ShowTooltips", CInt(hx).ToString)
        ' Version and Class are written out, but DeserializeModel does not read either of them
        ' back.
        elmModel.SetAttribute("Version", "3.6")
        elmModel.SetAttribute("Class", "Model")
        docXml.AppendChild(elmModel)

        elmRender = docXml.CreateElement("Render")
        elmRender.SetAttribute("DrawShadows", CInt(mrenSourceRender.DrawShadows).ToString())
        elmRender.SetAttribute("DrawGrid", CInt(mrenSourceRender.DrawGrid).ToString())
        elmRender.SetAttribute("GridColor", mrenSourceRender.GridColor.ToArgb.ToString)
        elmRender.SetAttribute("SmoothingMode", CInt(mrenSourceRender.SmoothingMode).ToString)
        elmRender.SetAttribute("CompositingQuality", CInt(mrenSourceRender.CompositingQuality).ToString)
        elmRender.SetAttribute("InterpolationMode", CInt(mrenSourceRender.InterpolationMode).ToString)
        elmRender.SetAttribute("PixelOffsetMode", CInt(mrenSourceRender.PixelOffsetMode).ToString)
        elmRender.SetAttribute("Zoom", Me.Zoom.ToString)

        ' Shadow offset and grid size are child elements of Render rather than attributes, and
        ' DeserializeModel finds them by these element names.
        elmElement = docXml.CreateElement("ShadowOffset")
        elmElement.SetAttribute("X", mrenSourceRender.ShadowOffset.X.ToString)
        elmElement.SetAttribute("Y", mrenSourceRender.ShadowOffset.Y.ToString)
        elmRender.AppendChild(elmElement)

        elmElement = docXml.CreateElement("GridSize")
        elmElement.SetAttribute("Width", mrenSourceRender.GridSize.Width.ToString)
        elmElement.SetAttribute("Height", mrenSourceRender.GridSize.Height.ToString)
        elmRender.AppendChild(elmElement)

        elmModel.AppendChild(elmRender)

        ' With doc True, each collection's markup is appended as raw XML through InnerXml, which
        ' reparses the content, so each Serialize string must be a well-formed fragment; shapes
        ' come first to match the load order.
        If doc = True Then
            elmModel.InnerXml &= mobjShapes.Serialize
            elmModel.InnerXml &= mobjLines.Serialize
            elmModel.InnerXml &= mGrouping.Serialize
        End If

        'Return the rendered xmlelement
        Return elmModel.OuterXml

    End Function

    Private Sub DeserializeModel(ByVal xml As String, ByVal doc As Boolean)

        ' Each failing statement is skipped and execution resumes at the next one. A missing
        ' required attribute (GetNamedItem returns Nothing, so .Value or .InnerText fails) leaves
        ' that one setting unchanged instead of aborting the load.
        On Error Resume Next

        'Created the xmldocument to parse
        Dim docXml As New XmlDocument
        ' With no resolver, external references such as DTDs are not fetched while the string is
        ' parsed.
        docXml.XmlResolver = Nothing
        docXml.LoadXml(xml)

        Dim elmModel As XmlNode
        elmModel = docXml.SelectSingleNode("./Model")

        Dim nodElement As XmlNode
        Dim elmRender As XmlNode

        ' Lines are rebuilt only inside the Shapes branch, so input with no Shapes element keeps
        ' the existing shapes and lines.
        If doc = True Then
            nodElement = docXml.SelectSingleNode("//Shapes")

            'Load shapes
            If Not (nodElement Is Nothing) Then
                ' The old collection is cleared before being replaced by one parsed from the
                ' Shapes markup; the Lines and Grouping constructors later receive this new
                ' mobjShapes.
                If Not (mobjShapes Is Nothing) Then mobjShapes.Clear()

                mobjShapes = New Shapes(nodElement.OuterXml)

                'Load lines - requires shapes to exist
                nodElement = docXml.SelectSingleNode("//Lines")
                If Not (mobjLines Is Nothing) Then mobjLines.Clear()

                mobjLines = New Lines(nodElement.OuterXml, mobjShapes)
            End If

        End If

        'Align to grid
        Me.AlignGrid = CType(elmModel.Attributes.GetNamedItem("AlignGrid").InnerText, Boolean)

        'Set the backcolor
        Me.BackColor = Color.FromArgb(CInt(elmModel.Attributes.GetNamedItem("BackColor").InnerText))

        ' For an attribute node, Value and InnerText return the same text, so the two styles used
        ' in this method are interchangeable.
        Me.ActionStyle = CInt(elmModel.Attributes.GetNamedItem("ActionStyle").Value)

        ' These three attributes are optional; when one is absent the matching field keeps its
        ' current value.
        If Not (elmModel.Attributes.GetNamedItem("DragScroll") Is Nothing) Then mDragScroll = CType(elmModel.Attributes.GetNamedItem("DragScroll").InnerText, Boolean)
        If Not (elmModel.Attributes.GetNamedItem("DragSelect") Is Nothing) Then mDragSelect = CType(elmModel.Attributes.GetNamedItem("DragSelect").InnerText, Boolean)
        If Not (elmModel.Attributes.GetNamedItem("ShowTooltips") Is Nothing) Then hx = CType(elmModel.Attributes.GetNamedItem("ShowTooltips").InnerText, Boolean)

        elmRender = elmModel.SelectSingleNode("./Render")
        mrenSourceRender.GridColor = Color.FromArgb(CInt(elmRender.Attributes.GetNamedItem("GridColor").InnerText))
        ' The integers written from the enum properties are assigned straight back, relying on
        ' implicit conversion to each enum type.
        mrenSourceRender.SmoothingMode = CInt(elmRender.Attributes.GetNamedItem("SmoothingMode").Value)
        mrenSourceRender.CompositingQuality = CInt(elmRender.Attributes.GetNamedItem("CompositingQuality").Value)
        mrenSourceRender.InterpolationMode = CInt(elmRender.Attributes.GetNamedItem("InterpolationMode").Value)
        mrenSourceRender.PixelOffsetMode = CInt(elmRender.Attributes.GetNamedItem("PixelOffsetMode").Value)
        mrenSourceRender.DrawShadows = CType(elmRender.Attributes.GetNamedItem("DrawShadows").InnerText, Boolean)
        mrenSourceRender.DrawGrid = CType(elmRender.Attributes.GetNamedItem("DrawGrid").InnerText, Boolean)
        If Not (elmRender.Attributes.GetNamedItem("Zoom") Is Nothing) Then Me.Zoom = CInt(elmRender.Attributes.GetNamedItem("Zoom").Value)

        nodElement = elmRender.SelectSingleNode("./ShadowOffset")
        ' The attribute strings are converted implicitly to the Integer coordinates that Point and
        ' Size need.
        mrenSourceRender.ShadowOffset = New Point(nodElement.Attributes.GetNamedItem("X").Value, nodElement.Attributes.GetNamedItem("Y").Value)
        nodElement = elmRender.SelectSingleNode("./GridSize")
        mrenSourceRender.GridSize = New Size(nodElement.Attributes.GetNamedItem("Width").Value, nodElement.Attributes.GetNamedItem("Height").Value)

        'Load Groups
        nodElement = docXml.SelectSingleNode("//Grouping")
        mGrouping = New Grouping(nodElement.OuterXml, mobjShapes)

    End Sub

#Region " Model Overrides "

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' Characters reach the text editor only when one exists and it allows editing. The key is
        ' then marked handled after disabling be0905729e73ee83 and refreshing via UpdateTextEdit.
        If Not (mobjTextEdit Is Nothing) Then
            If mobjTextEdit.AllowEdit = True Then
                be0905729e73ee83.Enabled = False
                mobjTextEdit.SendCharacter(e.KeyChar)
                UpdateTextEdit(mobjTextEdit)
                e.Handled = True
            End If
        End If

        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
        jn()
        jo()

        MyBase.OnLayout(levent)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        'Assign a surface to the model
        jq()

        'Render the image - draw to the screen
        d608439917c47866(e.ClipRectangle)

        MyBase.OnPaint(e)

    End Sub

    ''' <summary>
    ''' DragEnter has already built DecorationPath, so this only moves it: first to the origin using
    ''' its current bounds, then to the mouse point offset by half the drag shape's size. Example:
    ''' mouse at client (300,200) with a 100x40 shape gives top-left (250,180).
    ''' </summary>
    Protected Overrides Sub OnDragOver(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        If mobjDragShape Is Nothing Then
            'Do Nothing
        Else

            Dim ptMouse As Point
            ' Drag event coordinates are in screen space, so they are converted to client
            ' coordinates first.
            ptMouse = PointToClient(New Point(drgevent.X, drgevent.Y))
            ptMouse.X = ptMouse.X - DragShape.Width \ 2
            ptMouse.Y = ptMouse.Y - DragShape.Height \ 2

            'Translate the shape to match the drag location
            Dim renMatrix As New Drawing2D.Matrix
            Dim rctBounds As Rectangle
            rctBounds = Rectangle.Round(mrenSourceRender.DecorationPath.GetBounds())
            ' Translating by the negated bounds origin, e.g. (-40,-60) for bounds at (40,60), puts
            ' the path's top-left at (0,0) so the second translation lands it exactly.
            renMatrix.Translate(-rctBounds.X, -rctBounds.Y)
            mrenSourceRender.DecorationPath.Transform(renMatrix)
            renMatrix.Reset()
            renMatrix.Translate(ptMouse.X, ptMouse.Y)
            mrenSourceRender.DecorationPath.Transform(renMatrix)

            mrenSourceRender.RenderModel(mrctModelRect)
            d608439917c47866(hr)

        End If



        MyBase.OnDragOver(drgevent)
    End Sub

    ''' <summary>
    ''' A fresh path is filled with a copy of the dragged shape's outline. Since DragEnter fires
    ''' before DragOver, this is where DecorationPath comes into being for the drag.
    ''' </summary>
    Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        If mobjDragShape Is Nothing Then
            'Do Nothing
        Else

            'Assign a new matrix to scale and translate the shape
            Dim renMatrix As New Drawing2D.Matrix
            Dim ptMouse As New Point(drgevent.X, drgevent.Y)


            'Translate into the screen co-ords
            ptMouse = PointToClient(ptMouse)
            mrenSourceRender.DecorationPath = New Drawing2D.GraphicsPath
            With mrenSourceRender.DecorationPath
                .AddPath(mobjDragShape.GraphicsPath, False)
                ' ptDragMouse holds the point returned by jt for the client mouse position;
                ' DragDrop and DragLeave reset it.
                ptDragMouse = jt(ptMouse.X, ptMouse.Y)

                'Translate the shape to the zero co-ords for scaling and rotation
                Dim rctBounds As Rectangle
                rctBounds = Rectangle.Round(mobjDragShape.GraphicsPath.GetBounds)
                renMatrix.Translate(-rctBounds.X, -rctBounds.Y)
                .Transform(renMatrix)

                'Translate to match the drag location
                renMatrix.Reset()
                ' The outline is centred on ptDragMouse using whole-number halves. Example: bounds
                ' 80x30 and ptDragMouse (200,100) put the top-left at (160,85).
                renMatrix.Translate(ptDragMouse.X - rctBounds.Width \ 2, ptDragMouse.Y - rctBounds.Height \ 2)
                .Transform(renMatrix)

            End With


        End If

        MyBase.OnDragEnter(drgevent)
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        If mobjDragShape Is Nothing Then
            'Do Nothing
        Else

            ' After the drop the path is disposed and cleared, and the model is re-rendered
            ' without it.
            mrenSourceRender.DecorationPath.Dispose()
            mrenSourceRender.DecorationPath = Nothing
            mrenSourceRender.RenderModel(mrctModelRect)
            d608439917c47866(hr)
            ptDragMouse = Nothing

        End If
        MyBase.OnDragDrop(drgevent)
    End Sub

    Protected Overrides Sub OnDragLeave(ByVal e As System.EventArgs)
        If mobjDragShape Is Nothing Then
            'Do Nothing
        Else

            ' A cancelled drag gets the same cleanup as a drop, so the decoration path is released
            ' either way.
            mrenSourceRender.DecorationPath.Dispose()
            mrenSourceRender.DecorationPath = Nothing
            mrenSourceRender.RenderModel(mrctModelRect)
            d608439917c47866(hr)
            ptDragMouse = Nothing

        End If

        MyBase.OnDragLeave(e)
    End Sub

    Private Sub mobjLines_LineAdded(ByVal e As Object) Handles mobjLines.LineAdded

        ' While mSuspended is set, the render list rebuild and repaint are skipped, but the event
        ' is still raised and the undo point still recorded. The CType throws if e is not a Line.
        If Not mSuspended Then
            CreateLineRenderList(hr)
            mrenSourceRender.RenderModel(mrctModelRect)
            d608439917c47866(hr)
        End If

        OnLineAdded(e)

        mobjAction.Add(CType(e, Line), Editing.UndoPoint.UndoActionEnum.Add)
    End Sub

#End Region

#Region " Collection Events "

    Private Sub mobjLines_LineRemoved(ByVal e As Object) Handles mobjLines.LineRemoved

        If Not mSuspended Then
            CreateLineRenderList(hr)
            mrenSourceRender.RenderModel(mrctModelRect)
            d608439917c47866(hr)
        End If

        OnLineRemoved(e)

        mobjAction.Add(CType(e, Line), Editing.UndoPoint.UndoActionEnum.Remove, "Remove Line")

    End Sub

    ''' <summary>
    ''' Clearing rebuilds the line render list even while suspended, and records no undo point.
    ''' </summary>
    Private Sub mobjLines_Cleared() Handles mobjLines.Cleared

        CreateLineRenderList(mrctModelRect)

        OnCleared(mobjLines)

    End Sub

    ''' <summary>
    ''' Edits repaint unconditionally, regardless of mSuspended, and are recorded as Edit points.
    ''' </summary>
    Private Sub mobjLines_LineInvalid(ByVal e As Object, ByVal areaInvalidated As System.Drawing.Rectangle) Handles mobjLines.LineInvalid
        mrenSourceRender.RenderModel(mrctModelRect)
        d608439917c47866(hr)

        OnLineInvalid(e)

        mobjAction.Add(CType(e, Line), Editing.UndoPoint.UndoActionEnum.Edit)

    End Sub

    ''' <summary>
    ''' Selection changes repaint and raise the event but add nothing to the undo list.
    ''' </summary>
    Private Sub mobjLines_LineSelectedChanged(ByVal e As Object) Handles mobjLines.LineSelectedChanged
        mrenSourceRender.RenderModel(mrctModelRect)
        d608439917c47866(hr)

        OnLineSelectedChanged(e)

    End Sub

    ''' <summary>
    ''' The pivot and annotation handlers from here on only re-raise the collection's events from
    ''' the control, with no repaint or undo entry.
    ''' </summary>
    Private Sub mobjLines_PivotAnchorChanged(ByVal pivotAnchor As Object) Handles mobjLines.PivotAnchorChanged
        OnPivotAnchorChanged(pivotAnchor)
    End Sub

    Private Sub mobjLines_PivotDockChanged(ByVal pivotDock As Object) Handles mobjLines.PivotDockChanged
        OnPivotDockChanged(pivotDock)
    End Sub

    Private Sub mobjLines_PivotInvalid(ByVal pivotInvalid As Object) Handles mobjLines.PivotInvalid
        OnPivotInvalid(pivotInvalid)
    End Sub

    Private Sub mobjLines_PivotAdded(ByVal pivotAdded As Object) Handles mobjLines.PivotAdded
        OnPivotAdded(pivotAdded)
    End Sub

    Private Sub mobjLines_PivotLocationChanged(ByVal location As Object) Handles mobjLines.PivotLocationChanged
        OnPivotLocationChanged(location)
    End Sub

    Private Sub mobjLines_AnnotationInvalid(ByVal e As Object) Handles mobjLines.AnnotationInvalid
        OnAnnotationInvalid(e)
    End Sub

    Private Sub mobjLines_AnnotationSelectedChanged(ByVal e As Object) Handles mobjLines.AnnotationSelectedChanged
        OnAnnotationSelectedChanged(e)
    End Sub

    Private Sub mobjLines_AnnotationTextChanged(ByVal e As Object) Handles mobjLines.AnnotationTextChanged
        OnAnnotationTextChanged(e)
    End Sub


    Private Sub mobjShapes_ShapeInvalid(ByVal e As Object, ByVal areaInvalidated As System.Drawing.Rectangle) Handles mobjShapes.ShapeInvalid
        mrenSourceRender.RenderModel(mrctModelRect)
        d608439917c47866(hr)

        OnShapeInvalid(e)

        mobjAction.Add(CType(e, Shape), Editing.UndoPoint.UndoActionEnum.Edit)

    End Sub

    ''' <summary>
    ''' The select list is rebuilt before rendering, so the repaint reflects the new selection.
    ''' </summary>
    Private Sub mobjShapes_ShapeSelectedChanged(ByVal e As Object) Handles mobjShapes.ShapeSelectedChanged
        CreateShapeSelectList()

        mrenSourceRender.RenderModel(mrctModelRect)
        d608439917c47866(hr)

        OnShapeSelectedChanged(e)

    End Sub

    ''' <summary>
    ''' Unlike LineAdded, adding a shape neither rebuilds the shape render list nor repaints; it
    ''' only raises the event and records Add.
    ''' </summary>
    Private Sub mobjShapes_ShapeAdded(ByVal e As Object) Handles mobjShapes.ShapeAdded

        OnShapeAdded(e)

        mobjAction.Add(CType(e, Shape), Editing.UndoPoint.UndoActionEnum.Add)

    End Sub

    ''' <summary>
    ''' The control's event is raised first, then eb8e249c23610662 receives the removed shape, then
    ''' the render list is rebuilt unless suspended, and finally a Remove point is recorded.
    ''' </summary>
    Private Sub mobjShapes_ShapeRemoved(ByVal e As Object) Handles mobjShapes.ShapeRemoved

        OnShapeRemoved(e)

        Dim objShape As Shape
        objShape = CType(e, Shape)

        eb8e249c23610662(objShape)

        If Not mSuspended Then

            'Renders the shape to the image
            CreateShapeRenderList(mrctModelRect)
            mrenSourceRender.RenderModel(mrctModelRect)
            d608439917c47866(hr)

        End If

        mobjAction.Add(objShape, Editing.UndoPoint.UndoActionEnum.Remove, "Remove Shape")

    End Sub

    ''' <summary>
    ''' Drawing order comes from the Sort in CreateShapeRenderList, so a reorder needs a rebuilt
    ''' list rather than just a repaint.
    ''' </summary>
    Private Sub mobjShapes_ChangeOrder() Handles mobjShapes.ChangeOrder
        'Updates the order of rendering
        If Not mSuspended Then

            CreateShapeRenderList(mrctModelRect)
            mrenSourceRender.RenderModel(mrctModelRect)
            d608439917c47866(hr)

        End If


    End Sub

    Private Sub mobjShapes_Cleared() Handles mobjShapes.Cleared

        'Create the new rendered list
        CreateShapeRenderList(mrctModelRect)

        OnCleared(mobjShapes)

    End Sub

    ''' <summary>
    ''' Move, resize and rotate each repaint and record an Edit point with their own label; the
    ''' offset, original rectangle and original angle arguments are not used.
    ''' </summary>
    Private Sub mobjShapes_ShapeMove(ByVal e As Object, ByVal ptOffset As System.Drawing.Point) Handles mobjShapes.ShapeMove
        mrenSourceRender.RenderModel(mrctModelRect)
        d608439917c47866(hr)

        OnShapeMove(e)

        mobjAction.Add(CType(e, Shape), Editing.UndoPoint.UndoActionEnum.Edit, "Shape Move")

    End Sub

    Private Sub mobjShapes_ShapeResize(ByVal e As Object, ByVal rectOriginal As System.Drawing.Rectangle) Handles mobjShapes.ShapeResize
        mrenSourceRender.RenderModel(mrctModelRect)
        d608439917c47866(hr)

        OnShapeResize(e)

        mobjAction.Add(CType(e, Shape), Editing.UndoPoint.UndoActionEnum.Edit, "Shape Resize")

    End Sub

    Private Sub mobjShapes_ShapeRotate(ByVal e As Object, ByVal originalAngle As Single) Handles mobjShapes.ShapeRotate
        mrenSourceRender.RenderModel(mrctModelRect)
        d608439917c47866(hr)

        OnShapeRotate(e)

        mobjAction.Add(CType(e, Shape), Editing.UndoPoint.UndoActionEnum.Edit, "Shape Rotate")

    End Sub

    Private Sub mobjShapes_AnnotationInvalid(ByVal e As Object) Handles mobjShapes.AnnotationInvalid
        OnAnnotationInvalid(e)
    End Sub

    Private Sub mobjShapes_AnnotationSelectedChanged(ByVal e As Object) Handles mobjShapes.AnnotationSelectedChanged
        OnAnnotationSelectedChanged(e)
    End Sub

    Private Sub mobjShapes_AnnotationTextChanged(ByVal e As Object) Handles mobjShapes.AnnotationTextChanged
        OnAnnotationTextChanged(e)
    End Sub

#End Region

#Region " Timer Events "

    ''' <summary>
    ''' Losing focus deselects the active text editor so it stops taking typed characters.
    ''' </summary>
    Private Sub Model_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        If Not (mobjTextEdit Is Nothing) Then mobjTextEdit.Selected = False
    End Sub

    ''' <summary>
    ''' One handler serves both undo and redo. Because either may add or remove shapes and lines,
    ''' both render lists are rebuilt before the repaint.
    ''' </summary>
    Private Sub mobjAction_Undone(ByVal point As Aldeno.ERM.Editing.UndoPoint) Handles mobjAction.Undone, mobjAction.Redone
        CreateShapeRenderList(mrctModelRect)
        CreateLineRenderList(mrctModelRect)

        mrenSourceRender.RenderModel(mrctModelRect)
        d608439917c47866(hr)

    End Sub


    ''' <summary>
    ''' Scrolling runs only with AutoScroll on, a stored mouse event and hm equal to
    ''' HandleType.None. mSyncMode is set to drag-scroll around fb947a2a83db7d59 and restored to
    ''' normal afterwards.
    ''' </summary>
    Private Sub mobjTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If AutoScroll = True Then
            If Not (mobjLastMouseEventArgs Is Nothing) Then

                If hm = Shape.HandleType.None Then
                    mSyncMode = SyncModeEnum.SyncModeDragScroll
                    fb947a2a83db7d59()
                    mSyncMode = SyncModeEnum.SyncModeNormal
                End If

            End If
        End If

    End Sub

#End Region

#Region " Cursors "

    ''' <summary>
    ''' Precedence: with no current shape, ffe3c5ab861b6d1e gets the pointer if set, otherwise the
    ''' cursor is IBeam or Default depending on he. With a current shape, a selected
    ''' ffe3c5ab861b6d1e still wins over the shape.
    ''' </summary>
    Private Sub SetHoverCursor(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ptModel As Point = jt(e.X, e.Y)

        If mobjCurrentShape Is Nothing Then
            If ffe3c5ab861b6d1e Is Nothing Then
                If he Is Nothing Then
                    Me.Cursor = Cursors.Default
                Else
                    Me.Cursor = Cursors.IBeam
                End If
            Else
                SetPointer(ffe3c5ab861b6d1e, ptModel)
            End If
        ElseIf Not (ffe3c5ab861b6d1e Is Nothing) AndAlso ffe3c5ab861b6d1e.Selected Then
            SetPointer(ffe3c5ab861b6d1e, ptModel)
        Else
            SetPointer(mobjCurrentShape, ptModel.X, ptModel.Y)
        End If
    End Sub

    ''' <summary>
    ''' The cursor set here is state that DockSelectedPivot reads back. SizeNESW means no shape is
    ''' under the pivot, and the Pan cursors name the opposite side of the hit handle, e.g. the
    ''' Bottom handle gives PanNorth.
    ''' </summary>
    Private Sub SetPivotCursor(ByVal e As System.Windows.Forms.MouseEventArgs)
        If mobjCurrentShape Is Nothing Then
            Me.Cursor = Cursors.SizeNESW
            Exit Sub
        End If

        ' PanNE is chosen only when he is set and ic.AnnotationDock is True; otherwise the handle
        ' under the model point decides.
        If he Is Nothing OrElse Not ic.AnnotationDock Then
            Dim hdlType As Shape.HandleType
            Dim ptModel As Point = jt(e.X, e.Y)
            hdlType = Shape.HandleType.None
            hdlType = mobjCurrentShape.GetHandle(ptModel.X, ptModel.Y, mrenSourceRender.GridSize)

            Select Case hdlType
                Case Shape.HandleType.Bottom
                    Me.Cursor = Cursors.PanNorth
                Case Shape.HandleType.Top
                    Me.Cursor = Cursors.PanSouth
                Case Shape.HandleType.Right
                    Me.Cursor = Cursors.PanWest
                Case Shape.HandleType.Left
                    Me.Cursor = Cursors.PanEast
                Case Else
                    Me.Cursor = Cursors.PanNW
            End Select
        Else
            Me.Cursor = Cursors.PanNE
        End If
    End Sub

    ''' <summary>
    ''' Returns early without a pivot, without a shape, or when the cursor is SizeNESW. If the pivot
    ''' moves to a new shape, mdownline re-registers its event handlers.
    ''' </summary>
    Private Sub DockSelectedPivot()
        If mobjSelectedPivot Is Nothing Then Exit Sub
        If mobjCurrentShape Is Nothing Then Exit Sub
        If Me.Cursor Is Cursors.SizeNESW Then Exit Sub

        If Not (mobjSelectedPivot.Shape Is mobjCurrentShape) Then
            mobjSelectedPivot.Shape = mobjCurrentShape
            mdownline.SetEventHandlers()
        End If

        ' With ChangeAnchor set and no Shift, Ctrl or Alt held, the cursor picks a dock side;
        ' holding a modifier switches to anchoring instead. Example: PanNorth docks Bottom without
        ' modifiers, but anchors X with Ctrl held.
        If mobjSelectedPivot.ChangeAnchor And Control.ModifierKeys = Keys.None Then
            mobjSelectedPivot.AutoDocks = False
            If Me.Cursor Is Cursors.PanNorth Then
                mobjSelectedPivot.Dock = Pivot.DockEnum.Bottom
            ElseIf Me.Cursor Is Cursors.PanSouth Then
                mobjSelectedPivot.Dock = Pivot.DockEnum.Top
            ElseIf Me.Cursor Is Cursors.PanEast Then
                mobjSelectedPivot.Dock = Pivot.DockEnum.Left
            ElseIf Me.Cursor Is Cursors.PanWest Then
                mobjSelectedPivot.Dock = Pivot.DockEnum.Right
            ElseIf Me.Cursor Is Cursors.PanNE Then
                ' Docking to an annotation and falling back to auto-docking (the PanNW case) both
                ' update the pivot and the line and invalidate the line at once.
                mobjSelectedPivot.Dock = Pivot.DockEnum.Annotation
                mobjSelectedPivot.DockAnnotation = he
                mobjSelectedPivot.Update()
                mdownline.Update()
                mdownline.Invalidate()
            Else
                mobjSelectedPivot.AutoDocks = True
                mobjSelectedPivot.Update()
                mdownline.Update()
                mdownline.Invalidate()
            End If
        ElseIf Me.Cursor Is Cursors.PanNorth Then
            mobjSelectedPivot.Anchor = Pivot.AnchorEnum.X
        ElseIf Me.Cursor Is Cursors.PanSouth Then
            mobjSelectedPivot.Anchor = Pivot.AnchorEnum.X
        ElseIf Me.Cursor Is Cursors.PanEast Then
            mobjSelectedPivot.Anchor = Pivot.AnchorEnum.Y
        ElseIf Me.Cursor Is Cursors.PanWest Then
            mobjSelectedPivot.Anchor = Pivot.AnchorEnum.Y
        Else
            mobjSelectedPivot.Anchor = Pivot.AnchorEnum.Both
        End If

        With mdownline
            ' When both ends sit on the same shape, auto-docking is turned off and the pivot at
            ' the other end loses its dock, leaving only the moved end docked.
            If .FirstPivot.Shape Is .LastPivot.Shape Then
                .AutoDocks = False
                If mobjSelectedPivot Is .FirstPivot Then
                    .LastPivot.Dock = Pivot.DockEnum.None
                End If
                If mobjSelectedPivot Is .LastPivot Then
                    .FirstPivot.Dock = Pivot.DockEnum.None
                End If
            End If
        End With

        mrenSourceRender.RenderModel()
        d608439917c47866(hr)
    End Sub

#End Region

#Region " Render Lists "

    ''' <summary>
    ''' Only visible shapes are listed. Selected ones are always kept, and others only if they
    ''' intersect WorkingRectangle(objRect); e.g. an unselected shape at (5000,5000) is dropped when
    ''' the working area is 800x600. The result is sorted, then stored in both c90fed8eeb0769ef and
    ''' the render.
    ''' </summary>
    Protected Friend Sub CreateShapeRenderList(ByVal objRect As Rectangle)
        Dim objEntry As DictionaryEntry
        Dim objShape As Shape
        Dim rctRender As Rectangle = WorkingRectangle(objRect)

        c90fed8eeb0769ef = New RenderList(RenderList.RenderListType.Shapes)

        With c90fed8eeb0769ef
            ' mobjShapes enumerates as DictionaryEntry pairs, with the Shape held in Value.
            For Each objEntry In mobjShapes
                objShape = CType(objEntry.Value, Shape)
                If objShape.Visible Then
                    If objShape.Selected OrElse objShape.Rectangle.IntersectsWith(rctRender) Then
                        .AddShape(objShape)
                    End If
                End If
            Next
            .Sort()
        End With

        mrenSourceRender.ShapeRenderList = c90fed8eeb0769ef
    End Sub

#End Region

End Class
