Namespace Database.Servers.SQL2k.Objects
    ''' <summary>
    ''' Name and owner shared by every SQL2k database object.
    ''' </summary>
    Public Interface IDatabaseObjectCommonProperties

        Property Name() As String
        Property Owner() As String

    End Interface
End Namespace
