' Contract for a server registration control: check its settings, check requirements and return a
' message by reference, and fill itself from a Server.
Namespace Database.Servers
    Public Interface IServerRegistrationControl

        '// ValidateSettings()
        Function ValidateSettings() As Boolean

        '// Populate()
        Sub Populate(ByVal objServer As Server)

        '// ValidateRequirements()
        Function ValidateRequirements(ByRef szMessage As String) As Boolean

    End Interface
End Namespace
