' Stand-in for DocumentManager (namespace and control that show documents as tabs), built on
' TabControl, with a close button and a per-tab Close menu.


Namespace DocumentManager

    Public Class CloseButtonPressedEventArgs
        Inherits EventArgs

        Private m_objDocument As Document

        Friend Sub New(ByVal doc As Document)
            m_objDocument = doc
        End Sub

        ''' <summary>The document whose close button (or tab menu Close) was pressed.</summary>
        Public ReadOnly Property Document() As Document
            Get
                Return m_objDocument
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A control shown in a tab. TabStrip is the strip showing it, Nothing once removed.
    ''' </summary>
    Public Class Document
        Private m_objControl As Control
        Private m_szText As String
        Friend m_objPage As TabPage
        Friend m_objTabStrip As MdiTabStrip

        Public Sub New(ByVal control As Control, ByVal text As String)
            m_objControl = control
            m_szText = text
        End Sub

        Public ReadOnly Property Control() As Control
            Get
                Return m_objControl
            End Get
        End Property

        Public Property Text() As String
            Get
                Return m_szText
            End Get
            Set(ByVal Value As String)
                m_szText = Value
                If m_objPage IsNot Nothing Then m_objPage.Text = Value
            End Set
        End Property

        Public ReadOnly Property TabStrip() As MdiTabStrip
            Get
                Return m_objTabStrip
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A row of document tabs.
    ''' </summary>
    Public Class MdiTabStrip
        Inherits TabControl

        Friend m_colDocuments As New List(Of Document)

        Public ReadOnly Property Documents() As Document()
            Get
                Return m_colDocuments.ToArray()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Shows documents as tabs of one strip. The focused document is the one whose tab is
    ''' selected; FocusedDocumentChanged is raised when it changes. The close button, and Close on a
    ''' tab's menu (which first focuses that tab), raise CloseButtonPressed for the focused document.
    ''' </summary>
    Public Class DocumentManager
        Inherits Panel

        Private m_objStrip As New MdiTabStrip
        Private m_objCloseButton As New Label
        Private m_objFocused As Document

        Public Event FocusedDocumentChanged As EventHandler
        Public Event CloseButtonPressed(ByVal sender As Object, ByVal e As CloseButtonPressedEventArgs)

        Public Sub New()
            m_objStrip.Dock = DockStyle.Fill
            AddHandler m_objStrip.SelectedIndexChanged, AddressOf Strip_SelectedIndexChanged
            m_objStrip.ContextMenuStrip = New ContextMenuStrip
            m_objStrip.ContextMenuStrip.Items.Add("Close", Nothing, AddressOf Close_Click)
            AddHandler m_objStrip.ContextMenuStrip.Opening, AddressOf Menu_Opening
            With m_objCloseButton
                .Text = "x"
                .TextAlign = ContentAlignment.MiddleCenter
                .BorderStyle = BorderStyle.FixedSingle
                .Cursor = Cursors.Hand
                .Size = New Size(18, 18)
                .Anchor = AnchorStyles.Top Or AnchorStyles.Right
                .Visible = False
            End With
            AddHandler m_objCloseButton.Click, AddressOf Close_Click
            Me.Controls.Add(m_objCloseButton)
            Me.Controls.Add(m_objStrip)
        End Sub

        Public Property FocusedDocument() As Document
            Get
                Return m_objFocused
            End Get
            Set(ByVal Value As Document)
                If Value IsNot Nothing AndAlso Value.m_objTabStrip Is m_objStrip Then m_objStrip.SelectedTab = Value.m_objPage
                UpdateFocus()
            End Set
        End Property

        ''' <summary>The strips that hold documents (none when there are no documents).</summary>
        Public ReadOnly Property TabStrips() As List(Of MdiTabStrip)
            Get
                Dim colStrips As New List(Of MdiTabStrip)
                If m_objStrip.m_colDocuments.Count > 0 Then colStrips.Add(m_objStrip)
                Return colStrips
            End Get
        End Property

        Public Sub AddDocument(ByVal doc As Document)
            Dim objPage As New TabPage(doc.Text)
            doc.Control.Dock = DockStyle.Fill
            doc.Control.Visible = True
            objPage.Controls.Add(doc.Control)
            doc.m_objPage = objPage
            doc.m_objTabStrip = m_objStrip
            m_objStrip.m_colDocuments.Add(doc)
            m_objStrip.TabPages.Add(objPage)
            UpdateFocus()
        End Sub

        ''' <summary>
        ''' Removes the document's tab; its control is hidden and taken out of the tab but not
        ''' disposed.
        ''' </summary>
        Public Sub RemoveDocument(ByVal doc As Document)
            If doc.m_objTabStrip IsNot m_objStrip Then Return
            Dim objPage As TabPage = doc.m_objPage
            m_objStrip.m_colDocuments.Remove(doc)
            doc.m_objPage = Nothing
            doc.m_objTabStrip = Nothing
            doc.Control.Visible = False
            m_objStrip.TabPages.Remove(objPage)
            objPage.Controls.Remove(doc.Control)
            objPage.Dispose()
            If m_objStrip.SelectedTab Is Nothing AndAlso m_objStrip.TabPages.Count > 0 Then m_objStrip.SelectedIndex = 0
            UpdateFocus()
        End Sub

        ''' <summary>
        ''' Takes the document of the selected tab as focused and tells when that changed.
        ''' </summary>
        Private Sub UpdateFocus()
            Dim objFocused As Document = Nothing
            For Each objDocument As Document In m_objStrip.m_colDocuments
                If objDocument.m_objPage Is m_objStrip.SelectedTab Then objFocused = objDocument
            Next
            m_objCloseButton.Location = New Point(Me.Width - m_objCloseButton.Width - 2, 1)
            m_objCloseButton.Visible = m_objStrip.m_colDocuments.Count > 0
            m_objCloseButton.BringToFront()
            If objFocused Is m_objFocused Then Return
            m_objFocused = objFocused
            RaiseEvent FocusedDocumentChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub Strip_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            UpdateFocus()
        End Sub

        ''' <summary>
        ''' The tab menu opens only over a tab, and focuses that tab.
        ''' </summary>
        Private Sub Menu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            Dim objPoint As Point = m_objStrip.PointToClient(Cursor.Position)
            For intIndex As Integer = 0 To m_objStrip.TabCount - 1
                If m_objStrip.GetTabRect(intIndex).Contains(objPoint) Then
                    m_objStrip.SelectedIndex = intIndex
                    UpdateFocus()
                    e.Cancel = False
                    Return
                End If
            Next
            e.Cancel = True
        End Sub

        Private Sub Close_Click(ByVal sender As Object, ByVal e As EventArgs)
            If m_objFocused IsNot Nothing Then RaiseEvent CloseButtonPressed(Me, New CloseButtonPressedEventArgs(m_objFocused))
        End Sub
    End Class

End Namespace
