Namespace Database.Servers
    Public Enum SERVER_TYPE
        NOTAPPLICABLE = -1
        SQL2k = 0
        SQL7 = 1
        SQL6_5 = 2
        ' Names the program (004) uses for the same server types.
        MSSQL_2000 = SQL2k
        MS_SQL_SERVER = SQL2k
        SQL_2000 = SQL2k
        eServer_SQL2k = SQL2k
        UNDEFINED = NOTAPPLICABLE
    End Enum
End Namespace
