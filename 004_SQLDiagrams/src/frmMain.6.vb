' Partial frmMain code behind the File and Edit menus, with the shared global g_objProject as the
' marker of an open project. Open Project closes any current project, builds a fresh project and
' root tree node, then fills the tree from the project dataset's group and server rows. Close
' Project reverses this by closing the child windows, disposing the project and clearing the tree.
' Rename, properties and delete commands act on the first selected tree node and dispatch on the
' node type held in its Tag. Clipboard and undo commands are passed to the focused document, and
' the CommandStateQuery handlers enable, hide or relabel each menu item from that same state.
Option Strict Off
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports SQLDiagrams_Class_Library
Imports SQLDiagrams_Class_Library.Database
Imports SQLDiagrams_Class_Library.GUI

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

   
#Region " Code "
    ''' <summary>
    ''' Loads a project file chosen by the user and rebuilds the tree from it. After the project
    ''' object reads the file, each ServerGroup row becomes a group node and each of its server rows
    ''' of SQL 2000 type becomes a server node under that group's name. The credentials come from
    ''' the server's first SQL2k child row. Any failure outside the file read is passed to
    ''' ErrorHandlerHelper, and the cursor is reset in every case.
    ''' </summary>
    Private Sub mnuFile_OpenProject_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_OpenProject.Click
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            With OpenFileDialog
                .Title = "Open Project"
                ' Project files use the .sdg extension and are listed first; the second filter
                ' pair lets any file be picked, and Open then decides whether it is valid.
                .Filter = "Project (*.sdg) |*.sdg| All files (*.*)|*.*"
                ' Clears the name left from an earlier use of the shared dialog, so the dialog
                ' starts empty.
                .FileName = ""

                Dim objReturn As System.Windows.Forms.DialogResult
                Dim objGroupRow As dsSQLDProject.ServerGroupRow
                Dim objServerRow As dsSQLDProject.ServerRow
                Dim objSQL2kRow, objSQL2kCopy As dsSQLDProject.SQL2kRow
                Dim iServer As Integer
                Dim eType As Database.Servers.SERVER_TYPE

                objReturn = .ShowDialog
                ' Cancel or closing the dialog leaves any open project and the tree exactly as
                ' they were.
                If CInt(objReturn) = CInt(System.Windows.Forms.DialogResult.OK) Then
                    ' A project open before is closed, then a project object and the tree's root
                    ' node are made (as New Project makes them, without its dialogs) before the
                    ' next lines read Nodes(0). Close Project removes every node, including the root.
                    If Not IsNothing(g_objProject) Then mnuFile_CloseProject.PerformClick()
                    g_objProject = New General.Project
                    TreeView.Nodes.Add(1, "Server Groups").Tag = New TreeViewNodeContainer(TREEVIEW_NODE_TYPE.TYPE_ROOT_SERVERS_FOLDER, Database.Servers.SERVER_TYPE.UNDEFINED, g_objProject)
                    TreeView.Nodes(0).LeftImages.Add(TREEVIEW_ICON.DATABASE_SERVERS)
                    ' Makes sure the new root has no children before the group nodes are appended
                    ' under it.
                    TreeView.Nodes(0).Nodes.Clear()
                    Try
                        g_objProject.Open(.FileName)
                    Catch
                        MsgBox("This is not a valid SQL Diagrams project file.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Open project")
                        mnuFile_CloseProject.PerformClick()
                        Exit Sub
                    End Try

                    Dim rows() As dsSQLDProject.ServerRow
                    Try
                        ' Groups are added in the order of the dataset's ServerGroup table. Each
                        ' group node is created before the servers that are added under its name.
                        For Each objGroupRow In g_objProject.DataSet.ServerGroup
                            TreeView_AddServersGroup(objGroupRow.Name, False)
                            rows = objGroupRow.GetServerRows()
                            For iServer = 0 To rows.Length - 1
                                objServerRow = rows(iServer)

                                ' The stored Type value is cast to the server type enum. Only
                                ' eServer_SQL2k has a case here, so server rows of any other type
                                ' produce no tree node.
                                eType = CType(objServerRow.Type, Database.Servers.SERVER_TYPE)
                                Select Case eType
                                    Case Database.Servers.SERVER_TYPE.eServer_SQL2k
                                        ' Takes the first related SQL2k row. If a server row has
                                        ' no such row, indexing throws, the outer Catch reports
                                        ' it, and the groups and servers already added stay in the
                                        ' tree.
                                        objSQL2kRow = objServerRow.GetSQL2kRows()(0)
                                        ' Assigns the same typed row again, so both variables
                                        ' refer to one row.
                                        objSQL2kCopy = objSQL2kRow
                                        ' A typed dataset throws when a null column is read, so a
                                        ' null password is checked with IsPasswordNull first and
                                        ' sent on as an empty string.
                                        TreeView_AddServer(objGroupRow.Name, _
                                            Database.Servers.SERVER_TYPE.eServer_SQL2k, _
                                            objSQL2kCopy.ServerName, objSQL2kCopy.UserName, _
                                            If(objSQL2kCopy.IsPasswordNull, "", objSQL2kCopy.Password), False)

                                        objSQL2kCopy = Nothing
                                        objSQL2kRow = Nothing
                                End Select

                                objServerRow = Nothing
                            Next
                            objGroupRow = Nothing
                        Next
                        ' The root is expanded only after every group and server has been added.
                        TreeView.Nodes(0).Expanded = True

                        ' Appends only the file name, so "C:\Work\Sales.sdg" adds " - Sales.sdg".
                        ' The suffix does not build up over repeated opens because Close Project
                        ' puts the title back to the product name.
                        Me.Text = Me.Text & " - " & System.IO.Path.GetFileName(.FileName)
                    Finally
                        objGroupRow = Nothing
                    End Try
                End If
            End With
        Catch
            ' Reports any error not handled above, using the form name and this method's name.
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_OpenProject_Click", "", "")
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Requires an open project. With none, Dispose on Nothing throws and the error goes to
    ''' ErrorHandlerHelper; the menu state query keeps the item disabled in that case. Every MDI
    ''' child is closed before the project is disposed, and clearing the tree removes the root too,
    ''' so the next open can add it again as Nodes(0).
    ''' </summary>
    Private Sub mnuFile_CloseProject_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_CloseProject.Click
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            Dim objChild As frmMDIBaseForm
            ' Each child is cast to frmMDIBaseForm as the loop goes, so a child of any other type
            ' throws an InvalidCastException that is reported by the Catch.
            For Each objChild In Me.MdiChildren
                objChild.Activate()
                objChild.Close()
                objChild.Dispose()
            Next

            g_objProject.Dispose()
            g_objProject = Nothing
            TreeView.Nodes.Clear()

            ' Restores the plain title, undoing the file-name suffix that Open Project added.
            Me.Text = System.Windows.Forms.Application.ProductName
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_CloseProject_Click", "", "")
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Acts on the first selected node by its type. A servers group is renamed in place and a
    ''' server opens its edit dialog. The project node and server instance nodes are matched but do
    ''' nothing, which fits the state query that hides this item for them.
    ''' </summary>
    Private Sub mnuFile_ItemProperties_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_ItemProperties.Click
        Dim objContainer As TreeViewNodeContainer

        Try
            If IsNothing(g_objProject) = False Then
                If TreeView.SelectedNodes.Count > 0 Then
                    ' Every tree node is expected to carry a TreeViewNodeContainer in its Tag; any
                    ' other Tag type makes the cast throw, and the Catch reports it.
                    objContainer = CType(TreeView.SelectedNodes(0).Tag, TreeViewNodeContainer)
                    Select Case objContainer.NodeType
                        Case TREEVIEW_NODE_TYPE.eProject
                        Case TREEVIEW_NODE_TYPE.eServersGroup
                            Dim objNode As UltraTreeNode
                            Dim strOldName As String
                            Dim strNewName As String

                            strOldName = TreeView.SelectedNodes(0).Text
                            ' InputBox returns "" both on Cancel and on empty input, so both end
                            ' the rename below.
                            strNewName = InputBox("Enter name", "Add new servers group", strOldName)
                            If strNewName = "" Then Exit Sub
                            If strNewName = strOldName Then Exit Sub

                            ' Compares exactly against every group under the root. Renaming "Prod"
                            ' to an existing "Test" is refused, while "Prod" to "prod" passes this
                            ' check.
                            For Each objNode In TreeView.Nodes(0).Nodes
                                If objNode.Text = strNewName Then
                                    MsgBox("Servers group " & strNewName & " already exists. Please choose different name.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, System.Windows.Forms.Application.ProductName)
                                    Exit Sub
                                End If
                            Next

                            ' The project is updated first, using the node's text as the old name.
                            ' If EditServersGroup throws, the node keeps its old text and stays
                            ' consistent with the project.
                            g_objProject.EditServersGroup(TreeView.SelectedNodes(0).Text, strNewName)

                            TreeView.SelectedNodes(0).Text = strNewName
                        Case TREEVIEW_NODE_TYPE.eServerInstance
                        Case TREEVIEW_NODE_TYPE.eServer
                            TreeView_EditServer()
                    End Select
                End If
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_ItemProperties_Click", "", "")
        Finally
            objContainer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Only shows an information message; the Finally resets the cursor like the other handlers.
    ''' </summary>
    Private Sub mnuFile_Print_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_Print.Click
        Try
            MsgBox("This functionality is unavaliable in Evaluation version.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, System.Windows.Forms.Application.ProductName)
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_Print_Click", "", "")
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub mnuFile_PrintPreview_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_PrintPreview.Click
    End Sub

    ''' <summary>
    ''' Print is enabled only while a project is open and the document manager has a focused
    ''' document.
    ''' </summary>
    Private Sub mnuFile_Print_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuFile_Print.CommandStateQuery
        Dim objDocument As IDocument
        Try
            If IsNothing(g_objProject) = False Then
                If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                    e.Enabled = True
                Else
                    e.Enabled = False
                End If
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_Print_CommandStateQuery", "", "")
        Finally
            objDocument = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same two conditions as Print.
    ''' </summary>
    Private Sub mnuFile_PrintPreview_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuFile_PrintPreview.CommandStateQuery
        Dim objDocument As IDocument
        Try
            If IsNothing(g_objProject) = False Then
                If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                    e.Enabled = True
                Else
                    e.Enabled = False
                End If
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_PrintPreview_CommandStateQuery", "", "")
        Finally
            objDocument = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Close Project is enabled exactly when a project is open, which is also the precondition of
    ''' its Click handler.
    ''' </summary>
    Private Sub mnuFile_CloseProject_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuFile_CloseProject.CommandStateQuery
        Try
            If IsNothing(g_objProject) = False Then
                e.Enabled = True
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_CloseProject_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Save Project needs only an open project.
    ''' </summary>
    Private Sub mnuFile_SaveProject_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuFile_SaveProject.CommandStateQuery
        Try
            If IsNothing(g_objProject) = False Then
                e.Enabled = True
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_SaveProject_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Save Project As needs only an open project, like Save Project.
    ''' </summary>
    Private Sub mnuFile_SaveProjectAs_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuFile_SaveProjectAs.CommandStateQuery
        Try
            If IsNothing(g_objProject) = False Then
                e.Enabled = True
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_SaveProject_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Save Item also asks the focused document whether it can save. Its Control is cast to
    ''' IDocument, so a focused control that does not implement it throws here and the error is
    ''' reported. Every path sets Enabled.
    ''' </summary>
    Private Sub mnuFile_SaveItem_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuFile_SaveItem.CommandStateQuery
        Dim objDocument As IDocument
        Try
            If IsNothing(g_objProject) = False Then
                If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                    objDocument = CType(Me.DocumentManager.FocusedDocument.Control, IDocument)
                    If objDocument.CanSave Then
                        e.Enabled = True
                    Else
                        e.Enabled = False
                    End If
                Else
                    e.Enabled = False
                End If
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_SaveItem_CommandStateQuery", "", "")
        Finally
            objDocument = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Save All needs only an open project.
    ''' </summary>
    Private Sub mnuFile_SaveAll_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuFile_SaveAll.CommandStateQuery
        Try
            If IsNothing(g_objProject) = False Then
                e.Enabled = True
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_SaveAll_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the Add item and relabels it by node type: "Add Servers Group" on the project node and
    ''' "Add New Server" on a group node. It is hidden for every other type and when no project is
    ''' open. With a project open but nothing selected, neither Visible nor Enabled is set, so the
    ''' event arguments keep the values they arrived with.
    ''' </summary>
    Private Sub mnuFile_AddItem_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuFile_AddItem.CommandStateQuery
        Dim objContainer As TreeViewNodeContainer

        Try
            If IsNothing(g_objProject) = False Then
                If TreeView.SelectedNodes.Count > 0 Then
                    e.Visible = True
                    e.Enabled = True

                    objContainer = CType(TreeView.SelectedNodes(0).Tag, TreeViewNodeContainer)
                    Select Case objContainer.NodeType
                        Case TREEVIEW_NODE_TYPE.eProject
                            mnuFile_AddItem.Text = "Add Servers Group"
                        Case TREEVIEW_NODE_TYPE.eServersGroup
                            mnuFile_AddItem.Text = "Add New Server"
                        Case TREEVIEW_NODE_TYPE.eServerInstance
                            e.Visible = False
                        Case TREEVIEW_NODE_TYPE.eServer
                            e.Visible = False
                        Case Else
                            e.Visible = False
                    End Select
                End If
            Else
                e.Visible = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_AddItem_CommandStateQuery", "", "")
        Finally
            objContainer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Matches the Click handler's dispatch. A group node shows "Rename Servers Group" and a server
    ''' node shows "Server Properties". The item is hidden for every other node type, when no
    ''' project is open, and for the project and instance nodes, where the Click handler does
    ''' nothing.
    ''' </summary>
    Private Sub mnuFile_ItemProperties_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuFile_ItemProperties.CommandStateQuery
        Dim objContainer As TreeViewNodeContainer

        Try
            If IsNothing(g_objProject) = False Then
                If TreeView.SelectedNodes.Count > 0 Then
                    e.Visible = True
                    e.Enabled = True

                    objContainer = CType(TreeView.SelectedNodes(0).Tag, TreeViewNodeContainer)
                    Select Case objContainer.NodeType
                        Case TREEVIEW_NODE_TYPE.eProject
                            e.Visible = False
                        Case TREEVIEW_NODE_TYPE.eServersGroup
                            mnuFile_ItemProperties.Text = "Rename Servers Group"
                        Case TREEVIEW_NODE_TYPE.eServerInstance
                            e.Visible = False
                        Case TREEVIEW_NODE_TYPE.eServer
                            mnuFile_ItemProperties.Text = "Server Properties"
                        Case Else
                            e.Visible = False
                    End Select
                End If
            Else
                e.Visible = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_ItemProperties_CommandStateQuery", "", "")
        Finally
            objContainer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Passes Copy to the focused document. Nothing happens when no document is focused, and this
    ''' handler does not check for an open project.
    ''' </summary>
    Private Sub mnuEdit_Copy_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuEdit_Copy.Click
        Dim objDocument As IDocument
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                objDocument = CType(Me.DocumentManager.FocusedDocument.Control, IDocument)
                objDocument.Copy()
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_Undo_Click", "", "")
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Passes Paste to the focused document, the same way Copy is passed.
    ''' </summary>
    Private Sub mnuEdit_Paste_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuEdit_Paste.Click
        Dim objDocument As IDocument
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                objDocument = CType(Me.DocumentManager.FocusedDocument.Control, IDocument)
                objDocument.Paste()
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_Undo_Click", "", "")
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Passes Undo to the focused document, if there is one.
    ''' </summary>
    Private Sub mnuEdit_Undo_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuEdit_Undo.Click
        Dim objDocument As IDocument
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                objDocument = CType(Me.DocumentManager.FocusedDocument.Control, IDocument)
                objDocument.Undo()
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_Undo_Click", "", "")
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Passes Redo to the focused document, if there is one.
    ''' </summary>
    Private Sub mnuEdit_Redo_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuEdit_Redo.Click
        Dim objDocument As IDocument
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                objDocument = CType(Me.DocumentManager.FocusedDocument.Control, IDocument)
                objDocument.Redo()
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_Redo_Click", "", "")
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the first selected tree node and its record in the project. Requiring the tree to
    ''' have focus keeps Delete from removing tree items while a document window is active. In each
    ''' case the project is changed before the node is removed, because the project call reads names
    ''' from the node and its ancestors.
    ''' </summary>
    Private Sub mnuEdit_Delete_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuEdit_Delete.Click
        Dim objContainer As TreeViewNodeContainer

        Try
            If IsNothing(g_objProject) = False AndAlso (TreeView.SelectedNodes.Count > 0 And TreeView.Focused) Then
                objContainer = CType(TreeView.SelectedNodes(0).Tag, TreeViewNodeContainer)
                Select Case objContainer.NodeType
                    Case TREEVIEW_NODE_TYPE.eServersGroup
                        ' A group is deleted by its node text, which is the group name used
                        ' throughout the project.
                        g_objProject.DeleteServersGroup(TreeView.SelectedNodes(0).Text)
                        TreeView.SelectedNodes(0).Remove()
                    Case TREEVIEW_NODE_TYPE.eServer
                        Dim strServerName As String
                        ' The server name is read only for SQL 2000 servers. For any other parent
                        ' type it stays Nothing when passed to DeleteServer.
                        Select Case objContainer.ParentServerType
                            Case Database.Servers.SERVER_TYPE.eServer_SQL2k
                                Dim objServer As Database.Servers.SQL2k.DBManager
                                objServer = CType(objContainer.ContainedObject, Database.Servers.SQL2k.DBManager)
                                strServerName = objServer.ServerName
                                objServer = Nothing
                        End Select

                        ' The parent node of a server is its group, so server "SRV1" under group
                        ' "Prod" becomes DeleteServer("Prod", "SRV1").
                        g_objProject.DeleteServer(TreeView.SelectedNodes(0).Parent.Text, strServerName)
                        TreeView.SelectedNodes(0).Remove()
                    Case TREEVIEW_NODE_TYPE.DIAGRAM
                        Dim objDBNode As UltraTreeNode
                        Dim objServerNode As UltraTreeNode
                        Dim objServer As Database.Servers.Server
                        Dim strSrvName, strDBName, strDgName As String

                        ' A diagram node is found through its ancestors. The database node's
                        ' container supplies the server and database names, and the group is
                        ' looked up above the database node.
                        objDBNode = General.MyHelper.GetParentDatabaseNode(TreeView.SelectedNodes(0))
                        If IsNothing(objDBNode) = False Then
                            objServer = CType(CType(objDBNode.Tag, TreeViewNodeContainer).ContainedObject, Database.Servers.Server)
                            If IsNothing(objServer) = False Then
                                strSrvName = objServer.ServerName
                                strDBName = objServer.DatabaseName
                                strDgName = TreeView.SelectedNodes(0).Text

                                objServerNode = General.MyHelper.GetParentServerGroupNode(objDBNode)
                            End If
                        End If

                        ' If the database node, its server object or the group node is missing,
                        ' objServerNode stays Nothing and nothing is deleted.
                        If Not IsNothing(objServerNode) Then
                            ' The arguments go in the order group, server, diagram, database, so
                            ' the database name comes last.
                            g_objProject.DeleteDiagram(objServerNode.Text, strSrvName, strDgName, strDBName)
                            TreeView.SelectedNodes(0).Remove()
                        End If

                        objDBNode = Nothing
                        objServerNode = Nothing
                        objServer = Nothing
                End Select
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_Delete_Click", "", "")
        Finally
            objContainer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Follows the document's CanUndo. With a project open but no focused document, Enabled is not
    ''' set, unlike Save Item, which disables in that case.
    ''' </summary>
    Private Sub mnuEdit_Undo_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuEdit_Undo.CommandStateQuery
        Dim objDocument As IDocument
        Try
            If IsNothing(g_objProject) = False Then
                If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                    objDocument = CType(Me.DocumentManager.FocusedDocument.Control, IDocument)
                    If objDocument.CanUndo Then
                        e.Enabled = True
                    Else
                        e.Enabled = False
                    End If
                End If
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_Undo_CommandStateQuery", "", "")
        Finally
            objDocument = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Follows the document's CanRedo, and like Undo leaves Enabled unset when no document is
    ''' focused.
    ''' </summary>
    Private Sub mnuEdit_Redo_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuEdit_Redo.CommandStateQuery
        Dim objDocument As IDocument
        Try
            If IsNothing(g_objProject) = False Then
                If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                    objDocument = CType(Me.DocumentManager.FocusedDocument.Control, IDocument)
                    If objDocument.CanRedo Then
                        e.Enabled = True
                    Else
                        e.Enabled = False
                    End If
                End If
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_Redo_CommandStateQuery", "", "")
        Finally
            objDocument = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Follows the document's CanCopy, and leaves Enabled unset when no document is focused.
    ''' </summary>
    Private Sub mnuEdit_Copy_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuEdit_Copy.CommandStateQuery
        Dim objDocument As IDocument
        Try
            If IsNothing(g_objProject) = False Then
                If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                    objDocument = CType(Me.DocumentManager.FocusedDocument.Control, IDocument)
                    If objDocument.CanCopy Then
                        e.Enabled = True
                    Else
                        e.Enabled = False
                    End If
                End If
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_Copy_CommandStateQuery", "", "")
        Finally
            objDocument = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Follows the document's CanCut, the same way as the other clipboard state queries.
    ''' </summary>
    Private Sub mnuEdit_Cut_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuEdit_Cut.CommandStateQuery
        Dim objDocument As IDocument
        Try
            If IsNothing(g_objProject) = False Then
                If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                    objDocument = CType(Me.DocumentManager.FocusedDocument.Control, IDocument)
                    If objDocument.CanCut Then
                        e.Enabled = True
                    Else
                        e.Enabled = False
                    End If
                End If
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_Cut_CommandStateQuery", "", "")
        Finally
            objDocument = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Follows the document's CanPaste. Enabled is set to False only when no project is open.
    ''' </summary>
    Private Sub mnuEdit_Paste_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuEdit_Paste.CommandStateQuery
        Dim objDocument As IDocument
        Try
            If IsNothing(g_objProject) = False Then
                If IsNothing(Me.DocumentManager.FocusedDocument) = False Then
                    objDocument = CType(Me.DocumentManager.FocusedDocument.Control, IDocument)
                    If objDocument.CanPaste Then
                        e.Enabled = True
                    Else
                        e.Enabled = False
                    End If
                End If
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_Paste_CommandStateQuery", "", "")
        Finally
            objDocument = Nothing
        End Try
    End Sub
#End Region

End Class
