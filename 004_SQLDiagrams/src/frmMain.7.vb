' Handles the main window's Edit, View, Diagram and Help menu commands for a tree of servers,
' databases, database objects and saved diagrams. Each CommandStateQuery handler decides whether
' its item is shown or enabled. It looks at the global project g_objProject and at the
' TreeViewNodeContainer in the Tag of the first selected tree node, and the click handlers act on
' that same node. Opening a relationships diagram builds a ctlDoc_Diagram_Relationships control,
' wraps it in a DocumentManager.Document, hosts it in an MDI child form and stores the document on
' the node's container, so a later open of that node only refocuses it. mnuView_Open_Click routes
' work to the relationships handler through PerformClick, first setting the shared flag
' m_bFlag_AddRelatioships for object nodes; the relationships handler resets that flag to True
' when it finishes.
Imports System.IO          'Streams.
Imports System.Text        'Encodings.

Imports SQLDiagrams_Class_Library
Imports SQLDiagrams_Class_Library.GUI
Imports SQLDiagrams_Class_Library.Diagrams
Imports SQLDiagrams_Class_Library.Diagrams.ERM   'Namespace for shapes.
Imports SQLDiagrams_Class_Library.Database.Servers
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects

Imports SQLDiagrams.ErrorHandlerHelper   'Friend methods RaiseError(...).

Imports Infragistics.Win.UltraWinTree

Imports Aldeno.ERM


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Relationships can be added to document automatically.


