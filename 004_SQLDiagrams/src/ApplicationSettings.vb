Module ApplicationSettings

    ''' <summary>
    ''' Starts as an empty string, so readers see no version until it is assigned.
    ''' </summary>
    Public g_szApplicationBuildVersion As String = ""

#Region "Public"

    Public Sub ApplicationSettings_Load()

        Try

        Catch
        End Try

    End Sub

#End Region

End Module
