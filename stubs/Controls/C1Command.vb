' Stand-in for C1.Win.C1Command: commands, command links and the command holder. The menus and
' toolbars that show them (C1CommandBars.vb) are built on MenuStrip, ToolStrip and ContextMenuStrip.

Imports System.ComponentModel

Namespace C1.Win.C1Command

    Public Class ClickEventArgs
        Inherits EventArgs

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Asks a command's handler for its state; arrives filled with the current state.
    ''' </summary>
    Public Class CommandStateQueryEventArgs
        Inherits EventArgs

        Private m_bEnabled As Boolean
        Private m_bVisible As Boolean

        Friend Sub New(ByVal bEnabled As Boolean, ByVal bVisible As Boolean)
            m_bEnabled = bEnabled
            m_bVisible = bVisible
        End Sub

        Public Property Enabled() As Boolean
            Get
                Return m_bEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_bEnabled = Value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_bVisible
            End Get
            Set(ByVal Value As Boolean)
                m_bVisible = Value
            End Set
        End Property
    End Class

    Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As ClickEventArgs)
    Public Delegate Sub CommandStateQueryEventHandler(ByVal sender As Object, ByVal e As CommandStateQueryEventArgs)

    ''' <summary>
    ''' An action with a text, image and shortcut, shown by every menu item and toolbar button
    ''' linked to it. CommandStateQuery runs before it is shown; Click runs when it is chosen.
    ''' </summary>
    Public Class C1Command
        Inherits Component

        Private m_szName As String = ""
        Private m_szText As String = ""
        Private m_objImage As Image
        Private m_enmShortcut As Shortcut = Shortcut.None
        Private m_szCategory As String = ""
        Private m_bVisible As Boolean = True
        Private m_bChecked As Boolean
        Private m_bCheckAutoToggle As Boolean
        Private m_bDropDown As Boolean
        Friend m_bEnabled As Boolean = True
        Friend m_objHolder As C1CommandHolder
        ''' <summary>Menu items and toolbar buttons now showing this command.</summary>
        Friend m_colItems As New List(Of ToolStripItem)

        Public Event Click As ClickEventHandler
        Public Event CommandStateQuery As CommandStateQueryEventHandler

        Public Property Name() As String
            Get
                Return m_szName
            End Get
            Set(ByVal Value As String)
                m_szName = Value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return m_szText
            End Get
            Set(ByVal Value As String)
                m_szText = Value
                UpdateItems()
            End Set
        End Property

        Public Property Image() As Image
            Get
                Return m_objImage
            End Get
            Set(ByVal Value As Image)
                m_objImage = Value
                UpdateItems()
            End Set
        End Property

        Public Property Shortcut() As Shortcut
            Get
                Return m_enmShortcut
            End Get
            Set(ByVal Value As Shortcut)
                m_enmShortcut = Value
                UpdateItems()
            End Set
        End Property

        Public Property Category() As String
            Get
                Return m_szCategory
            End Get
            Set(ByVal Value As String)
                m_szCategory = Value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_bVisible
            End Get
            Set(ByVal Value As Boolean)
                m_bVisible = Value
                UpdateItems()
            End Set
        End Property

        Public Property Checked() As Boolean
            Get
                Return m_bChecked
            End Get
            Set(ByVal Value As Boolean)
                m_bChecked = Value
                UpdateItems()
            End Set
        End Property

        ''' <summary>When True, each click flips Checked before Click is raised.</summary>
        Public Property CheckAutoToggle() As Boolean
            Get
                Return m_bCheckAutoToggle
            End Get
            Set(ByVal Value As Boolean)
                m_bCheckAutoToggle = Value
            End Set
        End Property

        Public Property DropDown() As Boolean
            Get
                Return m_bDropDown
            End Get
            Set(ByVal Value As Boolean)
                m_bDropDown = Value
            End Set
        End Property

        Public Sub PerformClick()
            If m_bCheckAutoToggle Then Me.Checked = Not m_bChecked
            RaiseEvent Click(Me, New ClickEventArgs)
        End Sub

        ''' <summary>
        ''' Raises CommandStateQuery with the current state and keeps the answer.
        ''' </summary>
        Friend Sub QueryState()
            Dim objArgs As New CommandStateQueryEventArgs(m_bEnabled, m_bVisible)
            RaiseEvent CommandStateQuery(Me, objArgs)
            m_bEnabled = objArgs.Enabled
            m_bVisible = objArgs.Visible
            UpdateItems()
        End Sub

        Friend Sub UpdateItems()
            For Each objItem As ToolStripItem In m_colItems.ToArray()
                UpdateItem(objItem)
            Next
        End Sub

        ''' <summary>
        ''' Copies the state to one item (changing only what differs); a link's own text, when set,
        ''' is shown instead.
        ''' </summary>
        Friend Sub UpdateItem(ByVal objItem As ToolStripItem)
            Dim objLink As C1CommandLink = CType(objItem.Tag, MergeEntry).Link
            Dim szText As String = If(objLink.Text <> "", objLink.Text, m_szText)
            If objItem.Text <> szText Then objItem.Text = szText
            If objItem.Image IsNot m_objImage Then objItem.Image = m_objImage
            If objItem.Enabled <> m_bEnabled Then objItem.Enabled = m_bEnabled
            If objItem.Available <> m_bVisible Then objItem.Available = m_bVisible
            If TypeOf objItem Is ToolStripMenuItem Then
                With CType(objItem, ToolStripMenuItem)
                    If .Checked <> m_bChecked Then .Checked = m_bChecked
                    If .ShortcutKeys <> CType(m_enmShortcut, Keys) Then .ShortcutKeys = CType(m_enmShortcut, Keys)
                End With
            ElseIf TypeOf objItem Is ToolStripButton Then
                With CType(objItem, ToolStripButton)
                    If .Checked <> m_bChecked Then .Checked = m_bChecked
                    If .ToolTipText <> szText.Replace("&", "") Then .ToolTipText = szText.Replace("&", "")
                    Dim enmStyle As ToolStripItemDisplayStyle = If(m_objImage Is Nothing, ToolStripItemDisplayStyle.Text, ToolStripItemDisplayStyle.Image)
                    If .DisplayStyle <> enmStyle Then .DisplayStyle = enmStyle
                End With
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A command that opens a submenu of command links.
    ''' </summary>
    Public Class C1CommandMenu
        Inherits C1Command

        Private m_colLinks As C1CommandLinks

        Public Sub New()
            m_colLinks = New C1CommandLinks(AddressOf OnLinksChanged)
        End Sub

        Public ReadOnly Property CommandLinks() As C1CommandLinks
            Get
                Return m_colLinks
            End Get
        End Property

        Friend Overridable Sub OnLinksChanged()
            For Each objItem As ToolStripItem In m_colItems.ToArray()
                If TypeOf objItem Is ToolStripMenuItem Then
                    C1Render.Fill(CType(objItem, ToolStripMenuItem).DropDownItems, CType(objItem.Tag, MergeEntry).Children(), True, 0)
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A menu shown when a control it is attached to (C1CommandHolder.SetC1ContextMenu) is
    ''' right-clicked.
    ''' </summary>
    Public Class C1ContextMenu
        Inherits C1CommandMenu

        Private m_objStrip As ContextMenuStrip

        Friend ReadOnly Property Strip() As ContextMenuStrip
            Get
                If m_objStrip Is Nothing Then
                    m_objStrip = New ContextMenuStrip
                    AddHandler m_objStrip.Opening, AddressOf Strip_Opening
                    OnLinksChanged()
                End If
                Return m_objStrip
            End Get
        End Property

        Friend Overrides Sub OnLinksChanged()
            If m_objStrip IsNot Nothing Then C1Render.Fill(m_objStrip.Items, CommandLinks.Entries(), True, 0)
        End Sub

        Private Sub Strip_Opening(ByVal sender As Object, ByVal e As CancelEventArgs)
            C1Render.Fill(m_objStrip.Items, CommandLinks.Entries(), True, 0)
            e.Cancel = Not C1Render.QueryItems(m_objStrip.Items)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso m_objStrip IsNot Nothing Then
                C1Render.Clear(m_objStrip.Items)
                m_objStrip.Dispose()
                m_objStrip = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' Stands for the list of the owner form's MDI child windows; each shows as an item that
    ''' activates its window.
    ''' </summary>
    Public Class C1CommandMdiList
        Inherits C1Command
    End Class

    ''' <summary>
    ''' A command that stands for a control.
    ''' </summary>
    Public Class C1CommandControl
        Inherits C1Command
    End Class

    ''' <summary>
    ''' Places a command in a menu, toolbar or context menu.
    ''' </summary>
    Public Class C1CommandLink
        Private m_objCommand As C1Command
        Private m_bDelimiter As Boolean
        Private m_intMergeOrder As Integer
        Private m_enmMergeType As MenuMerge = MenuMerge.Add
        Private m_szText As String = ""
        ''' <summary>The link collections this link is in.</summary>
        Friend m_colOwners As New List(Of C1CommandLinks)

        Public Property Command() As C1Command
            Get
                Return m_objCommand
            End Get
            Set(ByVal Value As C1Command)
                m_objCommand = Value
                Changed()
            End Set
        End Property

        ''' <summary>When True, a separator goes before the link.</summary>
        Public Property Delimiter() As Boolean
            Get
                Return m_bDelimiter
            End Get
            Set(ByVal Value As Boolean)
                m_bDelimiter = Value
                Changed()
            End Set
        End Property

        Public Property MergeOrder() As Integer
            Get
                Return m_intMergeOrder
            End Get
            Set(ByVal Value As Integer)
                m_intMergeOrder = Value
            End Set
        End Property

        Public Property MergeType() As MenuMerge
            Get
                Return m_enmMergeType
            End Get
            Set(ByVal Value As MenuMerge)
                m_enmMergeType = Value
            End Set
        End Property

        ''' <summary>Text shown instead of the command's text; empty for the command's text.</summary>
        Public Property Text() As String
            Get
                Return m_szText
            End Get
            Set(ByVal Value As String)
                m_szText = If(Value, "")
                Changed()
            End Set
        End Property

        Private Sub Changed()
            For Each objOwner As C1CommandLinks In m_colOwners.ToArray()
                objOwner.NotifyChanged()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The links of a menu, toolbar or context menu. After a merge it shows the merged links
    ''' until unmerged.
    ''' </summary>
    Public Class C1CommandLinks
        Private m_colLinks As New List(Of C1CommandLink)
        Private m_colMerged As List(Of MergeEntry)
        Private m_objMergedFrom As C1CommandLinks
        Private m_objChanged As Action

        Friend Sub New(ByVal objChanged As Action)
            m_objChanged = objChanged
        End Sub

        Public Function Add(ByVal link As C1CommandLink) As Integer
            m_colLinks.Add(link)
            link.m_colOwners.Add(Me)
            NotifyChanged()
            Return m_colLinks.Count - 1
        End Function

        Public Sub AddRange(ByVal links As C1CommandLink())
            For Each objLink As C1CommandLink In links
                m_colLinks.Add(objLink)
                objLink.m_colOwners.Add(Me)
            Next
            NotifyChanged()
        End Sub

        Friend Sub NotifyChanged()
            If m_objChanged IsNot Nothing Then m_objChanged()
        End Sub

        ''' <summary>The links as added, one entry each.</summary>
        Friend Function Own() As List(Of MergeEntry)
            Dim colEntries As New List(Of MergeEntry)
            For Each objLink As C1CommandLink In m_colLinks
                colEntries.Add(New MergeEntry(objLink))
            Next
            Return colEntries
        End Function

        ''' <summary>What is shown: the merged links when merged, else the own links.</summary>
        Friend Function Entries() As List(Of MergeEntry)
            If m_colMerged IsNot Nothing Then Return m_colMerged
            Return Own()
        End Function

        Friend ReadOnly Property MergedFrom() As C1CommandLinks
            Get
                Return m_objMergedFrom
            End Get
        End Property

        Friend Sub SetMerged(ByVal colMerged As List(Of MergeEntry), ByVal objFrom As C1CommandLinks)
            m_colMerged = colMerged
            m_objMergedFrom = objFrom
            NotifyChanged()
        End Sub
    End Class

    ''' <summary>
    ''' One shown link; after a MergeItems merge of two menus it carries the merged submenu.
    ''' </summary>
    Friend Class MergeEntry
        Public Link As C1CommandLink
        Public SubEntries As List(Of MergeEntry)

        Public Sub New(ByVal objLink As C1CommandLink)
            Link = objLink
        End Sub

        Public Function Children() As List(Of MergeEntry)
            If SubEntries IsNot Nothing Then Return SubEntries
            Dim objMenu As C1CommandMenu = TryCast(Link.Command, C1CommandMenu)
            If objMenu Is Nothing Then Return New List(Of MergeEntry)
            Return objMenu.CommandLinks.Entries()
        End Function

        ''' <summary>
        ''' Merges colB into colA by MergeOrder and MergeType: MergeItems joins two submenus of the
        ''' same order, Replace takes the place of the link of the same order, Remove is left out,
        ''' Add goes after the links of lower or equal order.
        ''' </summary>
        Public Shared Function Merge(ByVal colA As List(Of MergeEntry), ByVal colB As List(Of MergeEntry)) As List(Of MergeEntry)
            Dim colResult As New List(Of MergeEntry)(colA)
            For Each objB As MergeEntry In colB
                Dim intMatch As Integer = colResult.FindIndex(Function(x) x.Link.MergeOrder = objB.Link.MergeOrder)
                Select Case objB.Link.MergeType
                    Case MenuMerge.Remove
                        Continue For
                    Case MenuMerge.Replace
                        If intMatch >= 0 Then
                            colResult(intMatch) = objB
                            Continue For
                        End If
                    Case MenuMerge.MergeItems
                        If intMatch >= 0 AndAlso TypeOf colResult(intMatch).Link.Command Is C1CommandMenu AndAlso TypeOf objB.Link.Command Is C1CommandMenu Then
                            Dim objMerged As New MergeEntry(colResult(intMatch).Link)
                            objMerged.SubEntries = Merge(colResult(intMatch).Children(), objB.Children())
                            colResult(intMatch) = objMerged
                            Continue For
                        End If
                End Select
                Dim intIndex As Integer = colResult.Count
                While intIndex > 0 AndAlso colResult(intIndex - 1).Link.MergeOrder > objB.Link.MergeOrder
                    intIndex -= 1
                End While
                colResult.Insert(intIndex, objB)
            Next
            Return colResult
        End Function
    End Class

    ''' <summary>
    ''' The commands of a holder.
    ''' </summary>
    Public Class C1Commands
        Private m_objHolder As C1CommandHolder
        Private m_colCommands As New List(Of C1Command)

        Friend Sub New(ByVal objHolder As C1CommandHolder)
            m_objHolder = objHolder
        End Sub

        Public Function Add(ByVal command As C1Command) As Integer
            command.m_objHolder = m_objHolder
            m_colCommands.Add(command)
            Return m_colCommands.Count - 1
        End Function
    End Class

    ''' <summary>
    ''' Holds the commands of a form or control, attaches context menus to controls and merges
    ''' link collections.
    ''' </summary>
    Public Class C1CommandHolder
        Inherits Component
        Implements ISupportInitialize

        Private m_colCommands As C1Commands
        Private m_objOwner As Control
        Private m_bSmoothImages As Boolean = True
        Private m_bStateUpdateOnIdle As Boolean

        Public Sub New()
            m_colCommands = New C1Commands(Me)
        End Sub

        Public ReadOnly Property Commands() As C1Commands
            Get
                Return m_colCommands
            End Get
        End Property

        Public Property Owner() As Control
            Get
                Return m_objOwner
            End Get
            Set(ByVal Value As Control)
                m_objOwner = Value
            End Set
        End Property

        Public Property SmoothImages() As Boolean
            Get
                Return m_bSmoothImages
            End Get
            Set(ByVal Value As Boolean)
                m_bSmoothImages = Value
            End Set
        End Property

        Public Property StateUpdateOnIdle() As Boolean
            Get
                Return m_bStateUpdateOnIdle
            End Get
            Set(ByVal Value As Boolean)
                m_bStateUpdateOnIdle = Value
            End Set
        End Property

        Public Sub SetC1ContextMenu(ByVal control As Control, ByVal menu As C1ContextMenu)
            control.ContextMenuStrip = If(menu Is Nothing, Nothing, menu.Strip)
        End Sub

        ''' <summary>
        ''' Makes target show links1 merged with links2 (see MergeEntry.Merge).
        ''' </summary>
        Public Sub MergeCommandLinks(ByVal target As C1CommandLinks, ByVal links1 As C1CommandLinks, ByVal links2 As C1CommandLinks)
            target.SetMerged(MergeEntry.Merge(links1.Own(), links2.Own()), links2)
        End Sub

        ''' <summary>
        ''' Takes links2's links out of target again: target shows its own links.
        ''' </summary>
        Public Sub UnmergeCommandLinks(ByVal target As C1CommandLinks, ByVal links1 As C1CommandLinks, ByVal links2 As C1CommandLinks)
            If target.MergedFrom Is links2 Then target.SetMerged(Nothing, Nothing)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
