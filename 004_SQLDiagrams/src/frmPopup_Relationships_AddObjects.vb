''' <summary>
''' A dialog form that clones the child nodes found under the first child of a supplied tree node
''' into its available tree, and fully expands the clone whose text equals the default database
''' name. ChangeState then enables the Add, Remove and OK buttons from the contents and selections
''' of the available and selected trees. Errors are passed to ErrorHandlerHelper.RaiseError.
''' </summary>
Public Class frmPopup_Relationships_AddObjects

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal objRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode, _
                  ByVal szDefaultDatabaseName As String)
        MyBase.New()

        InitializeComponent()

        Try
            Dim objTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode
            Dim intKeyIndex As Integer

            'Add root databases' contents to the "Add..." treeview..

            For Each objTreeNode In objRootTreeNode.Nodes(0).Nodes
                ' Clones are added so the caller's tree is left unchanged, and the returned index
                ' locates the clone to expand.
                intKeyIndex = Me.treeView_Avaliable.Nodes.Add(objTreeNode.Clone)

                'Pre-expand the current database
                '------------------------------
                If objTreeNode.Text = szDefaultDatabaseName Then
                    treeView_Avaliable.Nodes(intKeyIndex).ExpandAll()
                End If
            Next

            ' The selected tree is empty here, so Remove and OK start disabled.
            ChangeState()


        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(Me.Name, "FillTreeView", "", "")

        End Try
    End Sub

    Private Sub ChangeState()
        Try
            If treeView_Avaliable.Nodes.Count = 0 OrElse _
                treeView_Avaliable.SelectedNodes.Count = 0 Then
                Me.cmdAdd.Enabled = False
            Else
                Me.cmdAdd.Enabled = True
            End If

            If treeView_Selected.Nodes.Count = 0 OrElse _
                treeView_Selected.SelectedNodes.Count = 0 Then
                Me.cmdRemove.Enabled = False
            Else
                Me.cmdRemove.Enabled = True
            End If

            'OK button
            '---------
            If treeView_Selected.Nodes.Count = 0 Then
                Me.cmdOK.Enabled = False

            Else
                Me.cmdOK.Enabled = True

            End If

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(Me.Name, "ChangeState", "", "")

        End Try
    End Sub

End Class
