Namespace General
''' <summary>
''' Module members are reachable across the namespace without a qualifier; this constant is private.
''' </summary>
Module MyHelper
    Private Const CLASS_NAME As String = "General.MyHelper"

End Module
End Namespace
