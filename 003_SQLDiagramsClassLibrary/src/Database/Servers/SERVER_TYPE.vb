Namespace Database.Servers
    Public Enum SERVER_TYPE
        NOTAPPLICABLE = -1
        SQL2k = 0
        SQL7 = 1
        SQL6_5 = 2
    End Enum
End Namespace
