''' <summary>
''' Re-raises the error held in Err with a "[source].module.procedure" prefix, so callers further up
''' can see where the failure happened. RaiseError must be called while Err still holds that
''' failure, usually from a Catch block. It reads Err's source, number and description and builds
''' the prefix through GetErrSourceDescription. Errors from one interop source are shown in a
''' message box instead and are not raised again. ComposeAdditionalDescription builds the optional
''' suffix that RaiseError appends.
''' </summary>
Module ErrorHandlerHelper

  Private Const MODULE_NAME As String = "ErrorHandlerHelper"

  '*****************************************************************************
  'Function: RaiseError
  'Description: Standard error raiser of a COM component
  '*****************************************************************************
  Public Sub RaiseError(ByVal szModuleName As String, _
                        ByVal szFunctionName As String, _
                        Optional ByVal szAdditionalDescription As String = "")
    Dim szErrSourceDescription As String

    'if error source is SourceSafe Server from Microsoft
    If Err.Source = "Interop.SourceSafeTypeLib" Then
      ' Such errors stop here; the user sees them and the caller carries on.
      MsgBox("Error number: " & Err.Number & vbCrLf & "Description: " & Err.Description, _
             MsgBoxStyle.Exclamation, _
             "Error: " & Err.Source)
    Else
      szErrSourceDescription = GetErrSourceDescription(szModuleName, szFunctionName)

        ' A zero Err.Number becomes vbObjectError, so the raised error always has a nonzero
        ' number; with source "App", module "M", procedure "P" and description "Bad", the message
        ' is "[App].M.P - Bad" plus the suffix.
        Err.Raise(IIf(Err.Number = 0, vbObjectError, Err.Number), Err.Source, szErrSourceDescription & " - " & Err.Description & szAdditionalDescription)
    End If
  End Sub

  '*****************************************************************************
  'Function: ComposeAdditionalDescription
  '*****************************************************************************
  Public Function ComposeAdditionalDescription(ByVal lErrorNumber As Object, _
                                               ByVal szDescription As Object) As String
        Dim szAddDescription As String

        ' The leading line break puts the suffix on its own line, because RaiseError appends it
        ' with no separator.
        szAddDescription = "" & vbCrLf & _
                           "TelleraVSS additional error information:" & vbCrLf & _
                           "Application error number: " & lErrorNumber & vbCrLf & _
                           szDescription

        Return (szAddDescription)
    End Function

  '*****************************************************************************
  'Function: GetErrSourceDescription
  '*****************************************************************************
  Private Function GetErrSourceDescription(ByVal modName As String, ByVal procName As String) As String
    Dim szErrSourceDescription As String

    szErrSourceDescription = "[" & Err.Source & "]." & modName & "." & procName

    Return (szErrSourceDescription)
  End Function

End Module
