' Holds one constraint's cascade delete and update flags, enabled and replication flags, its keys
' text, and whether it is one-to-one.
Namespace Database.Servers.SQL2k
    Public Structure ConstraintExtendedInformation
        Dim CascadeDelete As Boolean
        Dim CascadeUpdate As Boolean
        Dim Enabled As Boolean
        Dim EnforceForReplication As Boolean
        Dim Keys As String
        Dim IsOneToOne As Boolean
    End Structure
End Namespace