#Region " Edit Menu and Toolbar Items "

    'Edit - Delete.
    Private Sub mnuEdit_Delete_CommandStateQuery(ByVal sender As Object, _
                 ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuEdit_Delete.CommandStateQuery
        Try
            'Change menu item text depending on object type(s) selected.
            mnuEdit_Delete.Text = "Delete"
            ' The text is reset to "Delete" on every query so a label chosen for an earlier
            ' selection does not stay. With no project the item is hidden. With a project but no
            ' selection, the visible and enabled state arrive unchanged.
            If (Not IsNothing(g_objProject)) Then
                If (Me.TreeView.SelectedNodes.Count > 0) Then
                    e.Visible = True
                    e.Enabled = True

                    Dim objNodeContainer As TreeViewNodeContainer
                    ' Only the first selected node is examined. If its Tag is Nothing or not a
                    ' TreeViewNodeContainer, reading NodeType throws, and the Catch reports it
                    ' through RaiseError instead of changing the item.
                    objNodeContainer = Me.TreeView.SelectedNodes.Item(0).Tag

                    ' Server groups, servers and diagrams get their own label, and root nodes and
                    ' every other node type hide the item. For example, selecting a SERVER node
                    ' shows "Remove Server".
                    Select Case objNodeContainer.NodeType
                        Case TREEVIEW_NODE_TYPE.SERVERS_ROOT
                            e.Visible = False
                        Case TREEVIEW_NODE_TYPE.SERVERS_GROUP
                            mnuEdit_Delete.Text = "Delete Servers Group"
                        Case TREEVIEW_NODE_TYPE.SERVERS_GROUPS
                            e.Visible = False
                        Case TREEVIEW_NODE_TYPE.SERVER
                            mnuEdit_Delete.Text = "Remove Server"
                        Case TREEVIEW_NODE_TYPE.DIAGRAM
                            mnuEdit_Delete.Text = "Remove Diagram"
                        Case Else
                            e.Visible = False
                    End Select
                End If
            Else
                e.Visible = False
            End If
        Catch ex As Exception

            ' RaiseError is given only the form and handler names; the caught exception itself is
            ' not passed on.
            RaiseError(Me.Name, "mnuEdit_Delete_CommandStateQuery", "", "")

        End Try
    End Sub

#End Region

#Region " View Menu and Toolbar Items "

    ''' <summary>
    ''' Decides whether View Refresh is offered. It is shown only for server, server-groups and
    ''' database-object nodes, and is hidden when no project is loaded.
    ''' </summary>
    Private Sub mnuView_Refresh_CommandStateQuery(ByVal sender As Object, _
                          ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuView_Refresh.CommandStateQuery
        Try
            If (Not IsNothing(g_objProject)) Then
                If (Me.TreeView.SelectedNodes.Count > 0) Then
                    ' Visible starts False and only the Select below turns it on; Enabled is set
                    ' True first so that whenever the item shows it can be clicked.
                    e.Visible = False
                    e.Enabled = True

                    Dim objNodeContainer As TreeViewNodeContainer
                    objNodeContainer = Me.TreeView.SelectedNodes.Item(0).Tag

                    Select Case objNodeContainer.NodeType
                        Case TREEVIEW_NODE_TYPE.SERVER, TREEVIEW_NODE_TYPE.SERVERS_GROUPS, TREEVIEW_NODE_TYPE.OBJECT
                            e.Visible = True
                        Case Else : 'Do nothing.
                    End Select
                End If
            Else
                e.Visible = False
            End If
        Catch ex As Exception

            RaiseError(Me.Name, "mnuView_Refresh_CommandStateQuery", "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Decides whether View Open is offered: for any diagram node, and for object nodes under a
    ''' Microsoft SQL Server parent whose contained object is one of the listed SQL2k object types.
    ''' Enabled is never changed here.
    ''' </summary>
    Private Sub mnuView_Open_CommandStateQuery(ByVal sender As Object, _
                                               ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuView_Open.CommandStateQuery
        Try
            If (Not IsNothing(g_objProject)) Then
                If (Me.TreeView.SelectedNodes.Count > 0) Then
                    e.Visible = False

                    Dim objNodeContainer As TreeViewNodeContainer
                    objNodeContainer = Me.TreeView.SelectedNodes.Item(0).Tag

                    Dim objContainedObject As ITreeViewNodeContainable
                    Select Case objNodeContainer.NodeType
                        Case TREEVIEW_NODE_TYPE.DIAGRAM
                            e.Visible = True
                        Case TREEVIEW_NODE_TYPE.OBJECT
                            objContainedObject = objNodeContainer.ContainedObject
                            If (Not IsNothing(objContainedObject)) Then
                                ' Object nodes under any other server type stay hidden, because
                                ' only this branch can set Visible. For example, an OBJECT_TABLE
                                ' under SERVER_TYPE.MS_SQL_SERVER shows the item, while the same
                                ' node type under another server type does not.
                                If (objNodeContainer.ParentServerType = SERVER_TYPE.MS_SQL_SERVER) Then
                                    ' Any SQL2k node type not listed here leaves Visible at the
                                    ' False set above.
                                    Select Case objContainedObject.NodeType
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_TABLE
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_VIEW
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_STOREDPROCEDURE
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_FUNCTION
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_TABLE_FUNCTION
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_SCALAR_FUNCTION
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_TRIGGER
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_EXTENDED_PROPERTY
                                            e.Visible = True
                                    End Select
                                End If
                            End If
                        Case Else : 'Do nothing.
                    End Select
                End If
            Else
                e.Visible = False
            End If
        Catch ex As Exception

            RaiseError(Me.Name, "mnuView_Open_CommandStateQuery", "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Decides whether the relationships-diagram item is offered. Both Enabled and Visible start
    ''' False whenever a node is selected, and they are switched on together only for qualifying
    ''' diagram and object nodes.
    ''' </summary>
    Private Sub mnuView_OpenRelationshipsDiagram_CommandStateQuery(ByVal sender As Object, _
                               ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuView_OpenRelationshipsDiagram.CommandStateQuery
        Try
            If (Not IsNothing(g_objProject)) Then
                If (Me.TreeView.SelectedNodes.Count > 0) Then
                    e.Enabled = False
                    e.Visible = False

                    Dim objNodeContainer As TreeViewNodeContainer
                    objNodeContainer = Me.TreeView.SelectedNodes.Item(0).Tag

                    Dim objContainedObject As ITreeViewNodeContainable
                    Select Case objNodeContainer.NodeType
                        Case TREEVIEW_NODE_TYPE.DIAGRAM
                            objContainedObject = objNodeContainer.ContainedObject
                            ' A diagram node qualifies only when it holds a contained object, its
                            ' parent server is Microsoft SQL Server, and that object's NodeType
                            ' matches DIAGRAM_TYPE.ERM.
                            If (Not IsNothing(objContainedObject)) Then
                                If (objNodeContainer.ParentServerType = SERVER_TYPE.MS_SQL_SERVER) Then
                                    Select Case objContainedObject.NodeType
                                        Case DIAGRAM_TYPE.ERM
                                            e.Enabled = True
                                            e.Visible = True
                                        Case Else : 'Do nothing.
                                    End Select
                                End If
                            End If
                        Case TREEVIEW_NODE_TYPE.OBJECT
                            objContainedObject = objNodeContainer.ContainedObject
                            If (Not IsNothing(objContainedObject)) Then
                                If (objNodeContainer.ParentServerType = SERVER_TYPE.MS_SQL_SERVER) Then
                                    ' Object nodes qualify for the same SQL2k object types as View
                                    ' Open; anything else keeps the item disabled and hidden.
                                    Select Case objContainedObject.NodeType
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_TABLE
                                            e.Enabled = True
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_VIEW
                                            e.Enabled = True
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_STOREDPROCEDURE
                                            e.Enabled = True
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_FUNCTION
                                            e.Enabled = True
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_TABLE_FUNCTION
                                            e.Enabled = True
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_SCALAR_FUNCTION
                                            e.Enabled = True
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_TRIGGER
                                            e.Enabled = True
                                            e.Visible = True
                                        Case SQL2k.TREEVIEW_NODE_TYPE.OBJECT_EXTENDED_PROPERTY
                                            e.Enabled = True
                                            e.Visible = True
                                        Case Else : 'Do nothing
                                    End Select
                                End If
                            End If
                        Case Else : 'Do nothing.
                    End Select
                End If
            Else
                ' With no project loaded only Visible is cleared; Enabled keeps whatever value the
                ' event carried.
                e.Visible = False
            End If

        Catch ex As Exception

            RaiseError(Me.Name, "mnuView_OpenRelationshipsDiagram_CommandStateQuery", "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected diagram or database object as a relationships diagram in a new MDI child,
    ''' or focuses the document already open for that node. Callers are the menu itself and
    ''' mnuView_Open_Click through PerformClick.
    ''' </summary>
    Private Sub mnuView_OpenRelationshipsDiagram_Click(ByVal sender As System.Object, _
           ByVal e As C1.Win.C1Command.ClickEventArgs) _
            Handles mnuView_OpenRelationshipsDiagram.Click
        Dim objParentServerGroupNode As UltraTreeNode
        Dim strDatabase As String
        Dim strName As String
        Dim strServer As String
        Dim objParentDatabaseNode As UltraTreeNode
        Dim objDiagramCtl As ctlDoc_Diagram_Relationships
        Dim objDocument As DocumentManager.Document
        Dim objDiagramForm As frmMDIDiagram_Relationships
        Dim objNodeContainer As TreeViewNodeContainer
        Try
            ' Only the first selected node is used. With nothing selected, Item(0) throws and the
            ' Catch reports it.
            objNodeContainer = Me.TreeView.SelectedNodes.Item(0).Tag
            If (Not IsNothing(objNodeContainer)) Then
                ' A stored document whose TabStrip is Nothing is treated as closed, so a new one
                ' is built. Otherwise the Else branch at the end only refocuses the existing
                ' document.
                If (IsNothing(objNodeContainer.MDIDocument) OrElse _
                    IsNothing(objNodeContainer.MDIDocument.TabStrip)) Then
                    ' The server and database names come from the nearest database ancestor. Its
                    ' container holds a Server, whose ServerName and DatabaseName feed both the
                    ' new control and the window title.
                    objParentDatabaseNode = General.MyHelper.GetParentDatabaseNode(Me.TreeView.SelectedNodes(0))
                    If (Not IsNothing(objParentDatabaseNode)) Then
                        Dim objServer As Server
                        objServer = CType(objParentDatabaseNode.Tag, TreeViewNodeContainer).ContainedObject
                        If (Not IsNothing(objServer)) Then
                            strServer = objServer.ServerName
                            strDatabase = objServer.DatabaseName
                            ' strName is the selected node's display text; only the object-node
                            ' title uses it.
                            strName = Me.TreeView.SelectedNodes.Item(0).Text

                            objParentServerGroupNode = General.MyHelper. _
                                GetParentServerGroupNode(objParentDatabaseNode)
                        End If
                    End If
                    ' If no database ancestor, Server or server group was found,
                    ' objParentServerGroupNode stays Nothing and nothing opens. The Finally block
                    ' still resets the flag and the cursor.
                    If (Not IsNothing(objParentServerGroupNode)) Then
                        'New Diagram Document which contains form and control.
                        objDiagramCtl = New ctlDoc_Diagram_Relationships _
                                              (Me.TreeView.Nodes(0), _
                                               objParentServerGroupNode, _
                                               Me.TreeView.SelectedNodes(0), _
                                               strServer, strDatabase, Nothing)
                        ' The main form subscribes to the control's overview, code-preview,
                        ' code-preview-change and progress events, so the diagram's own handlers
                        ' here are reached through these.
                        AddHandler objDiagramCtl.DiagramOverviewToggled, AddressOf DiagramOverviewToggled
                        AddHandler objDiagramCtl.CodePreviewToggled, AddressOf CodePreviewToggled
                        AddHandler objDiagramCtl.CodePreviewChanged, AddressOf CodePreviewChanged
                        AddHandler objDiagramCtl.ProgressChanged, AddressOf OnProgressChanged
                        ' The document starts with empty text and later branches append to it. For
                        ' example, server "SRV", database "Sales" and diagram "Orders" give
                        ' "Diagram - SRV.Sales.Orders".
                        objDocument = New DocumentManager.Document(objDiagramCtl, "")
                        Me.DocumentManager.AddDocument(objDocument)
                        Me.DocumentManager.FocusedDocument = objDocument

                        'Diagram Form.
                        objDiagramForm = New frmMDIDiagram_Relationships(objDiagramCtl)
                        With objDiagramForm
                            ' MdiParent is set before Show so the form opens inside the main
                            ' window rather than as a separate top-level window.
                            .MdiParent = Me

                            'CommandLinks. Unmerge required to prevent Exception due 
                            'to possible multiple layout toolbar creation.
                            Me.C1CommandHolder. _
                                UnmergeCommandLinks(Me.C1ToolBar_Diagram.CommandLinks, _
                                                    Me.C1ToolBar_Diagram.CommandLinks, _
                                                    .C1ToolBar_Diagram_Layout.CommandLinks)
                            ' The new form's layout-toolbar links are merged into the main
                            ' window's C1ToolBar_Diagram. The form's own layout toolbar is then
                            ' hidden, so those commands appear once, on the main toolbar at the
                            ' fixed point (171, 26).
                            Me.C1CommandHolder. _
                                MergeCommandLinks(Me.C1ToolBar_Diagram.CommandLinks, _
                                                  Me.C1ToolBar_Diagram.CommandLinks, _
                                                  .C1ToolBar_Diagram_Layout.CommandLinks)
                            Me.C1ToolBar_Diagram.Visible = True
                            Me.C1ToolBar_Diagram.Location = New Point(171, 26)
                            .C1ToolBar_Diagram_Layout.Hide()

                            .Show()
                        End With
                        ' The main form's MdiChildClosing handler is attached to the child's
                        ' Closing event, so closing the window runs that shared handler.
                        AddHandler objDiagramForm.Closing, AddressOf frmMain_MdiChildClosing
                        With objDiagramCtl
                            ' The control's own main menu is hidden while it is hosted in this MDI
                            ' child.
                            .C1MainMenu1.Hide()
                        End With

                        'Open existing or add diagram.
                        objNodeContainer = Me.TreeView.SelectedNodes.Item(0).Tag
                        If (Not IsNothing(objNodeContainer)) Then
                            ' Storing the document on the node container is what sends the next
                            ' open of this node to the refocus branch instead of creating a second
                            ' window.
                            objNodeContainer.MDIDocument = objDocument

                            Select Case objNodeContainer.NodeType
                                Case TREEVIEW_NODE_TYPE.DIAGRAM
                                    'Existing diagram, Refresh model.
                                    With objDiagramCtl
                                        ' The model is refreshed and then suspended while the
                                        ' diagram loads from XML and is renamed, and it is resumed
                                        ' and refreshed once after loading.
                                        .ERMDiagram.ResumeModel()
                                        .ERMDiagram.Refresh()
                                        .ERMDiagram.SuspendModel()

                                        'Load diagram.
                                        Dim objDiagramObject As DiagramObject
                                        objDiagramObject = objNodeContainer.ContainedObject
                                        ' The saved diagram is rebuilt from the SerializedXML held
                                        ' by the DiagramObject in the node's container.
                                        .OpenDiagramFromXML(objDiagramObject.SerializedXML)

                                        objDocument.Text = objDocument.Text & _
                                                           "Diagram - " & strServer & "." & _
                                                           strDatabase & "." & objDiagramObject.Name
                                        objDiagramForm.Text = objDocument.Text
                                        .Diagram.Name = objDiagramObject.Name

                                        .ERMDiagram.ResumeModel()
                                        .ERMDiagram.Refresh()
                                    End With
                                Case TREEVIEW_NODE_TYPE.OBJECT
                                    ' Object titles have no "Diagram - " prefix. For example, a
                                    ' table "Customers" in SRV.Sales gives "SRV.Sales.Customers".
                                    objDocument.Text = objDocument.Text & _
                                                       strServer & "." & _
                                                       strDatabase & "." & strName
                                    objDiagramForm.Text = objDocument.Text

                                    Dim objContainedObject As ITreeViewNodeContainable
                                    objContainedObject = objNodeContainer.ContainedObject
                                    If (Not IsNothing(objContainedObject)) Then
                                        Select Case objNodeContainer.ParentServerType
                                            Case SERVER_TYPE.MS_SQL_SERVER
                                                Dim objDatabaseObject As DatabaseObject
                                                ' The interface is converted implicitly to
                                                ' DatabaseObject; a contained object of another
                                                ' class throws InvalidCastException, which the Catch
                                                ' reports.
                                                objDatabaseObject = objContainedObject
                                                Dim objShape As RelationshipsShape

                                                'Add object to diagram.
                                                With objDiagramCtl
                                                    .ERMDiagram.ResumeModel()
                                                    .ERMDiagram.Refresh()
                                                    .ERMDiagram.SuspendModel()

                                                    ' The shape's server and database come from the
                                                    ' object's own DBManager, not from strServer and
                                                    ' strDatabase. The shape type is mapped by DBManager
                                                    ' from the tree node type, for example a table node
                                                    ' to its relationships shape type.
                                                    objShape = objDiagramCtl. _
                                                         AddObjectToDiagram(SERVER_TYPE.MS_SQL_SERVER, _
                                                                        objDatabaseObject.DBManager.ServerName, _
                                                                        objDatabaseObject.DBManager.DatabaseName, _
                                                                        objDatabaseObject.DBManager.MapTreeviewObjectTypeToRelationshipsShapeType _
                                                                              (objContainedObject.NodeType), _
                                                                        objDatabaseObject.Name, _
                                                                        objDatabaseObject.Owner, _
                                                                        Nothing)

                                                    ' Pending window messages, user input included, are
                                                    ' processed here before related shapes are added, so
                                                    ' other handlers may run at this point.
                                                    Application.DoEvents()

                                                    ' Related objects are added only when a shape was
                                                    ' created and the flag is True. mnuView_Open_Click
                                                    ' clears the flag for object nodes, so opening an
                                                    ' object through View Open shows just its own shape.
                                                    If (Not IsNothing(objShape) AndAlso _
                                                        m_bFlag_AddRelatioships) Then
                                                        'Add any related objects to diagram.
                                                        objDiagramCtl. _
                                                                AddRelatedShapes(objShape, _
                                                                                 Nothing, _
                                                                                 True, _
                                                                                 True)
                                                    End If
                                                    ' Arrange lays out every shape now on the diagram
                                                    ' before the model is resumed and redrawn.
                                                    .Arrange()

                                                    .ERMDiagram.ResumeModel()
                                                    .ERMDiagram.Refresh()
                                                End With
                                                objShape = Nothing
                                                objDatabaseObject = Nothing
                                            Case Else : 'Do nothing.
                                        End Select
                                    End If
                                Case Else : 'Do nothing.
                            End Select
                        End If
                    End If
                Else
                    ' The node already has a live document, so no new control or form is built;
                    ' the existing tab is only brought to the front.
                    objDocument = objNodeContainer.MDIDocument
                    Me.DocumentManager.FocusedDocument = objDocument
                End If
            End If
        Catch ex As Exception

            RaiseError(Me.Name, "mnuView_OpenRelationshipsDiagram_Click", "", "")

        Finally
            'Restore defaults.
            m_bFlag_AddRelatioships = True

            ' The flag reset just above runs on every path, including errors, so a False set by
            ' mnuView_Open_Click applies to exactly one run of this handler.
            objDiagramForm = Nothing
            objNodeContainer = Nothing
            objParentDatabaseNode = Nothing
            objDocument = Nothing
            objDiagramCtl = Nothing
            ' This handler never sets the wait cursor itself; when it runs through
            ' mnuView_Open_Click, the wait cursor set there is cleared here first.
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected node: ERM diagrams and database objects both go through the
    ''' relationships-diagram handler, and a node that is already open only gets its document
    ''' focused.
    ''' </summary>
    Private Sub mnuView_Open_Click(ByVal sender As System.Object, _
                                   ByVal e As C1.Win.C1Command.ClickEventArgs) _
                                        Handles mnuView_Open.Click
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            Dim objNodeContainer As TreeViewNodeContainer
            objNodeContainer = Me.TreeView.SelectedNodes.Item(0).Tag
            If Not IsNothing(objNodeContainer) Then
                ' This is the same test for a closed document as in the relationships handler; a
                ' document whose TabStrip is Nothing counts as not open.
                If IsNothing(objNodeContainer.MDIDocument) OrElse _
                    IsNothing(objNodeContainer.MDIDocument.TabStrip) Then
                    Select Case objNodeContainer.NodeType
                        Case TREEVIEW_NODE_TYPE.DIAGRAM
                            Dim objDiagramObject As DiagramObject
                            objDiagramObject = CType(objNodeContainer.ContainedObject, _
                                            DiagramObject)
                            If Not IsNothing(objDiagramObject) Then
                                ' Only ERM diagrams open; the other diagram types fall through
                                ' with no action.
                                Select Case objDiagramObject.DiagramType
                                    Case DIAGRAM_TYPE.ERM
                                        ' PerformClick raises the relationships item's Click,
                                        ' which runs mnuView_OpenRelationshipsDiagram_Click
                                        ' against the same selected node.
                                        mnuView_OpenRelationshipsDiagram.PerformClick()
                                    Case DIAGRAM_TYPE.DATA_MODEL   'Not implemented.
                                    Case DIAGRAM_TYPE.DATA_MODEL   'Not implemented.
                                End Select
                            End If
                            objDiagramObject = Nothing
                        Case TREEVIEW_NODE_TYPE.OBJECT
                            'Do not add relationships automatically
                            'when opening a diagram for an object.
                            m_bFlag_AddRelatioships = False

                            ' The False set just above is read by the relationships handler's
                            ' shape step and restored to True in that handler's Finally.
                            mnuView_OpenRelationshipsDiagram.PerformClick()
                        Case Else : 'Do nothing.
                    End Select

                Else
                    Dim objDocument As DocumentManager.Document
                    objDocument = objNodeContainer.MDIDocument

                    ' The node's existing document is focused; no new window is created.
                    Me.DocumentManager.FocusedDocument = objDocument
                End If
            End If
        Catch ex As Exception

            RaiseError(Me.Name, "mnuView_Open_Click", "", "")

        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the children of the selected node, but only when they have been populated before.
    ''' Nodes never populated are left as they are.
    ''' </summary>
    Private Sub mnuView_Refresh_Click(ByVal sender As System.Object, _
           ByVal e As C1.Win.C1Command.ClickEventArgs) _
            Handles mnuView_Refresh.Click
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            'Refresh populate node and children on existing server nodes.
            If (Me.TreeView.SelectedNodes.Count > 0) Then
                Dim objNodeContainer As TreeViewNodeContainer
                objNodeContainer = Me.TreeView.SelectedNodes.Item(0).Tag
                If (Not IsNothing(objNodeContainer)) Then
                    If (objNodeContainer.HasPopulatedChildren = True) Then
                        Dim objNodeContainable As ITreeViewNodeContainable
                        objNodeContainable = objNodeContainer.ContainedObject
                        ' The contained object repopulates its own tree node. If ContainedObject
                        ' is Nothing, the call throws and the Catch reports it.
                        objNodeContainable.TreeView_Populate(Me.TreeView.SelectedNodes(0))
                    End If
                End If
            End If

        Catch ex As Exception

            RaiseError(Me.Name, "mnuView_Refresh_Click", "", "")

        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

#End Region

#Region " Database Menu And Toolbar Items "

    ''' <summary>
    ''' Creates a new, empty relationships diagram for the database at or above the selected node
    ''' and opens it in a new MDI child. The document is not stored on any node container, so each
    ''' click opens another diagram.
    ''' </summary>
    Private Sub mnuDiagram_Add_Relationships_Click(ByVal sender As System.Object, _
                    ByVal e As C1.Win.C1Command.ClickEventArgs) _
                    Handles mnuDiagram_Add_Relationships.Click
        Dim objParentServerGroupNode As UltraTreeNode
        Dim strDatabase As String
        Dim strServer As String
        Dim objParentDatabaseNode As UltraTreeNode
        Dim objDiagramCtl As ctlDoc_Diagram_Relationships
        Dim objDocument As DocumentManager.Document
        Dim objDiagramForm As frmMDIDiagram_Relationships
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            Dim objServer As Server

            ' The state query offers this item only for Microsoft SQL Server database nodes, so
            ' the walk up normally starts at the database node itself.
            objParentDatabaseNode = General.MyHelper.GetParentDatabaseNode(Me.TreeView.SelectedNodes(0))
            If (Not IsNothing(objParentDatabaseNode)) Then
                objServer = CType(CType(objParentDatabaseNode.Tag, _
                            TreeViewNodeContainer).ContainedObject, Server)
                If (Not IsNothing(objServer)) Then
                    Dim strNewDiagramName As String
                    strServer = objServer.ServerName
                    strDatabase = objServer.DatabaseName
                    strNewDiagramName = Me.TreeView.SelectedNodes(0).Text

                    objParentServerGroupNode = General.MyHelper. _
                        GetParentServerGroupNode(objParentDatabaseNode)
                End If
            End If
            ' Without a database ancestor, Server or server group, nothing opens and only the
            ' cursor is restored.
            If (Not IsNothing(objParentServerGroupNode)) Then
                'New Diagram Document which contains form and control.
                objDiagramCtl = New ctlDoc_Diagram_Relationships _
                                      (Me.TreeView.Nodes(0), _
                                       objParentServerGroupNode, _
                                       Me.TreeView.SelectedNodes(0), _
                                       strServer, strDatabase, Nothing)
                AddHandler objDiagramCtl.DiagramOverviewToggled, AddressOf DiagramOverviewToggled
                AddHandler objDiagramCtl.CodePreviewToggled, AddressOf CodePreviewToggled
                AddHandler objDiagramCtl.CodePreviewChanged, AddressOf CodePreviewChanged
                AddHandler objDiagramCtl.ProgressChanged, AddressOf OnProgressChanged
                objDocument = New DocumentManager.Document(objDiagramCtl, "")
                Me.DocumentManager.AddDocument(objDocument)
                Me.DocumentManager.FocusedDocument = objDocument

                'Diagram Form.
                objDiagramForm = New frmMDIDiagram_Relationships(objDiagramCtl)
                With objDiagramForm
                    .MdiParent = Me

                    'CommandLinks. Unmerge required to prevent Exception due 
                    'to possible multiple layout toolbar creation.
                    Me.C1CommandHolder.UnmergeCommandLinks(Me.C1ToolBar_Diagram.CommandLinks, _
                                                            Me.C1ToolBar_Diagram.CommandLinks, _
                                                            .C1ToolBar_Diagram_Layout.CommandLinks)
                    Me.C1CommandHolder.MergeCommandLinks(Me.C1ToolBar_Diagram.CommandLinks, _
                                                          Me.C1ToolBar_Diagram.CommandLinks, _
                                                          .C1ToolBar_Diagram_Layout.CommandLinks)
                    Me.C1ToolBar_Diagram.Visible = True
                    Me.C1ToolBar_Diagram.Location = New Point(171, 26)
                    .C1ToolBar_Diagram_Layout.Hide()

                    .Show()
                End With
                AddHandler objDiagramForm.Closing, AddressOf frmMain_MdiChildClosing
                With objDiagramCtl
                    .C1MainMenu1.Hide()
                    ' Nothing is loaded into a new diagram, so the model is resumed and refreshed
                    ' immediately, with no suspend step around it.
                    .ERMDiagram.ResumeModel()
                    .ERMDiagram.Refresh()
                End With
                With objDocument
                    ' The text starts empty, so it becomes, for example, "New Diagram - SRV.Sales"
                    ' for server SRV and database Sales.
                    .Text = .Text & "New Diagram - " & strServer & "." _
                            & strDatabase
                End With
                objDiagramForm.Text = objDocument.Text

            End If

        Catch ex As Exception

            RaiseError(Me.Name, "mnuDiagram_Add_Relationships_Click", "", "")

        Finally
            objDiagramForm = Nothing
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Shows the item only for a server-database node whose contained object is a SQL2k DATABASE
    ''' under Microsoft SQL Server. Enabled is never changed here.
    ''' </summary>
    Private Sub mnuDiagram_Add_Relationships_CommandStateQuery(ByVal sender As Object, _
                 ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_Add_Relationships.CommandStateQuery
        Dim objRightClickedNode As ITreeViewNodeContainable
        Dim objNodeContainer As TreeViewNodeContainer
        Try
            If (Not IsNothing(g_objProject)) Then
                ' Visible starts False once a project exists, so every other selection, or no
                ' selection, keeps the item hidden.
                e.Visible = False

                If (Me.TreeView.SelectedNodes.Count > 0) Then
                    objNodeContainer = Me.TreeView.SelectedNodes.Item(0).Tag
                    Select Case objNodeContainer.NodeType
                        Case TREEVIEW_NODE_TYPE.SERVER_DATABASE
                            objRightClickedNode = objNodeContainer.ContainedObject
                            ' AndAlso short-circuits, so NodeType is not read when the contained
                            ' object is Nothing.
                            If Not IsNothing(objRightClickedNode) AndAlso _
                                    objNodeContainer.ParentServerType = SERVER_TYPE.MS_SQL_SERVER AndAlso _
                                    objRightClickedNode.NodeType = SQL2k.TREEVIEW_NODE_TYPE.DATABASE Then
                                e.Visible = True
                            End If
                    End Select
                End If
            Else
                e.Visible = False
            End If

        Catch ex As Exception

            RaiseError(Me.Name, "mnuDiagram_Add_Relationships_CommandStateQuery", "", "")

        Finally
            objNodeContainer = Nothing
            objRightClickedNode = Nothing
        End Try
    End Sub

#End Region

#Region " Help Menu And Toolbar Items "

    ''' <summary>
    ''' Shows the About dialog modally.
    ''' </summary>
    Private Sub mnuHelp_About_Click(ByVal sender As System.Object, _
               ByVal e As C1.Win.C1Command.ClickEventArgs) _
                Handles mnuHelp_About.Click
        Dim frmSplash As frmAbout

        ' The dialog is created before Try so that Finally always has an instance to dispose,
        ' whether ShowDialog returns normally or throws.
        frmSplash = New frmAbout
        Try
            frmSplash.ShowDialog()
        Catch ex As Exception

            RaiseError(Me.Name, "mnuHelp_About_Click", "", "")

        Finally
            frmSplash.Dispose()
        End Try
    End Sub

    Private Sub mnuHelp_Help_Click(ByVal sender As System.Object, _
           ByVal e As C1.Win.C1Command.ClickEventArgs) _
            Handles mnuHelp_Help.Click
        Try
            ' A fixed informational message box is shown in place of a help file.
            MsgBox("Help file not yet avaliable. Please post your questions to Fabrikam Tools.", _
                   MsgBoxStyle.Information, "Help")
        Catch ex As Exception

            RaiseError(Me.Name, "mnuHelp_Help_Click", "", "")

        End Try
    End Sub

    Private Sub mnuHelp_BuyNow_Click(ByVal sender As System.Object, _
               ByVal e As C1.Win.C1Command.ClickEventArgs) _
                Handles mnuHelp_BuyNow.Click
        Try
            ' Process.Start hands the address to the system's default handler; if that fails, the
            ' Catch reports it through RaiseError.
            System.Diagnostics.Process.Start("http://www.fabrikam-tools.example/buy.htm")
        Catch ex As Exception

            RaiseError(Me.Name, "mnuHelp_BuyNow_Click", "", "")

        End Try
    End Sub

#End Region

#Region " DocumentManager Events "

    ''' <summary>
    ''' Closes and disposes the MDI child whose diagram control is the pressed document's control.
    ''' </summary>
    Private Sub DocumentManager_CloseButtonPressed(ByVal sender As Object, _
           ByVal e As DocumentManager.CloseButtonPressedEventArgs) _
            Handles DocumentManager.CloseButtonPressed
        ' The loop matches the pressed document to its child form by reference, comparing the
        ' document's control with each child's DiagramControl.
        Dim objChildForm As frmMDIBaseForm
        Try
            'Close form and release control if user presses close button on Document.
            For Each objChildForm In Me.MdiChildren
                ' The pressed document's form is closed, whichever document has the focus.
                If e.Document.Control Is objChildForm.DiagramControl Then
                    ' IsClosing is set before Close so it is already True when the form's Closing
                    ' event fires and reaches frmMain_MdiChildClosing.
                    objChildForm.IsClosing = True
                    objChildForm.Close()
                    objChildForm.Dispose()
                    ' Only the first matching form is closed; Exit Sub still runs the Finally
                    ' block.
                    Exit Sub
                End If
            Next
        Catch ex As Exception

            RaiseError(Me.Name, "DocumentManager_CloseButtonPressed", "", "")

        Finally
            objChildForm = Nothing
        End Try
    End Sub

#End Region


End Class
