Namespace App

    ''' <summary>
    ''' frmException's error report goes where the ErrorReportUrl setting of the program's config file
    ''' points: to the receiver (stubs/ErrorReportReceiver), which stores every field; with nothing
    ''' listening there, the dialog says it could not send and still closes.
    ''' </summary>
    Public Class ErrorReportTests

        <Fact>
        Public Sub ReportIsStoredByTheReceiver()
            Dim szFolder As String = Path.Combine(Path.GetTempPath(), "ErrorReports-" & Guid.NewGuid().ToString("N"))
            Dim intPort As Integer = FreePort()
            Dim objStart As New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorReportReceiver.exe"), intPort & " """ & szFolder & """")
            objStart.UseShellExecute = False
            objStart.RedirectStandardOutput = True
            Dim objReceiver As Process = Process.Start(objStart)
            Try
                objReceiver.StandardOutput.ReadLine()   ' "Listening on ..." once it takes requests

                Assert.Equal({"Report sent.", Nothing, "False"}, SendReport(intPort, True))

                Dim objFields As New Dictionary(Of String, String)
                For Each objField As XElement In XElement.Load(Directory.GetFiles(szFolder).Single()).Elements("Field")
                    objFields.Add(objField.Attribute("Name").Value, objField.Value)
                Next
                Assert.Equal("1", objFields("Step"))
                Assert.Equal("Could not read the catalogue.", objFields("Short"))
                Assert.Equal("someone@example.org", objFields("EMail"))
                Assert.Equal("Opened the server's tables.", objFields("StepsToRecreate"))
                Assert.Contains("Login failed for user 'sa'.", objFields("Description"))
                Assert.Contains("Debug trace: frmMain.RefreshTree", objFields("Description"))
                Assert.True(objFields.ContainsKey("StackTrace"))
            Finally
                objReceiver.Kill()
                objReceiver.WaitForExit()
                If Directory.Exists(szFolder) Then Directory.Delete(szFolder, True)
            End Try
        End Sub

        <Fact>
        Public Sub StoppedReceiverIsReportedAndTheDialogStillCloses()
            ' Nothing listens on the port: a message box titled "Error report" says so, the status
            ' line stays at connecting, and the dialog closes.
            Dim arrSeen As String() = SendReport(FreePort(), False)
            Assert.StartsWith("Connecting to ", arrSeen(0))
            Assert.Equal({"Error report", "False"}, arrSeen.Skip(1).ToArray())
        End Sub

        ''' <summary>
        ''' An error in a handler (the registration dialog handed a server it cannot read) shows
        ''' frmException with the description and the details naming form, procedure and error
        ''' number; Show Details and Hide Details swap caption and height. The user unticks the
        ''' report and clicks OK.
        ''' </summary>
        <Fact>
        Public Sub ErrorInAHandlerShowsDescriptionAndDetailsThatToggle()
            ' As on the program's thread, no error is pending: an error raised by an earlier test and
            ' caught outside Visual Basic (Assert.Throws) would stay in Err.
            Err.Clear()
            Dim colSeen As New List(Of String)
            Dim tmrUser As New Timer With {.Interval = 100}
            AddHandler tmrUser.Tick, Sub()
                                         For Each frmError As frmException In Application.OpenForms.OfType(Of frmException)().ToArray()
                                             tmrUser.Stop()
                                             colSeen.Add(frmError.Controls("lblErrorDescription").Text)
                                             colSeen.Add(frmError.Controls("txtErrorDetails").Text)
                                             For intClick As Integer = 1 To 2
                                                 CType(frmError.Controls("cmdDetails"), Button).PerformClick()
                                                 colSeen.Add(frmError.Controls("cmdDetails").Text & " " & frmError.Height)
                                             Next
                                             CType(frmError.Controls("chbSendErrorReport"), CheckBox).Checked = False
                                             CType(frmError.Controls("cmdOK"), Button).PerformClick()
                                         Next
                                     End Sub
            tmrUser.Start()
            Using frmRegistration As New frmServer_NewRegistration(SQLDiagrams_Class_Library.Database.Servers.SERVER_TYPE.MSSQL_2000, Nothing)
            End Using
            tmrUser.Stop()

            Assert.Equal(4, colSeen.Count)
            Assert.StartsWith("[SQLDiagrams_Class_Library].ctlServerRegistration_SQL2k.Populate - Object reference not set to an instance of an object", colSeen(0))
            Assert.Equal("[SQLDiagrams_Class_Library].frmServer_NewRegistration.New - 91: " & colSeen(0) & "Server type = 0", colSeen(1))
            Assert.Equal({"Hide Details 555", "Show Details 375"}, colSeen.Skip(2).ToArray())
        End Sub

        ''' <summary>
        ''' Runs the dialog in an application domain whose config file names the receiver's address,
        ''' as SQLDiagrams.exe.config does for the program; returns its status line, the caption of
        ''' the message box if one came up, and whether the dialog is still visible.
        ''' </summary>
        Private Shared Function SendReport(ByVal intPort As Integer, ByVal bWithException As Boolean) As String()
            Dim szConfig As String = Path.Combine(Path.GetTempPath(), "ErrorReport-" & Guid.NewGuid().ToString("N") & ".config")
            File.WriteAllText(szConfig, "<configuration><appSettings><add key=""ErrorReportUrl"" value=""http://127.0.0.1:" & intPort & "/errorreports_add.asp"" /></appSettings></configuration>")
            Dim objSetup As New AppDomainSetup()
            objSetup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory
            objSetup.ConfigurationFile = szConfig
            Dim objDomain As AppDomain = AppDomain.CreateDomain("ErrorReport", Nothing, objSetup)
            Try
                Dim objUser As ReportUser = CType(objDomain.CreateInstanceAndUnwrap(GetType(ReportUser).Assembly.FullName, GetType(ReportUser).FullName), ReportUser)
                Return objUser.Send(bWithException)
            Finally
                AppDomain.Unload(objDomain)
                File.Delete(szConfig)
            End Try
        End Function

        ''' <summary>
        ''' A user in front of frmException as an error handler shows it: fills in e-mail and steps,
        ''' clicks OK, and clicks OK on a message box that comes up.
        ''' </summary>
        Public Class ReportUser
            Inherits MarshalByRefObject

            Public Function Send(ByVal bWithException As Boolean) As String()
                Dim objForm As New frmException()
                If bWithException Then objForm.Exception = New InvalidOperationException("Login failed for user 'sa'.")
                objForm.CustomDebugTrace = "frmMain.RefreshTree"
                objForm.Controls("lblErrorDescription").Text = "Could not read the catalogue."

                AddHandler objForm.Shown, Sub()
                                              objForm.Controls("txtEMail").Text = "someone@example.org"
                                              objForm.Controls("txtHowToRecreate").Text = "Opened the server's tables."
                                              CType(objForm.Controls("cmdOK"), Button).PerformClick()
                                          End Sub

                Dim szCaption As String = Nothing
                Dim tmrUser As New Timer With {.Interval = 100}
                AddHandler tmrUser.Tick, Sub()
                                             For Each objOpen As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                                 If objOpen Is objForm OrElse Not objOpen.Visible Then Continue For
                                                 szCaption = objOpen.Text
                                                 For Each objButton As Button In objOpen.Controls.OfType(Of Button)()
                                                     If objButton.Text = "OK" Then objButton.PerformClick()
                                                 Next
                                             Next
                                         End Sub
                tmrUser.Start()
                objForm.ShowDialog()
                tmrUser.Stop()

                Return {objForm.Controls("lblErrorDescription").Text, szCaption, objForm.Visible.ToString()}
            End Function

        End Class

        Private Shared Function FreePort() As Integer
            Dim objListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            objListener.Start()
            FreePort = CType(objListener.LocalEndpoint, Net.IPEndPoint).Port
            objListener.Stop()
        End Function

    End Class

End Namespace
