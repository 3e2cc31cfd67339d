' Indexes passed to LeftImages.Add on tree nodes to pick each node's icon, from servers down to
' defaults.
Namespace GUI
#Region "TREEVIEW_ICON"
    Public Enum TREEVIEW_ICON
        FOLDER = 0
        DATABASE_SERVERS = 1
        DATABASE_GROUP = 2
        SERVER_RUNNING = 3
        SERVER_UNKNOWN = 4
        DATABASE = 5
        TABLES_GROUP = 6
        VIEWS_GROUP = 7
        STOREDPROCEDUERES_GROUP = 8
        FUNCTIONS_GROUP = 9
        TRIGGERS_GROUP = 10
        TABLE = 11
        VIEW = 12
        STOREDPROCEDURE = 13
        [FUNCTION] = 14
        TRIGGER = 15
        DIAGRAMS_GROUP = 16
        DIAGRAM_RELATIONSHIPS = 17
        USERDEFINED_DATATYPE_GROUP = 18
        USERDEFINED_DATATYPE = 19
        RULES_GROUP = 20
        RULE = 21
        DEFAULTS_GROUP = 22
        [DEFAULT] = 23
        ''' <summary>
        ''' An alias that shares the value 2 with DATABASE_GROUP.
        ''' </summary>
        ID_SERVER_ELEMENT = DATABASE_GROUP
    End Enum
#End Region
End Namespace
