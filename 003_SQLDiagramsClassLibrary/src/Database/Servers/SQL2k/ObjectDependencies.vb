' Describes one dependent object by numeric type, name and owner.
Namespace Database.Servers.SQL2k
    Public Structure ObjectDependencies
        Dim Type As Integer
        Dim Name As String
        Dim Owner As String
    End Structure
End Namespace
