Imports SQLDiagrams_Class_Library
Imports SQLDiagrams_Class_Library.GUI
Imports SQLDiagrams_Class_Library.Database
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects
Imports SQLDiagrams_Class_Library.Database.Objects

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "

#End Region

#Region "Implementation of Main Form"

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

    'Toggles the Diagram Overview screen
    Public Sub DiagramOverviewToggled(ByVal objDiagram As Aldeno.ERM.Model, ByVal bVisible As Boolean)
        Try
            If bVisible Then
                DockControl_DiagramOverview.EnsureVisible(DockHost_Left)
                Timer_Overview.Enabled = True
            Else
                DockControl_DiagramOverview.Close()
                ' Stopping the timer when the panel closes means no ticks redraw a hidden
                ' overview.
                Timer_Overview.Enabled = False
            End If
            ' Timer ticks arrive through the UI message loop, so enabling the timer before
            ' assigning the model cannot let a tick run in between. Timer_Overview_Tick reads
            ' Overview.Model without a check, so the model must not be Nothing while the timer
            ' is on.
            Overview.Model = objDiagram
        Catch
            ' The reported name is "ToggleDiagramOverview", not this method's name.
            ErrorHandlerHelper.RaiseError(Me.Name, "ToggleDiagramOverview", "", "")
        End Try
    End Sub

    'Toggles preview code window
    Public Sub CodePreviewToggled(ByVal bVisible As Boolean)
        Try
            If bVisible Then
                DockControl_CodePreview.EnsureVisible(DockHost_Bottom)
            Else
                DockControl_CodePreview.Close()
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "CodePreviewToggled", "", "")
        End Try
    End Sub

    Public Sub CodePreviewChanged(ByVal szCode As String)
        Try
            CodeMax_CodePreview.Text = szCode
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "CodePreviewChanged", "", "")
        End Try
    End Sub

    'Describes the action the needs to be taken when progress is changed
    Public Sub OnProgressChanged(ByVal btProgress As Byte)
        Try
            ' Progress 100 means done: the bar takes the final value and hides. Any other
            ' value shows the bar. The argument is a Byte (0 to 255); a value outside the
            ' bar's Minimum..Maximum makes the Value setter throw, which ends in the Catch.
            If btProgress = 100 Then
                ProgressStatusBar.Value = btProgress
                ProgressStatusBar.Visible = False
            Else
                ProgressStatusBar.Value = btProgress
                ProgressStatusBar.Visible = True
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "OnProgressChanged", "", "")
        End Try
    End Sub

    'Fires when the mouse button is up on Diagram Overview
    Private Sub Overview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Overview.MouseUp
        Try
            Overview.PositionModel(e)
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "Overview_MouseUp", "", "")
        End Try
    End Sub

    Private Sub Timer_Overview_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_Overview.Tick
        ' This handler has no Try, so an exception here escapes the tick. In sync modes other
        ' than SyncModeNormal the overview is only repainted.
        If Overview.Model.SyncMode = Aldeno.ERM.Model.SyncModeEnum.SyncModeNormal Then Overview.Update()
        Overview.Invalidate()
    End Sub


#End Region

