''' <summary>
''' Popup form that holds, for each of five object groups (SPs, Tables, Triggers, UDFs, Views), an
''' Add, Remove and Leave radio button. Three buttons set every group to the same choice at once. On
''' load the form clicks Leave All, so every group starts on Leave. Each handler catches any
''' exception and reports it through ErrorHandlerHelper.RaiseError with the form name and a handler
''' name.
''' </summary>
Public Class frmPopUp_Relationships_AddRelatedShapes
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmPopUp_Relationships_AddRelatedShapes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' PerformClick runs cmdLeaveAll_Click, so the starting state comes from that handler,
            ' and changing it changes the default too.
            cmdLeaveAll.PerformClick()
        Catch ex As Exception
            ' Only the form and method names are passed on, not the exception itself.
            Call ErrorHandlerHelper.RaiseError(Me.Name, "frmPopUp_Relationships_AddRelatedShapes_Load", "", "")
        End Try
    End Sub

    Private Sub cmdAddAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAll.Click
        Try
            rbSPs_Add.Checked = True
            rbTables_Add.Checked = True
            rbTriggers_Add.Checked = True
            rbUDFs_Add.Checked = True
            rbViews_Add.Checked = True
        Catch ex As Exception
            Call ErrorHandlerHelper.RaiseError(Me.Name, "cmdAddAll_Click", "", "")
        End Try
    End Sub

    Private Sub cmdRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveAll.Click
        Try
            rbSPs_Remove.Checked = True
            rbTables_Remove.Checked = True
            rbTriggers_Remove.Checked = True
            rbUDFs_Remove.Checked = True
            rbViews_Remove.Checked = True
        Catch ex As Exception
            Call ErrorHandlerHelper.RaiseError(Me.Name, "cmdAddAll_Click", "", "")
        End Try
    End Sub

    Private Sub cmdLeaveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLeaveAll.Click
        Try
            rbSPs_Leave.Checked = True
            rbTables_Leave.Checked = True
            rbTriggers_Leave.Checked = True
            rbUDFs_Leave.Checked = True
            rbViews_Leave.Checked = True
        Catch ex As Exception
            Call ErrorHandlerHelper.RaiseError(Me.Name, "cmdAddAll_Click", "", "")
        End Try
    End Sub
End Class
