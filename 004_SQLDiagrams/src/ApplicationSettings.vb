''' <summary>
''' Holds a build version string for the whole application, filled from the running assembly's
''' version by ApplicationSettings_Load; any failure there is swallowed.
''' </summary>
Module ApplicationSettings

    Public g_szApplicationBuildVersion As String = ""

#Region "Public"

    Public Sub ApplicationSettings_Load()

        Try
            g_szApplicationBuildVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        Catch
        End Try

    End Sub

#End Region

End Module
