' Stand-in for C1.Win.C1Command's main menu, toolbars and command dock (C1MainMenu, C1ToolBar,
' C1CommandDock), built on MenuStrip, ToolStrip and Panel.

Imports System.ComponentModel

Namespace C1.Win.C1Command

    Public Enum BorderStyleEnum
        None
    End Enum

    ''' <summary>
    ''' Border settings of a toolbar.
    ''' </summary>
    Public Class ToolBarBorder
        Private m_objDarkColor As Color = SystemColors.ControlDark
        Private m_bLeftEdge As Boolean = True
        Private m_bRightEdge As Boolean = True
        Private m_enmStyle As BorderStyleEnum = BorderStyleEnum.None

        Public Property DarkColor() As Color
            Get
                Return m_objDarkColor
            End Get
            Set(ByVal Value As Color)
                m_objDarkColor = Value
            End Set
        End Property

        Public Property LeftEdge() As Boolean
            Get
                Return m_bLeftEdge
            End Get
            Set(ByVal Value As Boolean)
                m_bLeftEdge = Value
            End Set
        End Property

        Public Property RightEdge() As Boolean
            Get
                Return m_bRightEdge
            End Get
            Set(ByVal Value As Boolean)
                m_bRightEdge = Value
            End Set
        End Property

        Public Property Style() As BorderStyleEnum
            Get
                Return m_enmStyle
            End Get
            Set(ByVal Value As BorderStyleEnum)
                m_enmStyle = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Builds menu items and toolbar buttons for links and asks their commands for their state.
    ''' </summary>
    Friend Module C1Render
        ''' <summary>True while state queries run, so idle queries do not start inside them.</summary>
        Friend m_bQuerying As Boolean

        ''' <summary>
        ''' Replaces the items with one per linked command (menu items when bMenu, else buttons at
        ''' least intMinSize square), with a separator before each delimited link.
        ''' </summary>
        Friend Sub Fill(ByVal colItems As ToolStripItemCollection, ByVal colEntries As List(Of MergeEntry), ByVal bMenu As Boolean, ByVal intMinSize As Integer)
            Clear(colItems)
            For Each objEntry As MergeEntry In colEntries
                Dim objCommand As C1Command = objEntry.Link.Command
                If objCommand Is Nothing Then Continue For
                If objEntry.Link.Delimiter Then colItems.Add(New ToolStripSeparator)
                If TypeOf objCommand Is C1CommandMdiList Then
                    If bMenu Then AddWindowItems(colItems, CType(objCommand, C1CommandMdiList))
                    Continue For
                End If
                Dim objItem As ToolStripItem
                If bMenu Then
                    objItem = New C1MenuItem
                Else
                    objItem = New ToolStripButton
                End If
                objItem.Tag = objEntry
                objCommand.m_colItems.Add(objItem)
                objCommand.UpdateItem(objItem)
                If TypeOf objCommand Is C1CommandMenu AndAlso bMenu Then
                    AddHandler CType(objItem, ToolStripMenuItem).DropDownOpening, AddressOf MenuItem_DropDownOpening
                    Fill(CType(objItem, ToolStripMenuItem).DropDownItems, objEntry.Children(), True, 0)
                Else
                    AddHandler objItem.Click, AddressOf Item_Click
                End If
                If intMinSize > 0 Then
                    Dim objSize As Size = objItem.GetPreferredSize(Size.Empty)
                    objItem.AutoSize = False
                    objItem.Size = New Size(Math.Max(objSize.Width, intMinSize), Math.Max(objSize.Height, intMinSize))
                End If
                colItems.Add(objItem)
            Next
            TidySeparators(colItems)
        End Sub

        ''' <summary>
        ''' Removes the items and detaches them from their commands.
        ''' </summary>
        Friend Sub Clear(ByVal colItems As ToolStripItemCollection)
            For Each objItem As ToolStripItem In colItems
                If TypeOf objItem.Tag Is MergeEntry Then CType(objItem.Tag, MergeEntry).Link.Command.m_colItems.Remove(objItem)
                If TypeOf objItem Is ToolStripMenuItem Then Clear(CType(objItem, ToolStripMenuItem).DropDownItems)
            Next
            colItems.Clear()
        End Sub

        ''' <summary>
        ''' One item per MDI child of the holder's form; the active one is checked. A hidden item
        ''' comes first so that the menu opens (and is filled again) even with no windows.
        ''' </summary>
        Private Sub AddWindowItems(ByVal colItems As ToolStripItemCollection, ByVal objList As C1CommandMdiList)
            colItems.Add(New ToolStripMenuItem With {.Available = False})
            If objList.m_objHolder Is Nothing OrElse objList.m_objHolder.Owner Is Nothing Then Return
            Dim objForm As Form = objList.m_objHolder.Owner.FindForm()
            If objForm Is Nothing Then Return
            Dim intNumber As Integer = 1
            For Each objChild As Form In objForm.MdiChildren
                Dim objItem As New ToolStripMenuItem(intNumber & " " & objChild.Text)
                objItem.Checked = objChild Is objForm.ActiveMdiChild
                Dim objWindow As Form = objChild
                AddHandler objItem.Click, Sub(sender As Object, e As EventArgs) objWindow.Activate()
                colItems.Add(objItem)
                intNumber += 1
            Next
        End Sub

        ''' <summary>
        ''' Asks each item's command for its state, then shows only the separators that sit between
        ''' shown items. Returns whether any item is shown.
        ''' </summary>
        Friend Function QueryItems(ByVal colItems As ToolStripItemCollection) As Boolean
            Dim bWasQuerying As Boolean = m_bQuerying
            m_bQuerying = True
            Try
                For Each objItem As ToolStripItem In New ArrayList(colItems)
                    If TypeOf objItem.Tag Is MergeEntry Then CType(objItem.Tag, MergeEntry).Link.Command.QueryState()
                    ' A submenu none of whose commands is shown is disabled.
                    If TypeOf objItem Is ToolStripMenuItem AndAlso CType(objItem, ToolStripMenuItem).HasDropDownItems AndAlso Not QueryItems(CType(objItem, ToolStripMenuItem).DropDownItems) Then objItem.Enabled = False
                Next
            Finally
                m_bQuerying = bWasQuerying
            End Try
            Return TidySeparators(colItems)
        End Function

        Private Function TidySeparators(ByVal colItems As ToolStripItemCollection) As Boolean
            Dim objPending As ToolStripItem = Nothing
            Dim bAny As Boolean = False
            For Each objItem As ToolStripItem In colItems
                If TypeOf objItem Is ToolStripSeparator Then
                    objItem.Available = False
                    If bAny Then objPending = objItem
                ElseIf objItem.Available Then
                    If objPending IsNot Nothing Then objPending.Available = True
                    objPending = Nothing
                    bAny = True
                End If
            Next
            Return bAny
        End Function

        Private Sub MenuItem_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs)
            Dim objItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Fill(objItem.DropDownItems, CType(objItem.Tag, MergeEntry).Children(), True, 0)
            QueryItems(objItem.DropDownItems)
        End Sub

        Private Sub Item_Click(ByVal sender As Object, ByVal e As EventArgs)
            CType(CType(sender, ToolStripItem).Tag, MergeEntry).Link.Command.PerformClick()
        End Sub
    End Module

    ''' <summary>
    ''' A menu item for a command. Its shortcut asks the command for its state first and runs it
    ''' only when enabled (a hidden command's shortcut still runs, as a hidden menu item's does), and
    ''' only from a shown menu of the form that has the focus; otherwise the key goes on as if the
    ''' item were not there.
    ''' </summary>
    Friend Class C1MenuItem
        Inherits ToolStripMenuItem

        Protected Overrides Function ProcessCmdKey(ByRef m As Message, ByVal keyData As Keys) As Boolean
            If keyData = Me.ShortcutKeys AndAlso keyData <> Keys.None AndAlso TypeOf Me.Tag Is MergeEntry Then
                Dim objTop As ToolStrip = Me.Owner
                While TypeOf objTop Is ToolStripDropDown AndAlso CType(objTop, ToolStripDropDown).OwnerItem IsNot Nothing
                    objTop = CType(objTop, ToolStripDropDown).OwnerItem.Owner
                End While
                If objTop Is Nothing OrElse TypeOf objTop Is ToolStripDropDown OrElse Not objTop.Visible Then Return False
                Dim objSource As Control = Control.FromChildHandle(m.HWnd)
                If objSource IsNot Nothing AndAlso objSource.TopLevelControl IsNot objTop.TopLevelControl Then Return False
                Dim objCommand As C1Command = CType(Me.Tag, MergeEntry).Link.Command
                objCommand.QueryState()
                If Not objCommand.m_bEnabled Then Return False
                objCommand.PerformClick()
                Return True
            End If
            Return MyBase.ProcessCmdKey(m, keyData)
        End Function
    End Class

    ''' <summary>
    ''' A form's menu bar. On an MDI parent it merges the active MDI child's menu bar into itself
    ''' (by the links' MergeOrder and MergeType) and hides the child's; it unmerges when the child
    ''' is no longer active.
    ''' </summary>
    Public Class C1MainMenu
        Inherits MenuStrip

        Private m_objHolder As C1CommandHolder
        Private m_colLinks As C1CommandLinks
        Private m_bCanMerge As Boolean = True
        Private m_objMdiForm As Form
        Private m_objMergedMenu As C1MainMenu
        Private m_objMergedForm As Form

        Public Sub New()
            m_colLinks = New C1CommandLinks(AddressOf Rebuild)
        End Sub

        Public Property CommandHolder() As C1CommandHolder
            Get
                Return m_objHolder
            End Get
            Set(ByVal Value As C1CommandHolder)
                m_objHolder = Value
                If Value IsNot Nothing Then WatchMdiChildren(TryCast(Value.Owner, Form))
            End Set
        End Property

        Public ReadOnly Property CommandLinks() As C1CommandLinks
            Get
                Return m_colLinks
            End Get
        End Property

        Public Property CanMerge() As Boolean
            Get
                Return m_bCanMerge
            End Get
            Set(ByVal Value As Boolean)
                m_bCanMerge = Value
            End Set
        End Property

        Private Sub Rebuild()
            C1Render.Fill(Me.Items, m_colLinks.Entries(), True, 0)
        End Sub

        ''' <summary>
        ''' On an MDI parent the menu bar is the form's main menu, so a maximized child's window
        ''' buttons show on it.
        ''' </summary>
        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            Dim objForm As Form = Me.FindForm()
            WatchMdiChildren(objForm)
            If objForm IsNot Nothing AndAlso objForm.IsMdiContainer AndAlso objForm.MainMenuStrip Is Nothing Then objForm.MainMenuStrip = Me
        End Sub

        Private Sub WatchMdiChildren(ByVal objForm As Form)
            If m_objMdiForm IsNot Nothing OrElse objForm Is Nothing OrElse Not m_bCanMerge Then Return
            m_objMdiForm = objForm
            AddHandler objForm.MdiChildActivate, AddressOf Form_MdiChildActivate
        End Sub

        Private Sub Form_MdiChildActivate(ByVal sender As Object, ByVal e As EventArgs)
            MergeChild(MergeableMenu(m_objMdiForm.ActiveMdiChild))
        End Sub

        ''' <summary>
        ''' When the merged child closes, the menu of the child still active (if another) is merged.
        ''' </summary>
        Private Sub ChildForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
            Dim objActive As Form = m_objMdiForm.ActiveMdiChild
            If objActive Is sender Then objActive = Nothing
            MergeChild(MergeableMenu(objActive))
        End Sub

        Private Shared Function MergeableMenu(ByVal objForm As Form) As C1MainMenu
            If objForm Is Nothing Then Return Nothing
            For Each objControl As Control In objForm.Controls
                If TypeOf objControl Is C1MainMenu AndAlso CType(objControl, C1MainMenu).CanMerge Then Return CType(objControl, C1MainMenu)
            Next
            Return Nothing
        End Function

        Private Sub MergeChild(ByVal objChildMenu As C1MainMenu)
            If objChildMenu Is m_objMergedMenu Then Return
            If m_objMergedMenu IsNot Nothing Then
                RemoveHandler m_objMergedForm.FormClosed, AddressOf ChildForm_FormClosed
                If Not m_objMergedMenu.IsDisposed Then m_objMergedMenu.Visible = True
                m_colLinks.SetMerged(Nothing, Nothing)
            End If
            m_objMergedMenu = objChildMenu
            If objChildMenu IsNot Nothing Then
                m_objMergedForm = objChildMenu.FindForm()
                AddHandler m_objMergedForm.FormClosed, AddressOf ChildForm_FormClosed
                m_colLinks.SetMerged(MergeEntry.Merge(m_colLinks.Own(), objChildMenu.CommandLinks.Own()), objChildMenu.CommandLinks)
                objChildMenu.Visible = False
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A toolbar of command buttons. Its commands are asked for their state when it shows and
    ''' whenever the application is idle.
    ''' </summary>
    Public Class C1ToolBar
        Inherits ToolStrip

        Private m_objHolder As C1CommandHolder
        Private m_colLinks As C1CommandLinks
        Private m_objBorder As New ToolBarBorder
        Private m_intMinButtonSize As Integer
        Private m_intLastQuery As Integer

        Public Sub New()
            MyBase.New()
            m_colLinks = New C1CommandLinks(AddressOf Rebuild)
            Me.Dock = DockStyle.None
            Me.GripStyle = ToolStripGripStyle.Hidden
            AddHandler Application.Idle, AddressOf Application_Idle
        End Sub

        Public Property CommandHolder() As C1CommandHolder
            Get
                Return m_objHolder
            End Get
            Set(ByVal Value As C1CommandHolder)
                m_objHolder = Value
            End Set
        End Property

        Public ReadOnly Property CommandLinks() As C1CommandLinks
            Get
                Return m_colLinks
            End Get
        End Property

        Public ReadOnly Property Border() As ToolBarBorder
            Get
                Return m_objBorder
            End Get
        End Property

        Public Property MinButtonSize() As Integer
            Get
                Return m_intMinButtonSize
            End Get
            Set(ByVal Value As Integer)
                m_intMinButtonSize = Value
                Rebuild()
            End Set
        End Property

        Private Sub Rebuild()
            C1Render.Fill(Me.Items, m_colLinks.Entries(), False, m_intMinButtonSize)
        End Sub

        Private Sub QueryStates()
            If Not C1Render.m_bQuerying AndAlso Not Me.IsDisposed AndAlso Me.Visible Then C1Render.QueryItems(Me.Items)
        End Sub

        ''' <summary>
        ''' Idle comes very often; the commands are asked at most four times a second.
        ''' </summary>
        Private Sub Application_Idle(ByVal sender As Object, ByVal e As EventArgs)
            If Math.Abs(Environment.TickCount - m_intLastQuery) < 250 Then Return
            m_intLastQuery = Environment.TickCount
            QueryStates()
        End Sub

        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            MyBase.OnVisibleChanged(e)
            QueryStates()
        End Sub

        ''' <summary>
        ''' Controls may be placed on the toolbar beside its buttons.
        ''' </summary>
        Protected Overrides Function CreateControlsInstance() As Control.ControlCollection
            Return New Control.ControlCollection(Me)
        End Function

        Protected Overrides Sub OnLocationChanged(ByVal e As EventArgs)
            MyBase.OnLocationChanged(e)
            If TypeOf Me.Parent Is C1CommandDock Then Me.Parent.PerformLayout()
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            If TypeOf Me.Parent Is C1CommandDock Then Me.Parent.PerformLayout()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                RemoveHandler Application.Idle, AddressOf Application_Idle
                C1Render.Clear(Me.Items)
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' The strip at the edge of a form holding its menu bar and toolbars. Docked bars stack;
    ''' undocked toolbars are placed side by side, in order of position, in a row below them, and
    ''' the dock takes the height of its contents.
    ''' </summary>
    Public Class C1CommandDock
        Inherits Panel
        Implements ISupportInitialize

        Private m_intId As Integer
        Private m_bLayingOut As Boolean

        Public Property Id() As Integer
            Get
                Return m_intId
            End Get
            Set(ByVal Value As Integer)
                m_intId = Value
            End Set
        End Property

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            If m_bLayingOut OrElse Not Me.Visible Then Return
            m_bLayingOut = True
            Try
                Dim intTop As Integer = 0
                Dim colBars As New List(Of Control)
                For Each objControl As Control In Me.Controls
                    If Not objControl.Visible Then Continue For
                    If objControl.Dock = DockStyle.None Then
                        colBars.Add(objControl)
                    Else
                        intTop = Math.Max(intTop, objControl.Bottom)
                    End If
                Next
                colBars.Sort(Function(a, b) a.Left.CompareTo(b.Left))
                Dim intLeft As Integer = 0
                Dim intBottom As Integer = intTop
                For Each objControl As Control In colBars
                    objControl.Location = New Point(intLeft, intTop)
                    intLeft += objControl.Width
                    intBottom = Math.Max(intBottom, objControl.Bottom)
                Next
                If (Me.Dock = DockStyle.Top OrElse Me.Dock = DockStyle.Bottom) AndAlso Me.Height <> intBottom Then Me.Height = intBottom
            Finally
                m_bLayingOut = False
            End Try
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
