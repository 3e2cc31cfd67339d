Imports SQLDiagrams

Namespace App

    Public Class StartTests

        ''' <summary>
        ''' Presses OK on the evaluation reminder once its countdown lets OK be pressed, as a user
        ''' would; the component's licence notice is closed by TrialNotice.
        ''' </summary>
        Private Shared Sub PressOKOnNotices(ByVal sender As Object, ByVal e As EventArgs)
            For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If TypeOf frmOpen Is frmMain OrElse frmOpen.GetType().Name = "LicenseForm" Then Continue For
                For Each ctlButton As Button In frmOpen.Controls.OfType(Of Button)()
                    If ctlButton.Text = "OK" AndAlso ctlButton.Enabled Then ctlButton.PerformClick()
                Next
            Next
        End Sub

        ''' <summary>
        ''' The start as Main runs it: licence notice and evaluation reminder, then the main window
        ''' with no project, where opening each menu shows only New Project, Open Project, Exit, Help
        ''' and About enabled.
        ''' </summary>
        <Fact>
        Public Sub MainWindowStartsWithOnlyTheNoProjectCommandsEnabled()
            Dim tmrUser As New Timer With {.Interval = 250}
            AddHandler tmrUser.Tick, AddressOf PressOKOnNotices
            tmrUser.Start()
            Dim frm As frmMain = TrialNotice.Create(Function() New frmMain)
            tmrUser.Stop()
            Try
                frm.Show()
                Assert.EndsWith(" - Evaluation Version", frm.Text)

                Dim colEnabled As New List(Of String)
                For Each mnuTop As ToolStripMenuItem In CType(frm.Controls.Find("C1MainMenu", True)(0), MenuStrip).Items
                    mnuTop.ShowDropDown()
                    For Each mnuItem As ToolStripItem In mnuTop.DropDownItems
                        If mnuItem.Available AndAlso mnuItem.Enabled AndAlso Not TypeOf mnuItem Is ToolStripSeparator Then
                            colEnabled.Add(mnuItem.Text.Replace("&", ""))
                        End If
                    Next
                    mnuTop.HideDropDown()
                Next
                Assert.Equal(New String() {"New Project", "Open Project", "Exit", "Help", "About"}, colEnabled.ToArray())
            Finally
                frm.Close()
                frm.Dispose()
            End Try
        End Sub

    End Class

End Namespace