#Region "Implementation of TreeView"

    Private Sub TreeView_SelectionDragStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView.SelectionDragStart
        Try

            ' The whole selection is the drag data, with Move as the only allowed effect.
            TreeView.DoDragDrop(TreeView.SelectedNodes, DragDropEffects.Move)

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "TreeView_SelectionDragStart", "", "")
        End Try
    End Sub

    Private Sub TreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView.MouseDown
        Try

            'If the right button is pressed - sets "manually" the selected style to the nearest item of the tree
            'This is caused by bad design - the "SelectedNodes" does not include this kind of selection
            If e.Button = Windows.Forms.MouseButtons.Right Then
                If Not IsNothing(TreeView.GetNodeFromPoint(e.X, e.Y)) Then
                    ' Clicking empty space leaves the selection as it was. Handlers that read
                    ' SelectedNodes(0) then see the right-clicked node.
                    TreeView.GetNodeFromPoint(e.X, e.Y).Selected = True
                End If
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "TreeView_MouseDown", "", "")
        End Try
    End Sub

    'Adds new server group to the tree and to the project
    Private Sub TreeView_AddServersGroup()
        Dim szServerGroupName As String

        Try
            ' InputBox returns an empty string on Cancel, and the overload below treats "" as
            ' do nothing, so cancelling adds no group.
            szServerGroupName = InputBox("Enter name", "Add new servers group")
            'Adds the new group to the treeview
            TreeView_AddServersGroup(szServerGroupName)

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "TreeView_AddServersGroup", "", "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    'Adds server groups to the tree
    Private Sub TreeView_AddServersGroup(ByVal szServerGroupName As String, Optional ByVal bAddToProject As Boolean = True)
        Dim ndExisting As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim ndNewlyAdded As Infragistics.Win.UltraWinTree.UltraTreeNode

        Try

            'If the name is an empty string, stop now
            If szServerGroupName = "" Then Exit Sub

            'First checks if there is another server group with this name
            For Each ndExisting In Me.TreeView.Nodes(0).Nodes
                ' A matching name ends the call silently: no node is added and the project is
                ' not told.
                If ndExisting.Text = szServerGroupName Then
                    'There is a server group with this name -> stop
                    Exit Sub
                End If
            Next ndExisting

            'No existing server group has found -> adding it
            ndNewlyAdded = Me.TreeView.Nodes(0).Nodes.Add("2" & szServerGroupName, szServerGroupName)
            ' The node key is "2" followed by the name, so "Sales" gives "2Sales". The
            ' duplicate check above keeps one node per name.
            With ndNewlyAdded
                .LeftImages.Add(TREEVIEW_ICON.ID_SERVER_ELEMENT)


                'Also adds the new Node's Tag into it
                .Tag = New TreeViewNodeContainer(TREEVIEW_NODE_TYPE.TYPE_SERVERS_FOLDER, Servers.SERVER_TYPE.UNDEFINED)
            End With

            'If adding the server to the project - adds it and changes its status in the project
            If bAddToProject Then g_objProject.AddServersGroup(szServerGroupName)


        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "TreeView_AddServersGroup", "", "")
        Finally

        End Try
    End Sub

    'Handles the add new server into an existing server group case
    Private Sub TreeView_AddServer()
        Dim frmRegistration As frmServer_NewRegistration
        Dim drResult As DialogResult
        'Variables for choosing the right controls
        Dim intServerIndex As Integer
        Dim uctRegistration_SQL2k As Servers.SQL2k.ctlServerRegistration_SQL2k
        '---
        Try

            Me.Cursor = Cursors.WaitCursor

            'Creating a new registration form
            frmRegistration = New frmServer_NewRegistration

            'Showing the registration form modally
            drResult = frmRegistration.ShowDialog()

            'Depending on the user's choice "adds server or returns"
            If drResult = DialogResult.OK Then
                'Gets the server selection index
                'NOTE: Currently only MSSQL 2000 supported
                intServerIndex = frmRegistration.cbServerType.SelectedIndex

                ' Only index 0 is handled. Any other server type closes with OK and adds
                ' nothing.
                Select Case intServerIndex

                    Case 0      'MSSQL 2000 selection
                        If frmRegistration.pnlServerConnection.Controls.Count > 0 Then
                            ' The implicit conversion throws if the first control is not a
                            ' ctlServerRegistration_SQL2k, and the error then goes to the
                            ' Catch.
                            uctRegistration_SQL2k = frmRegistration.pnlServerConnection.Controls(0)
                            'Adds the new server
                            If Not IsNothing(uctRegistration_SQL2k) Then
                                With uctRegistration_SQL2k
                                    ' The target group is taken from the first selected node's
                                    ' Text, so this needs a server group selected.
                                    ' mnuFile_AddItem_Click and mnuFile_NewProject_Click both
                                    ' call it with one selected.
                                    TreeView_AddServer(TreeView.SelectedNodes(0).Text, Servers.SERVER_TYPE.MSSQL_2000, .cbServerName.Text, .txtUsername.Text, .txtPassword.Text)
                                End With
                            End If
                        End If

                End Select

            End If

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "TreeView_AddServer", "", "")
        Finally
            ' ShowDialog does not dispose the form when it closes, so it is disposed here.
            If Not IsNothing(frmRegistration) Then frmRegistration.Dispose()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    'Adds a server to the existing server groups
    Private Sub TreeView_AddServer(ByVal szServerGroupName As String, ByVal enmType As Servers.SERVER_TYPE, ByVal szName As String, ByVal szLogin As String, ByVal szPassword As String, Optional ByVal bAddToProject As Boolean = True)
        Dim ndServerGroup As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim ndExistingServer As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim ndServer As Infragistics.Win.UltraWinTree.UltraTreeNode
        '---Variables for choosing the appropriate managers
        Dim objTNC As TreeViewNodeContainer
        Dim ctlDBManager_MSSQL2000 As Servers.SQL2k.DBManager
        Dim objFolder_Databases As Folder
        Dim ndDatabases As Infragistics.Win.UltraWinTree.UltraTreeNode
        '---
        Try

            'Picks the specified node
            For Each ndServerGroup In Me.TreeView.Nodes(0).Nodes
                ' Groups are matched by display text, so szServerGroupName must equal a group
                ' node's Text exactly.
                If ndServerGroup.Text = szServerGroupName Then Exit For
                ndServerGroup = Nothing
            Next ndServerGroup

            'Choosing the right manager
            Select Case enmType

                ' Every child of a group is expected to carry a TreeViewNodeContainer holding
                ' a DBManager. The duplicate check compares the Server name of each one.
                Case Servers.SERVER_TYPE.MSSQL_2000     'MSSQL 2000 Selected

                    'Checks for existing server with the given name
                    For Each ndExistingServer In ndServerGroup.Nodes
                        'Loading the DBManager
                        ctlDBManager_MSSQL2000 = CType(CType(ndExistingServer.Tag, TreeViewNodeContainer).ContainedObject, Servers.SQL2k.DBManager)
                        'Actual check
                        If CType(ctlDBManager_MSSQL2000, Servers.Server).ServerName = szName Then
                            ' A duplicate stops here, before the node, the project entry and
                            ' the group expansion.
                            MsgBox("Server " & szName & " already exists in the " & szServerGroupName & " server group.", MsgBoxStyle.Exclamation, Application.ProductName)
                            Exit Sub
                        End If
                    Next

                    'Adding the server node
                    ctlDBManager_MSSQL2000 = New Servers.SQL2k.DBManager(szName, szLogin, szPassword)
                    ' The key joins the group name, the node type and the server name, so the
                    ' same server name can sit in two groups. The text adds the type in
                    ' brackets, so "SRV1" gives "SRV1 [MSSQL 2000]".
                    ndServer = ndServerGroup.Nodes.Add(szServerGroupName & "_" & TREEVIEW_NODE_TYPE.TYPE_SERVER & "_" & szName, szName & " [MSSQL 2000]")
                    With ndServer
                        .LeftImages.Add(TREEVIEW_ICON.SERVER_RUNNING)
                        objTNC = New TreeViewNodeContainer(TREEVIEW_NODE_TYPE.TYPE_SERVER, Servers.SERVER_TYPE.MSSQL_2000)
                        With objTNC
                            .ContainedObject = ctlDBManager_MSSQL2000
                            ' True because the server's only child, the Databases folder, is
                            ' added below. BeforeExpand does not load server nodes in any
                            ' case.
                            .HasPopulatedChildren = True
                        End With
                        .Tag = objTNC
                    End With

                    'Adds the server to the project
                    If bAddToProject Then g_objProject.AddServer(szServerGroupName, Servers.SERVER_TYPE.MSSQL_2000, szName, szLogin, szPassword)

                    'Choosing the right folder for the Databases
                    objFolder_Databases = New Folder(ctlDBManager_MSSQL2000, Servers.SQL2k.TREEVIEW_NODE_TYPE.FOLDER_DATABASES)

                    'Adds its databases folder
                    'Temporarily - FAKE folder (only for the databases case)
                    ndDatabases = ndServer.Nodes.Add("", "Databases")
                    With ndDatabases
                        .LeftImages.Add(TREEVIEW_ICON.FOLDER)
                        objTNC = New TreeViewNodeContainer(TREEVIEW_NODE_TYPE.TYPE_FOLDER, Servers.SERVER_TYPE.MSSQL_2000)
                        .Tag = objTNC
                        With objTNC
                            .ContainedObject = objFolder_Databases
                            .HasPopulatedChildren = False
                        End With
                        ' The placeholder child gives the folder something to expand. The
                        ' first expand raises BeforeExpand, which sees HasPopulatedChildren =
                        ' False and has the folder object fill the node.
                        .Nodes.Add("", "FAKE")
                    End With

            End Select

            'Expands the servers group
            ndServerGroup.Expanded = True

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "TreeView_AddServer", "", "")
        Finally
            ndDatabases = Nothing
            ndServer = Nothing
            ndServerGroup = Nothing
            ndExistingServer = Nothing
        End Try
    End Sub

    'Handles edit server action
    Private Sub TreeView_EditServer()
        Dim frmRegistration As frmServer_NewRegistration
        Dim drResult As DialogResult
        'Variables for choosing the right controls
        Dim intServerIndex As Integer
        Dim uctRegistration_SQL2k As Servers.SQL2k.ctlServerRegistration_SQL2k
        '---
        Try

            ' The registration form is built from the selected node's container, which must
            ' hold a Servers.Server, so a server node has to be selected.
            Me.Cursor = Cursors.WaitCursor

            'If there is a selected item to edit
            If TreeView.SelectedNodes.Count > 0 Then

                'Creating a new registration form
                frmRegistration = New frmServer_NewRegistration(Servers.SERVER_TYPE.MSSQL_2000, CType(CType(TreeView.SelectedNodes(0).Tag, TreeViewNodeContainer).ContainedObject, Servers.Server))

                'Showing the registration form modally
                drResult = frmRegistration.ShowDialog()

                'Depending on the user's choice "adds server or returns"
                If drResult = DialogResult.OK Then
                    'Gets the server selection index
                    'NOTE: Currently only MSSQL 2000 supported
                    intServerIndex = frmRegistration.cbServerType.SelectedIndex

                    Select Case intServerIndex

                        Case 0      'MSSQL 2000 selection
                            If frmRegistration.pnlServerConnection.Controls.Count > 0 Then
                                uctRegistration_SQL2k = frmRegistration.pnlServerConnection.Controls(0)
                                'Adds the new server
                                If Not IsNothing(uctRegistration_SQL2k) Then
                                    ' Only the project record changes here. The node text and
                                    ' the DBManager in its tag keep the values they had. The
                                    ' group name comes from the selected node's parent.
                                    With uctRegistration_SQL2k

                                        'Adds the changes to the project
                                        g_objProject.EditServer(TreeView.SelectedNodes(0).Parent.Text, Servers.SERVER_TYPE.MSSQL_2000, .cbServerName.Text, .txtUsername.Text, .txtPassword.Text)

                                    End With
                                End If
                            End If

                    End Select

                End If

            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "TreeView_EditServer", "", "")

        Finally
            ' The form exists only when a node was selected, hence the check.
            If Not IsNothing(frmRegistration) Then frmRegistration.Dispose()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub TreeView_BeforeExpand(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.CancelableNodeEventArgs) Handles TreeView.BeforeExpand
        Dim ndTopNode As Infragistics.Win.UltraWinTree.UltraTreeNode
        Try

            ' The top node is remembered before population so that adding children does not
            ' leave the view scrolled. Finally restores it on every path, including errors.
            Me.Cursor = Cursors.WaitCursor

            'Gets the top node of the tree (not to stay on new one's must (aftr population)
            ndTopNode = Me.TreeView.TopNode

            'Gets the node's tag and container
            With CType(CType(e.TreeNode, Infragistics.Win.UltraWinTree.UltraTreeNode).Tag, TreeViewNodeContainer)

                'Makes sure the reference is not nothing
                If IsNothing(CType(CType(e.TreeNode, Infragistics.Win.UltraWinTree.UltraTreeNode).Tag, TreeViewNodeContainer)) Then
                    ' Leaving here still runs Finally, so the saved top node is restored and
                    ' the cursor reset even when the node has no container.
                    Exit Sub
                End If

                Select Case .NodeType
                    ' Only database and folder nodes load lazily. HasPopulatedChildren is set
                    ' only after TreeView_Populate returns, so if population throws, the flag
                    ' stays False and the next expand tries again.
                    Case TREEVIEW_NODE_TYPE.SERVER_DATABASE, TREEVIEW_NODE_TYPE.TYPE_FOLDER

                        'If not populated already - populating children now
                        If Not .HasPopulatedChildren Then
                            'Expands the node
                            .ContainedObject.TreeView_Populate(CType(e.TreeNode, Infragistics.Win.UltraWinTree.UltraTreeNode))

                            'Sets the "HasPopulatedChildren" property to true
                            .HasPopulatedChildren = True


                            'Updates the node's tag
                            CType(e.TreeNode, Infragistics.Win.UltraWinTree.UltraTreeNode).Tag = CType(CType(e.TreeNode, Infragistics.Win.UltraWinTree.UltraTreeNode).Tag, TreeViewNodeContainer)
                        End If

                End Select

            End With

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "TreeView_BeforeExpand", "", "")
        Finally
            'Set the top node
            TreeView.TopNode = ndTopNode
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub TreeView_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TreeView.DoubleClick
        Dim objModel As ITreeViewNodeContainable

        Try

            Me.Cursor = Cursors.WaitCursor

            'Checks for selected nodes
            If TreeView.SelectedNodes.Count > 0 Then

                'Gets the container of the selected node, to check for its type
                With CType(CType(TreeView.SelectedNodes(0), Infragistics.Win.UltraWinTree.UltraTreeNode).Tag, TreeViewNodeContainer)

                    'Checks if it is not nothing
                    If IsNothing(CType(TreeView.SelectedNodes(0), Infragistics.Win.UltraWinTree.UltraTreeNode).Tag) Then Exit Sub

                    ' Double-click reuses the menu commands through PerformClick, so it
                    ' behaves like choosing them from the menu.
                    Select Case .NodeType

                        ' The contained object of a folder must implement
                        ' ITreeViewNodeContainable, or the implicit conversion below throws.
                        Case TREEVIEW_NODE_TYPE.TYPE_FOLDER

                            'Loading the model
                            objModel = .ContainedObject

                            'Makes sure the reference is not nothing
                            If IsNothing(objModel) Then Exit Sub

                            ' Only MSSQL 2000 folders whose model is one of the types listed
                            ' below open a diagram. Other model types do nothing.
                            Select Case .ParentServerType
                                'Supplies functionality for MSSQL2000
                                Case Servers.SERVER_TYPE.MSSQL_2000
                                    Select Case objModel.NodeType
                                        Case Servers.SQL2k.TREEVIEW_NODE_TYPE.TABLE, Servers.SQL2k.TREEVIEW_NODE_TYPE.VIEW, Servers.SQL2k.TREEVIEW_NODE_TYPE.STORED_PROCEDURE, _
                                        Servers.SQL2k.TREEVIEW_NODE_TYPE.DEFAULT, Servers.SQL2k.TREEVIEW_NODE_TYPE.RULE, Servers.SQL2k.TREEVIEW_NODE_TYPE.TRIGGER, _
                                        Servers.SQL2k.TREEVIEW_NODE_TYPE.DATATYPE, Servers.SQL2k.TREEVIEW_NODE_TYPE.FUNCTION

                                            'Show the relationships diagram of the model
                                            mnuView_OpenRelationshipsDiagram.PerformClick()


                                    End Select
                            End Select

                        Case TREEVIEW_NODE_TYPE.DIAGRAM

                            'Loads the template
                            mnuView_Open.PerformClick()

                    End Select

                End With

            End If

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "TreeView_DoubleClick", "", "")
        End Try
    End Sub

