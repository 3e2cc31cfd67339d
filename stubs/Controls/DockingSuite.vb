' Stand-in for DockingSuite (dock hosts along the form's edges, docked panels and dockable
' controls), built on Panel, with a drag edge on each host in place of a Splitter.


Namespace DockingSuite

    ''' <summary>
    ''' A strip docked along one edge of a form. It stacks its open panels (along its length, in
    ''' the ratio of their docked sizes), hides itself when none is open, and can be resized by
    ''' dragging its inner edge up to MaximumSize.
    ''' </summary>
    Public Class DockHost
        Inherits Panel

        Private Const GRIP As Integer = 4
        Private m_intMaximumSize As Integer
        Private m_bDragging As Boolean
        Private m_intDragStart As Integer
        Private m_intDragSize As Integer

        ''' <summary>The largest width (left, right) or height (top, bottom) the host may be dragged to.</summary>
        Public Shadows Property MaximumSize() As Integer
            Get
                Return m_intMaximumSize
            End Get
            Set(ByVal Value As Integer)
                m_intMaximumSize = Value
            End Set
        End Property

        Private ReadOnly Property IsVertical() As Boolean
            Get
                Return Me.Dock = DockStyle.Left OrElse Me.Dock = DockStyle.Right
            End Get
        End Property

        Private Function GripBounds() As Rectangle
            Select Case Me.Dock
                Case DockStyle.Left
                    Return New Rectangle(Me.Width - GRIP, 0, GRIP, Me.Height)
                Case DockStyle.Right
                    Return New Rectangle(0, 0, GRIP, Me.Height)
                Case DockStyle.Top
                    Return New Rectangle(0, Me.Height - GRIP, Me.Width, GRIP)
                Case Else
                    Return New Rectangle(0, 0, Me.Width, GRIP)
            End Select
        End Function

        ''' <summary>
        ''' Shows the host when any of its panels is open, hides it otherwise.
        ''' </summary>
        Friend Sub UpdateState()
            Dim bOpen As Boolean = False
            For Each objControl As Control In Me.Controls
                If TypeOf objControl Is DockPanel AndAlso CType(objControl, DockPanel).IsOpen Then bOpen = True
            Next
            Me.Visible = bOpen
            Me.PerformLayout()
        End Sub

        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            MyBase.OnParentChanged(e)
            UpdateState()
        End Sub

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            UpdateState()
        End Sub

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            Dim colPanels As New List(Of DockPanel)
            Dim intTotal As Integer = 0
            For Each objControl As Control In Me.Controls
                If TypeOf objControl Is DockPanel AndAlso CType(objControl, DockPanel).IsOpen Then
                    Dim objPanel As DockPanel = CType(objControl, DockPanel)
                    colPanels.Add(objPanel)
                    intTotal += Math.Max(1, If(IsVertical, objPanel.DockedHeight, objPanel.DockedWidth))
                End If
            Next
            If colPanels.Count = 0 Then Return
            Dim objArea As Rectangle = Me.ClientRectangle
            Select Case Me.Dock
                Case DockStyle.Left, DockStyle.Top
                    objArea.Size = New Size(objArea.Width - If(IsVertical, GRIP, 0), objArea.Height - If(IsVertical, 0, GRIP))
                Case Else
                    objArea = New Rectangle(If(IsVertical, GRIP, 0), If(IsVertical, 0, GRIP), objArea.Width - If(IsVertical, GRIP, 0), objArea.Height - If(IsVertical, 0, GRIP))
            End Select
            Dim intLength As Integer = If(IsVertical, objArea.Height, objArea.Width) - GRIP * (colPanels.Count - 1)
            Dim intPosition As Integer = 0
            For intIndex As Integer = 0 To colPanels.Count - 1
                Dim objPanel As DockPanel = colPanels(intIndex)
                Dim intSize As Integer = intLength * Math.Max(1, If(IsVertical, objPanel.DockedHeight, objPanel.DockedWidth)) \ intTotal
                If intIndex = colPanels.Count - 1 Then intSize = intLength - intPosition + GRIP * intIndex
                If IsVertical Then
                    objPanel.Bounds = New Rectangle(objArea.Left, objArea.Top + intPosition, objArea.Width, Math.Max(0, intSize))
                Else
                    objPanel.Bounds = New Rectangle(objArea.Left + intPosition, objArea.Top, Math.Max(0, intSize), objArea.Height)
                End If
                intPosition += intSize + GRIP
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left AndAlso GripBounds().Contains(e.Location) Then
                m_bDragging = True
                m_intDragStart = If(IsVertical, Cursor.Position.X, Cursor.Position.Y)
                m_intDragSize = If(IsVertical, Me.Width, Me.Height)
                Me.Capture = True
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Me.Cursor = If(m_bDragging OrElse GripBounds().Contains(e.Location), If(IsVertical, Cursors.VSplit, Cursors.HSplit), Cursors.Default)
            If Not m_bDragging Then Return
            Dim intDelta As Integer = If(IsVertical, Cursor.Position.X, Cursor.Position.Y) - m_intDragStart
            If Me.Dock = DockStyle.Right OrElse Me.Dock = DockStyle.Bottom Then intDelta = -intDelta
            Dim intSize As Integer = Math.Max(GRIP * 4, m_intDragSize + intDelta)
            If m_intMaximumSize > 0 Then intSize = Math.Min(intSize, m_intMaximumSize)
            If IsVertical Then Me.Width = intSize Else Me.Height = intSize
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            m_bDragging = False
            Me.Capture = False
        End Sub
    End Class

    ''' <summary>
    ''' A panel in a host, with a caption showing its selected control's image and text. It is
    ''' open while any of its controls is open.
    ''' </summary>
    Public Class DockPanel
        Inherits Panel

        Private Const CAPTION As Integer = 20
        Private m_bAutoHide As Boolean
        Private m_intDockedHeight As Integer
        Private m_intDockedWidth As Integer
        Private m_objSelectedTab As DockControl

        Public Sub New()
            Me.Padding = New Padding(0, CAPTION, 0, 0)
        End Sub

        Public Property AutoHide() As Boolean
            Get
                Return m_bAutoHide
            End Get
            Set(ByVal Value As Boolean)
                m_bAutoHide = Value
            End Set
        End Property

        Public Property DockedHeight() As Integer
            Get
                Return m_intDockedHeight
            End Get
            Set(ByVal Value As Integer)
                m_intDockedHeight = Value
            End Set
        End Property

        Public Property DockedWidth() As Integer
            Get
                Return m_intDockedWidth
            End Get
            Set(ByVal Value As Integer)
                m_intDockedWidth = Value
            End Set
        End Property

        Public Property SelectedTab() As DockControl
            Get
                Return m_objSelectedTab
            End Get
            Set(ByVal Value As DockControl)
                m_objSelectedTab = Value
                If Value IsNot Nothing Then Value.BringToFront()
                Me.Invalidate()
            End Set
        End Property

        Friend ReadOnly Property IsOpen() As Boolean
            Get
                For Each objControl As Control In Me.Controls
                    If TypeOf objControl Is DockControl AndAlso CType(objControl, DockControl).m_bOpen Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Shows the panel when open, hides it otherwise, and lays out its host again.
        ''' </summary>
        Friend Sub UpdateState()
            Me.Visible = IsOpen
            If TypeOf Me.Parent Is DockHost Then CType(Me.Parent, DockHost).UpdateState()
        End Sub

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            e.Control.Dock = DockStyle.Fill
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim intLeft As Integer = 2
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, CAPTION - 1, Me.Width, CAPTION - 1)
            If m_objSelectedTab Is Nothing Then Return
            If m_objSelectedTab.TabImage IsNot Nothing Then
                e.Graphics.DrawImage(m_objSelectedTab.TabImage, 2, 2, 16, 16)
                intLeft = 20
            End If
            TextRenderer.DrawText(e.Graphics, m_objSelectedTab.Text, Me.Font, New Rectangle(intLeft, 0, Me.Width - intLeft, CAPTION - 1), SystemColors.ControlText, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End Sub
    End Class

    ''' <summary>
    ''' A dockable pane inside a panel. Close hides it; EnsureVisible shows it again in a host.
    ''' </summary>
    Public Class DockControl
        Inherits Panel

        Private m_objGuid As System.Guid
        Private m_objPrimaryControl As Control
        Private m_objTabImage As Image
        Friend m_bOpen As Boolean = True

        Public Property Guid() As System.Guid
            Get
                Return m_objGuid
            End Get
            Set(ByVal Value As System.Guid)
                m_objGuid = Value
            End Set
        End Property

        Public Property PrimaryControl() As Control
            Get
                Return m_objPrimaryControl
            End Get
            Set(ByVal Value As Control)
                m_objPrimaryControl = Value
            End Set
        End Property

        Public Property TabImage() As Image
            Get
                Return m_objTabImage
            End Get
            Set(ByVal Value As Image)
                m_objTabImage = Value
                If Me.Parent IsNot Nothing Then Me.Parent.Invalidate()
            End Set
        End Property

        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                MyBase.Text = Value
                If Me.Parent IsNot Nothing Then Me.Parent.Invalidate()
            End Set
        End Property

        Public Sub Close()
            m_bOpen = False
            Me.Visible = False
            If TypeOf Me.Parent Is DockPanel Then CType(Me.Parent, DockPanel).UpdateState()
        End Sub

        ''' <summary>
        ''' Opens the control in its panel, moving the panel into host first when it is elsewhere.
        ''' </summary>
        Public Sub EnsureVisible(ByVal host As DockHost)
            m_bOpen = True
            Me.Visible = True
            Dim objPanel As DockPanel = TryCast(Me.Parent, DockPanel)
            If objPanel Is Nothing Then Return
            If host IsNot Nothing AndAlso objPanel.Parent IsNot host Then host.Controls.Add(objPanel)
            objPanel.SelectedTab = Me
            objPanel.UpdateState()
        End Sub
    End Class

End Namespace
