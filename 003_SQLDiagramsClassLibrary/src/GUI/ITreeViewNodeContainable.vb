Namespace GUI
    Public Interface ITreeViewNodeContainable

#Region "ITreeException"
        '// TreeView_Populate()
        Sub TreeView_Populate(ByRef objNode As Infragistics.Win.UltraWinTree.UltraTreeNode)
#End Region

    End Interface
End Namespace
