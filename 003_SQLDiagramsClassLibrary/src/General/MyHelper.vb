Namespace General
''' <summary>
''' Module members are reachable across the namespace without a qualifier; this constant is private.
''' </summary>
Public Module MyHelper
    Private Const CLASS_NAME As String = "General.MyHelper"

    ''' <summary>
    ''' Walks up from objNode (itself included) to the database node above it; Nothing if none.
    ''' </summary>
    Public Function GetParentDatabaseNode(ByVal objNode As Infragistics.Win.UltraWinTree.UltraTreeNode) As Infragistics.Win.UltraWinTree.UltraTreeNode
        Return GetParentNodeOfType(objNode, GUI.TREEVIEW_NODE_TYPE.SERVER_DATABASE)
    End Function

    ''' <summary>
    ''' Walks up from objNode (itself included) to the servers group node above it; Nothing if none.
    ''' </summary>
    Public Function GetParentServerGroupNode(ByVal objNode As Infragistics.Win.UltraWinTree.UltraTreeNode) As Infragistics.Win.UltraWinTree.UltraTreeNode
        Return GetParentNodeOfType(objNode, GUI.TREEVIEW_NODE_TYPE.SERVERS_GROUP)
    End Function

    Private Function GetParentNodeOfType(ByVal objNode As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal enmNodeType As GUI.TREEVIEW_NODE_TYPE) As Infragistics.Win.UltraWinTree.UltraTreeNode
        Try
            While Not IsNothing(objNode)
                If TypeOf objNode.Tag Is GUI.TreeViewNodeContainer AndAlso CType(objNode.Tag, GUI.TreeViewNodeContainer).NodeType = enmNodeType Then
                    Return objNode
                End If
                objNode = objNode.Parent
            End While
            Return Nothing
        Catch
            RaiseError(CLASS_NAME, "GetParentNodeOfType", "")
        End Try
    End Function

End Module
End Namespace
