' Shows an evaluation notice with a countdown. On load it reads or records a first-run date in the
' registry, computes the day count and fills the reminder labels with the days evaluated or the
' days past the period. A timer then counts down before enabling the OK button. The shared day
' count also decides whether the button reads Close and whether closing the form ends the
' application.
Imports SQLDiagrams_Class_Library.General

Public Class frmTrialAlert

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Trial length in days; the day count is compared against it and reduced by it.
    ''' </summary>
    Private Const EVALUATION_PERIOD As Integer = 14
    Private m_iDateDifference As Integer
    ''' <summary>
    ''' Ticks left before OK is enabled; as a Byte it stays within 0 to 255.
    ''' </summary>
    Private m_btEvaluationDelay As Byte = 5

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Try
            ' Starting from 5, the fifth tick brings this to 0.
            m_btEvaluationDelay = m_btEvaluationDelay - 1
            lblDelay.Text = "Evaluation delay... " & m_btEvaluationDelay

            '-- Allow the user to continue when delay is completed
            If m_btEvaluationDelay = 0 Then
                ' A day count of 74 gives 74 - 14 = 60, so this test fails and the button text
                ' becomes Close.
                If m_iDateDifference - EVALUATION_PERIOD < 60 Then
                    cmdOK.Enabled = True
                Else
                    cmdOK.Enabled = True
                    cmdOK.Text = "Close"
                End If

                ' Stops further ticks once the countdown has finished.
                Timer.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "Timer_Tick", "", "")
        End Try
    End Sub

    Private Sub lblLink_LinkClicked_1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblLink.LinkClicked
        Try
            System.Diagnostics.Process.Start("http://www.vendor.example/buy.htm")

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "lblLink_LinkClicked_1", "", "")
        End Try
    End Sub

    Private Sub frmTrialAlert_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dtFileCreationDate As Date
        Dim oCrypt As New Cryptography

        Try
            '-- Get installation date from registry
            Try
                ' When no date is stored yet, the current time is saved as the first-run date.
                If GetSetting(Application.ProductName, "ProductCode", "AppCode2") = "" Then
                    SaveSetting(Application.ProductName, "ProductCode", "AppCode2", Now)
                    dtFileCreationDate = Now
                Else
                    dtFileCreationDate = GetSetting(Application.ProductName, "ProductCode", "AppCode2")
                End If
            Catch
                ' A registry failure lengthens the countdown to 255 ticks, and the date keeps its
                ' default value.
                m_btEvaluationDelay = 255
            End Try

            '-- Get date difference from installation date
            m_iDateDifference = DateDiff(DateInterval.Day, dtFileCreationDate, Now) + 1

            If m_iDateDifference > EVALUATION_PERIOD Then
                ' Past the period, the label shows the excess, so a count of 20 shows 6 days.
                lblReminder_2.Text = m_iDateDifference - EVALUATION_PERIOD

                If m_iDateDifference - EVALUATION_PERIOD > 1 Then
                    lblReminder_2.Text = lblReminder_2.Text & " days"
                Else
                    lblReminder_2.Text = lblReminder_2.Text & " day"
                End If
            Else
                lblReminder_1.Text = "You are evaluating this application for"
                lblReminder_2.ForeColor = Color.Black
                lblReminder_2.Text = m_iDateDifference
                If m_iDateDifference > 1 Then
                    lblReminder_2.Text = lblReminder_2.Text & " days"
                Else
                    lblReminder_2.Text = lblReminder_2.Text & " day"
                End If
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "frmTrialAlert_Load", "", "")
        End Try
    End Sub

    Private Sub frmTrialAlert_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            ' Below 60 days past the period nothing happens; otherwise closing this form exits the
            ' whole application.
            If m_iDateDifference - EVALUATION_PERIOD < 60 Then
            Else
                Application.Exit()
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "frmTrialAlert_Closed", "", "")
        End Try
    End Sub
End Class
