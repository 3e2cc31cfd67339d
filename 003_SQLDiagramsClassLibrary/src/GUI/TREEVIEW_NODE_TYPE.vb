' Numbers the kinds of tree nodes, then maps alternate names onto six of the base values. For
' example, TYPE_SERVER, eServer and SERVER all equal 3.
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
        ' Names the program (004) uses for the same node types.
        TYPE_ROOT_SERVERS_FOLDER = SERVERS_ROOT
        eProject = SERVERS_ROOT
        SERVERS_GROUPS = SERVERS_ROOT
        TYPE_SERVERS_FOLDER = SERVERS_GROUP
        eServersGroup = SERVERS_GROUP
        TYPE_SERVER = SERVER_SQL
        eServer = SERVER_SQL
        SERVER = SERVER_SQL
        TYPE_FOLDER = SERVER_USERDEFINED
        [OBJECT] = SERVER_USERDEFINED
        ''' <summary>
        ''' eServerInstance equals DEFAULT, which is 0.
        ''' </summary>
        eServerInstance = [DEFAULT]
    End Enum
#End Region
End Namespace
