Namespace GUI
#Region "SQLDiagrams_Class_Library.GUI.TREEVIEW_NODE_TYPE"
    Public Enum TREEVIEW_NODE_TYPE
        [DEFAULT] = 0
        SERVERS_ROOT = 1
        SERVERS_GROUP = 2
        SERVER_SQL = 3
        SERVER_DATABASE = 4
        SERVER_USERDEFINED = 5
        DIAGRAM = 6
    End Enum
#End Region
End Namespace