#End Region

#Region "Implementation of mnuFile - UltraCommand"

    Private Sub mnuFile_Exit_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_Exit.Click
        Try


            Me.Close()
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_Exit_Click", "", "")
        End Try
    End Sub

    Private Sub mnuFile_NewProject_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_NewProject.Click
        Dim frm_PopUp_Hint As frmPopUp_Hint

        Try

            ' With a project already open, the user is asked to save first, then the project
            ' is closed and replaced. The save step runs mnuFile_SaveProject, which only shows
            ' the evaluation notice.
            Me.Cursor = Cursors.WaitCursor

            'Creates new Project
            'Checks if a project file already exists in the memory
            If IsNothing(g_objProject) Then
                'Create new project
                g_objProject = New General.Project
            Else
                'Already exists -> check if it's changed so far
                'Asks the user if the project has been saved
                If MsgBox("Project file already open. Do you want to save it?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Application.ProductName) = MsgBoxResult.Yes Then
                    'Saves the project
                    Me.mnuFile_SaveProject.PerformClick()
                End If

                'Closes the project
                Me.mnuFile_CloseProject.PerformClick()

                'Create new project
                g_objProject = New General.Project

            End If

            'Registers "basic" servers' groups folders
            TreeView.Nodes.Clear()
            '------
            TreeView.Nodes.Add(1, "Server Groups")
            ' The root is always Nodes(0). The group and server routines read
            ' Me.TreeView.Nodes(0) as the server groups folder. The root's container holds
            ' g_objProject.
            With CType(TreeView.Nodes(0), Infragistics.Win.UltraWinTree.UltraTreeNode)
                .LeftImages.Add(TREEVIEW_ICON.DATABASE_SERVERS)

                'Also adds the new Node's Tag into it
                .Tag = New TreeViewNodeContainer(TREEVIEW_NODE_TYPE.TYPE_ROOT_SERVERS_FOLDER, Servers.SERVER_TYPE.UNDEFINED, g_objProject)
            End With
            '-----
            TreeView.Nodes(0).Nodes.Add(2 & "_Main Group", "Main Group")
            ' The Main Group is registered with the project directly rather than through
            ' TreeView_AddServersGroup. It is then selected so that TreeView_AddServer, which
            ' reads SelectedNodes(0), puts the first server into it. Cancel in that dialog
            ' leaves the group empty.
            With CType(TreeView.Nodes(0).Nodes(0), Infragistics.Win.UltraWinTree.UltraTreeNode)
                .LeftImages.Add(TREEVIEW_ICON.ID_SERVER_ELEMENT)

                'Also adds the new Node's Tag into it
                .Tag = New TreeViewNodeContainer(TREEVIEW_NODE_TYPE.TYPE_SERVERS_FOLDER, Servers.SERVER_TYPE.UNDEFINED)
            End With

            'Adds the main group to the project
            g_objProject.AddServersGroup("Main Group")

            'Expand the tree
            TreeView.Nodes(0).Expanded = True

            'Select the main group
            TreeView.Nodes(0).Nodes(0).Selected = True

            'Try to add a server
            TreeView_AddServer()

            'Show a hint, informing the user for the possibility not to show the hint
            frm_PopUp_Hint = New frmPopUp_Hint
            ' Show is modeless, so this method returns while the hint stays open, and the hint
            ' form is not disposed here.
            frm_PopUp_Hint.Show()

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_NewProject_Click", "", "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuFile_AddItem_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_AddItem.Click
        Try

            Me.Cursor = Cursors.WaitCursor

            'Check its Node's Tag
            If Not IsNothing(TreeView.SelectedNodes(0)) Then
                With CType(CType(TreeView.SelectedNodes(0), Infragistics.Win.UltraWinTree.UltraTreeNode).Tag, TreeViewNodeContainer)

                    'Checks if it is not nothing
                    If IsNothing(CType(TreeView.SelectedNodes(0), Infragistics.Win.UltraWinTree.UltraTreeNode).Tag) Then Exit Sub

                    Select Case .NodeType

                        ' Server nodes take no action. Node types not listed also fall through
                        ' silently.
                        Case TREEVIEW_NODE_TYPE.TYPE_SERVER

                        Case TREEVIEW_NODE_TYPE.TYPE_ROOT_SERVERS_FOLDER
                            'Adds server folder
                            TreeView_AddServersGroup()

                        Case TREEVIEW_NODE_TYPE.TYPE_SERVERS_FOLDER
                            'Adds a new server
                            TreeView_AddServer()

                    End Select
                End With
            End If

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_AddItem_Click", "", "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuFile_SaveProject_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_SaveProject.Click
        ' The project is never written here. mnuFile_NewProject_Click and
        ' mnuFile_SaveItem_Click reach this notice through PerformClick.
        Try

            'Shows evaluation version limitation message
            MsgBox("This functionality is unavaliable in Evaluation version.", MsgBoxStyle.Information, Application.ProductName)

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_SaveProject_Click", "", "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuFile_SaveProjectAs_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_SaveProjectAs.Click
        Try

            'Shows evaluation version limitation message
            MsgBox("This functionality is unavaliable in Evaluation version.", MsgBoxStyle.Information, Application.ProductName)

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_SaveProjectAs_Click", "", "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuFile_SaveItem_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_SaveItem.Click
        Dim idcControl As IDocument

        Try

            Me.Cursor = Cursors.WaitCursor

            'Checks if there are documents loaded
            If Not IsNothing(Me.DocumentManager.FocusedDocument) Then

                'Sets the cursor
                Cursor.Current = Cursors.WaitCursor

                'Saves the current focused item
                idcControl = Me.DocumentManager.FocusedDocument.Control
                ' The focused document's Control must implement IDocument. After it saves,
                ' mnuFile_SaveProject runs, so the evaluation notice follows every item save.
                idcControl.Save()

            End If
            'Saves the project parameters
            Me.mnuFile_SaveProject.PerformClick()

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_SaveItem_Click", "", "")
        Finally
            'Sets the cursor
            idcControl = Nothing
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuFile_SaveAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuFile_SaveAll.Click
        Try

            'Shows evaluation version limitation message
            MsgBox("This functionality is unavaliable in Evaluation version.", MsgBoxStyle.Information, Application.ProductName)

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuFile_SaveAll_Click", "", "")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

#End Region

End Class
