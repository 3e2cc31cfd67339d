' Shows an error dialog and, if the user ticks the report box, posts an error report to a web
' endpoint. The caller sets Exception and, optionally, CustomDebugTrace before the form is shown,
' and Load fills in the e-mail from saved settings. OK runs SendErrorReport, which packs the shown
' description, the e-mail, the recreate steps and a details block (build, runtime, OS, working
' set) into form fields and uploads them. The Details button toggles between a short and a tall
' window.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections

Public Class frmException

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private m_objException As Exception
    Private m_szCustomDebugTrace As String

#Region "Methods"

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            If chbSendErrorReport.Checked Then SendErrorReport()

            Me.Close()

        Catch
        End Try

    End Sub

    Private Sub cmdDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDetails.Click

        ' The button caption doubles as the toggle state, so the caption and the window height
        ' always change together.
        If cmdDetails.Text = "Show Details" Then

            cmdDetails.Text = "Hide Details"

            Me.Size = New System.Drawing.Size(560, 555)

        Else

            cmdDetails.Text = "Show Details"

            Me.Size = New System.Drawing.Size(560, 375)

        End If

    End Sub

    ''' <summary>
    ''' Encodes the body as ASCII, POSTs the raw bytes and decodes the reply as ASCII, so characters
    ''' outside ASCII are sent and read back as '?'.
    ''' </summary>
    Public Function PostData(ByVal sAddress As String, ByVal sData As String) As String

        Dim c As New Net.WebClient()
        Dim btaData() As Byte = System.Text.Encoding.ASCII.GetBytes(sData)
        Dim btaResponse() As Byte = c.UploadData(sAddress, "POST", btaData)
        Dim szReply As String = New String(System.Text.Encoding.ASCII.GetChars(btaResponse))

        Return szReply

    End Function

    Private Sub SendErrorReport()

        Try

            Cursor.Current = Cursors.WaitCursor

            ' Captured before the label is overwritten with the status text below; reading it
            ' later would send that status text instead.
            Dim szDescription As String = lblErrorDescription.Text

            lblErrorDescription.Text = "Connecting to lorrero.com ..."

            Dim objWebClient As New Net.WebClient
            Dim btaResponse() As Byte
            Dim objFields As New Collections.Specialized.NameValueCollection
            Dim szReply As String

            With objFields
                .Add("Step", "1")
                .Add("Short", szDescription)
                .Add("EMail", txtEMail.Text)
                .Add("StepsToRecreate", txtHowToRecreate.Text)

                ' Tests the form's Exception property, not the type; with none set, no StackTrace
                ' field is sent.
                If IsNothing(Exception) Then

                    szDescription = txtErrorDetails.Text & vbNewLine

                    If m_szCustomDebugTrace <> "" Then
                        szDescription = szDescription & "Debug trace: " & m_szCustomDebugTrace & vbNewLine
                    End If

                    szDescription = szDescription & "Build: " & ApplicationSettings.g_szApplicationBuildVersion & vbNewLine
                    szDescription = szDescription & "Version: " & Environment.Version.ToString & vbNewLine
                    szDescription = szDescription & "OS: " & Environment.OSVersion.ToString & vbNewLine

                    ' VB "/" gives a Double, so a working set of 1,500,000 bytes is written as
                    ' "1464.84375KB".
                    szDescription = szDescription & "Working set: " & (Environment.WorkingSet / 1024).ToString & "KB"

                    .Add("Description", szDescription)

                Else

                    ' If building the text fails partway, the Description added below still
                    ' carries whatever was appended before the failure.
                    Try

                        ' This is the call stack at the moment the report is sent, not the
                        ' exception's own trace, which comes from Exception.ToString below.
                        .Add("StackTrace", Environment.StackTrace.ToString)

                        szDescription = txtErrorDetails.Text & vbNewLine
                        szDescription = szDescription & Exception.ToString & vbNewLine

                        If m_szCustomDebugTrace <> "" Then
                            szDescription = szDescription & "Debug trace: " & m_szCustomDebugTrace & vbNewLine
                        End If

                        szDescription = szDescription & "Build: " & ApplicationSettings.g_szApplicationBuildVersion & vbNewLine
                        szDescription = szDescription & "Version: " & Environment.Version.ToString & vbNewLine
                        szDescription = szDescription & "OS: " & Environment.OSVersion.ToString & vbNewLine
                        szDescription = szDescription & "Working set: " & (Environment.WorkingSet / 1024).ToString & "KB"

                    Catch
                    End Try

                    .Add("Description", szDescription)

                End If

            End With

            ' The address is the ErrorReportUrl setting (appSettings in SQLDiagrams.exe.config); without
            ' one, the web service's own address.
            Dim szErrorReportUrl As String = System.Configuration.ConfigurationManager.AppSettings("ErrorReportUrl")
            ' A missing setting returns Nothing, which VB compares equal to "", so both cases fall
            ' back to the built-in address.
            btaResponse = objWebClient.UploadValues(IIf(szErrorReportUrl = "", "http://active.lorrero.com/errorreports_add.asp", szErrorReportUrl), "POST", objFields)

            lblErrorDescription.Text = "Report sent."

            szReply = New String(System.Text.Encoding.ASCII.GetChars(btaResponse))

            objWebClient.Dispose()

        Catch
            ' Any failure while building or uploading ends here, and the label may still show the
            ' connecting text.
            MsgBox("Could not send error report to LorreRo.", MsgBoxStyle.Information, "Error report")
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' The e-mail and recreate fields are only editable while the report box is ticked.
    ''' </summary>
    Private Sub chbSendErrorReport_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbSendErrorReport.CheckedChanged

        Try
            txtEMail.Enabled = chbSendErrorReport.Checked
            txtHowToRecreate.Enabled = chbSendErrorReport.Checked
        Catch
        End Try

    End Sub

    Private Sub frmException_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' Reads the ReportEMail value under this product's Options section of the per-user
            ' settings, empty if none is stored.
            txtEMail.Text = GetSetting(Application.ProductName, "Options", "ReportEMail", "")
        Catch
        End Try

    End Sub

    Public Property Exception() As Exception

        Get
            Exception = m_objException
        End Get
        Set(ByVal Value As Exception)
            m_objException = Value
        End Set

    End Property

    ''' <summary>
    ''' Write-only; when non-empty it is added to the report as a "Debug trace:" line.
    ''' </summary>
    Public WriteOnly Property CustomDebugTrace() As String

        Set(ByVal Value As String)
            m_szCustomDebugTrace = Value
        End Set

    End Property

End Class
