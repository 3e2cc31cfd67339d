Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k

Namespace Library

    <Collection("Library")>
    Public Class ServerRegistrationTests

        ''' <summary>
        ''' A wrong password is refused with a message and leaves the registration as it was; the
        ''' right SQL login passes the connect and version check and is written into the DBManager.
        ''' </summary>
        <Fact>
        Public Sub ValidateSettings_RefusesAWrongLoginAndSavesTheRightOne()
            LibraryServer.WriteServer()
            Dim objServer As New DBManager("OLD", "", "")
            Using objControl As New ctlServerRegistration_SQL2k
                Dim szMessage As String = Nothing
                Assert.True(objControl.ValidateRequirements(szMessage))
                Assert.Equal("", szMessage)

                objControl.Populate(objServer)
                Assert.True(objControl.IsWindowsAuthenticated)
                objControl.ServerName = LibraryServer.SERVER_NAME
                objControl.IsWindowsAuthenticated = False
                objControl.Username = LibraryServer.LOGIN
                objControl.Password = "wrong"

                Dim colBoxes As List(Of String) = LibraryServer.AnswerMessageBoxes(Sub() Assert.False(objControl.ValidateSettings()))
                Assert.Equal({"SQL Server connection"}, colBoxes)
                Assert.Equal("OLD", objServer.ServerName)

                objControl.Password = LibraryServer.PASSWORD
                Assert.True(objControl.ValidateSettings())
                Assert.Equal(LibraryServer.SERVER_NAME, objServer.ServerName)
                Assert.Equal(LibraryServer.LOGIN, objServer.Login)
                Assert.Equal(LibraryServer.PASSWORD, objServer.Password)
            End Using
        End Sub

    End Class

End Namespace
