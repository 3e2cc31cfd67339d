' Registers a database server connection. Choosing a server type in the combo creates that type's
' registration control and places it in pnlServerConnection. OK then validates that control's
' settings through IServerRegistrationControl. The second constructor opens the form for an
' existing server: it selects the type, fills the control from the server and locks the type.
' Errors in each handler go to ErrorHandlerHelper.RaiseError.
Imports SQLDiagrams_Class_Library.Database.Servers
Imports SQLDiagrams_Class_Library


Partial Public Class frmServer_NewRegistration

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

#End Region

#Region " Events "

	Private Sub cbServerType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbServerType.SelectedIndexChanged
        Dim sErr As String
        Try

            ' Only index 0 is handled. Any other selection adds no control and leaves cmdOK
            ' unchanged.
            Select Case cbServerType.SelectedIndex

                Case 0
                    Dim objSqlServerRegistrationControl As SQLDiagrams_Class_Library.Database.Servers.SQL2k.ctlServerRegistration_SQL2k

                    objSqlServerRegistrationControl = New SQLDiagrams_Class_Library.Database.Servers.SQL2k.ctlServerRegistration_SQL2k
                    ' When requirements fail, sErr holds the message shown. The control is never
                    ' added and OK stays as it was.
                    If objSqlServerRegistrationControl.ValidateRequirements(sErr) = False Then
                        MsgBox(sErr, MsgBoxStyle.Exclamation, "Requirements check")
                        Exit Sub
                    End If
                    Me.pnlServerConnection.Controls.Add(objSqlServerRegistrationControl)
                    Me.cmdOK.Enabled = True

            End Select


        Catch ex As Exception
            ErrorHandlerHelper.RaiseError(Me.Name, "cbServerType_SelectedIndexChanged", "", "")

        Finally
        End Try
	End Sub

	Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		Try

			Cursor = Cursors.WaitCursor


			' Only the first panel control is read. It must implement IServerRegistrationControl
			' or the cast throws into the Catch. With an empty panel, DialogResult is left
			' untouched.
			If Me.pnlServerConnection.Controls.Count > 0 Then

                If IsNothing(Me.pnlServerConnection.Controls(0)) = False Then


                    With CType(pnlServerConnection.Controls(0), SQLDiagrams_Class_Library.Database.Servers.IServerRegistrationControl)
                        If .ValidateSettings = True Then
                            Me.DialogResult = Windows.Forms.DialogResult.OK
                        Else
                            ' cmdOK carries no DialogResult (under Mono a button's DialogResult
                            ' closes the dialog at once), so it stays open when the settings fail.
                            Me.DialogResult = Windows.Forms.DialogResult.None
                        End If
                    End With


                End If
				
			End If

		Catch ex As Exception
			ErrorHandlerHelper.RaiseError(Me.Name, "cmdOK_Click", "", "")
		Finally
			' Runs on both paths, so the cursor resets even after RaiseError.
			Cursor = Cursors.Default
		End Try
	End Sub



#End Region
   
    Sub New(ByVal enmServerType As SERVER_TYPE, ByVal objServer As SQLDiagrams_Class_Library.Database.Servers.Server)
        MyBase.New()
        InitializeComponent()

        Try

            ' The enum value is used directly as the combo index, so SERVER_TYPE order must match
            ' the list order. Setting it fires SelectedIndexChanged, which builds the control that
            ' Populate fills below.
            Me.cbServerType.SelectedIndex = enmServerType

            If Me.pnlServerConnection.Controls.Count > 0 Then

                If IsNothing(Me.pnlServerConnection.Controls(0)) = False Then

                    With CType(Me.pnlServerConnection.Controls(0), SQLDiagrams_Class_Library.Database.Servers.IServerRegistrationControl)
                        .Populate(objServer)
                        ' Locking the type keeps the populated control from being replaced by
                        ' another selection.
                        Me.cbServerType.Enabled = False
                    End With

                End If

            End If


        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "New", "Server type = " & enmServerType, "")
        Finally
        End Try
    End Sub
End Class
