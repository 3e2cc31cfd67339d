' A Windows Forms control that collects a server name, an authentication mode and login
' credentials for a server registration. Populate loads the fields from a Server (cast to
' DBManager) and keeps that object. ValidateSettings test-connects through SQLDMO and, only on
' success, SaveSettings writes the fields back into the kept object. The server list is fetched
' lazily on the first drop-down. Event handlers enable the authorization group only while a server
' name is present, and enable the credential boxes only for SQL authentication.
Namespace Database.Servers.SQL2k
Public Class ctlServerRegistration_SQL2k
    Implements IServerRegistrationControl

#Region "Declarations"
    ''' <summary>
    ''' Set after the first drop-down attempt even when listing fails, so the server list is
    ''' requested at most once per control instance.
    ''' </summary>
    Private m_bSQLServersListPopulated As Boolean = False
    ''' <summary>
    ''' The object passed to Populate. SaveSettings writes into it, so nothing is saved unless
    ''' Populate ran first.
    ''' </summary>
    Private m_objServer As Server
#End Region

#Region "Constructors/Destructors"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

#Region "Properties"
    Public Property ServerName() As String
        Get
            ServerName = cbServerName.Text
        End Get
        Set(ByVal Value As String)
            cbServerName.Text = Value
        End Set
    End Property
    Public Property IsWindowsAuthenticated() As Boolean
        Get
            If rbAuthenticationMethod_Windows.Checked Then
                IsWindowsAuthenticated = True
            Else
                IsWindowsAuthenticated = False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' Sets both radio buttons explicitly so exactly one is checked after assignment.
            If Value Then
                rbAuthenticationMethod_Windows.Checked = True
                rbAuthenticationMethod_SQL.Checked = False
            Else
                rbAuthenticationMethod_Windows.Checked = False
                rbAuthenticationMethod_SQL.Checked = True
            End If
        End Set
    End Property
    Public Property Username() As String
        Get
            Username = txtUsername.Text
        End Get
        Set(ByVal Value As String)
            txtUsername.Text = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Password = txtPassword.Text
        End Get
        Set(ByVal Value As String)
            txtPassword.Text = Value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Fills the combo box the first time the list opens. Listing errors are swallowed, so the user
    ''' can still type a name by hand.
    ''' </summary>
    Private Sub cbServerName_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbServerName.DropDown
        Dim clsDB As DBManager
        Dim lServers As SQLDMO.NameList
        Dim sServerName As String
        Try
            Cursor = Cursors.WaitCursor
            clsDB = New DBManager
            ' Skips the lookup if it was already tried or if the combo already holds items.
            If m_bSQLServersListPopulated = False And cbServerName.Items.Count = 0 Then
                Try
                    ' Each name in the returned SQLDMO NameList is added as a plain string item.
                    lServers = clsDB.GetServersList
                    For Each sServerName In lServers
                        cbServerName.Items.Add(sServerName)
                    Next
                Catch
                End Try
                m_bSQLServersListPopulated = True
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Name, "cbServerName_DropDown", "")
        Finally
            Cursor = Cursors.Default
            lServers = Nothing
            clsDB.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Enables the authorization group only while the server name text is non-empty; clearing the
    ''' text disables it again.
    ''' </summary>
    Private Sub cbServerName_Set(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbServerName.TextChanged, cbServerName.SelectedIndexChanged
        Try
            If cbServerName.Text <> "" Then
                grAuthorization.Enabled = True
            Else
                grAuthorization.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Name, "cbServerName_Set", "")
        End Try
    End Sub
    ''' <summary>
    ''' Runs on any radio, credential or server name change. The username and password boxes are
    ''' enabled only when Windows authentication is not checked.
    ''' </summary>
    Private Sub Anything_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAuthenticationMethod_Windows.CheckedChanged, rbAuthenticationMethod_SQL.CheckedChanged, txtUsername.TextChanged, txtPassword.TextChanged, cbServerName.TextChanged
        Dim bIsWindowsAuthenticated As Boolean = True
        Try
            If rbAuthenticationMethod_Windows.Checked = bIsWindowsAuthenticated Then
                txtUsername.Enabled = False
                txtPassword.Enabled = False
            Else
                txtUsername.Enabled = True
                txtPassword.Enabled = True
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Name, "Anything_CheckedChanged", "")
        End Try
    End Sub
    ''' <summary>
    ''' Locks the server name so only authentication details can change. objServer must be a
    ''' DBManager, or the cast fails into the error handler.
    ''' </summary>
    Public Sub Populate(ByVal objServer As Server) Implements IServerRegistrationControl.Populate
        Try
            cbServerName.Enabled = False
            m_objServer = objServer
            With CType(objServer, DBManager)
                txtUsername.Text = .Login
                txtPassword.Text = .Password
                cbServerName.Text = .ServerName
                ' Infers the mode from the stored login: an empty login selects Windows
                ' authentication, and any non-empty login selects SQL authentication.
                If txtUsername.Text = "" Then
                    rbAuthenticationMethod_Windows.Checked = True
                Else
                    rbAuthenticationMethod_SQL.Checked = True
                End If
            End With
        Catch
            ErrorHandlerHelper.RaiseError(Name, "Populate", "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only if a live connection succeeds and the server's major version is 8; in that
    ''' case the values are also saved.
    ''' </summary>
    Public Function ValidateSettings() As Boolean Implements IServerRegistrationControl.ValidateSettings
        Dim bValidateSettings As Boolean = True
        Dim oSQLServer As SQLDMO.SQLServer2
        Try
            Cursor = Cursors.WaitCursor
            oSQLServer = New SQLDMO.SQLServer2Class
            ' With Windows authentication, LoginSecure is set and the credential boxes are
            ' cleared, so both the connect call and the saved settings carry empty username and
            ' password.
            If rbAuthenticationMethod_Windows.Checked Then
                oSQLServer.LoginSecure = True
                txtUsername.Text = ""
                txtPassword.Text = ""
            End If
            If bValidateSettings Then
                'Check to see if the connection details are valid by connecting to database
                'Check to see if server is SQL2k at least
                Try
                    oSQLServer.Connect(ServerName, Username, Password)
                    ' VersionMajor is compared as text, so a major version of 9 produces the
                    ' warning and a False result.
                    If oSQLServer.VersionMajor <> "8" Then
                        bValidateSettings = False
                        MsgBox("You can only connect to SQL Server 2000 instances. This is v." & oSQLServer.VersionMajor & " instance.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Data validation")
                    End If
                    ' Runs only when Connect succeeded; a failure in Connect jumps straight to the
                    ' catch below.
                    oSQLServer.DisConnect()
                Catch
                    bValidateSettings = False
                    MsgBox("Cannot connect to SQL Server using data specified.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "SQL Server connection")
                End Try
            End If
            ' Saving happens only after a successful validation, so a rejected server leaves the
            ' kept object unchanged.
            If bValidateSettings Then SaveSettings()
            ValidateSettings = bValidateSettings
        Catch
            ErrorHandlerHelper.RaiseError(Name, "ValidateSettings", "")
        Finally
            oSQLServer = Nothing
            Cursor = Cursors.Default
        End Try
    End Function
    ''' <summary>
    ''' Copies the current control values into the DBManager kept by Populate. It does nothing if
    ''' Populate was never called.
    ''' </summary>
    Private Sub SaveSettings()
        Try
            If Not IsNothing(m_objServer) Then
                With CType(m_objServer, DBManager)
                    .ServerName = cbServerName.Text
                    .Login = txtUsername.Text
                    .Password = txtPassword.Text
                End With
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Name, "SaveSettings", "")
        End Try
    End Sub
    ''' <summary>
    ''' szMessage is reset, then one line is appended per failure. Failing to create
    ''' SQLDMO.Application reaches the outer catch with an install hint. Failing only on
    ''' UserDefinedFunction reports a version-check failure.
    ''' </summary>
    Public Function ValidateRequirements(ByRef szMessage As String) As Boolean Implements IServerRegistrationControl.ValidateRequirements
        Dim bValidateRequirements As Boolean = True
        Try
            szMessage = ""
            Dim oSQLDMO As Object
            oSQLDMO = New SQLDMO.Application
            Try
                oSQLDMO = New SQLDMO.UserDefinedFunction
            Catch
                bValidateRequirements = False
                szMessage &= "SQL Server client components version check failed." & vbCrLf
            Finally
                oSQLDMO = Nothing
            End Try
        Catch
            bValidateRequirements = False
            szMessage &= "SQL Server client components initialisation failed." & vbCrLf & "Please install Microsoft(R) SQL Server client tools 2000." & vbCrLf
        End Try
        ' True only when both SQLDMO objects were created without error.
        Return bValidateRequirements
    End Function
#End Region

End Class
End Namespace
