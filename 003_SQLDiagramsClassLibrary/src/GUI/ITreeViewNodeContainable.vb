' Contract for objects kept in tree nodes: report a node type and fill a given node's children.
Namespace GUI
    Public Interface ITreeViewNodeContainable

#Region "ITreeException"
        '// TreeView_Populate()
        Sub TreeView_Populate(ByRef objNode As Infragistics.Win.UltraWinTree.UltraTreeNode)

        '// NodeType
        Property NodeType() As Integer
#End Region

    End Interface
End Namespace
