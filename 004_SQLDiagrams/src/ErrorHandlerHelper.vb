''' <summary>
''' The program's error reporter: every handler's Catch calls RaiseError while Err still holds the
''' error being handled. It shows frmException with that error and does not re-raise, so the
''' handler carries on after its Catch.
''' </summary>
Module ErrorHandlerHelper

    Public Sub RaiseError(ByVal szModuleName As String, ByVal szProcedureName As String, ByVal szAdditionalDescription As String, ByVal szDebugTrace As String)
        ' Err is read before the form is built, e.g. module "frmMain", procedure "mnuFile_Exit_Click"
        ' gives the details "[SQLDiagrams].frmMain.mnuFile_Exit_Click - 5: <description>".
        Dim objException As Exception = Err.GetException
        Dim szDescription As String = Err.Description
        Dim szDetails As String = "[" & Err.Source & "]." & szModuleName & "." & szProcedureName & " - " & Err.Number & ": " & Err.Description & szAdditionalDescription
        Dim frmError As New frmException

        frmError.lblErrorDescription.Text = szDescription
        frmError.txtErrorDetails.Text = szDetails
        frmError.Exception = objException
        frmError.CustomDebugTrace = szDebugTrace
        frmError.ShowDialog()
        frmError.Dispose()
    End Sub

End Module
