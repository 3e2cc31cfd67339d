''' <summary>
''' Hint shown (modeless) after New Project. Ticking "Don't show this hint again" is kept with
''' SaveSetting, and from then on the hint closes itself as it loads.
''' </summary>
Public Class frmPopUp_Hint
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblHint As New Label
    Friend WithEvents chbDontShowAgain As New CheckBox
    Friend WithEvents cmdOK As New Button

    Public Sub New()
        MyBase.New()

        lblHint.SetBounds(12, 12, 330, 60)
        lblHint.Text = "Expand a server's Databases folder and double-click a table, view, stored procedure, function or trigger (or drag it onto a diagram) to see its relationships diagram."
        chbDontShowAgain.SetBounds(12, 80, 230, 20)
        chbDontShowAgain.Text = "Don't show this hint again"
        cmdOK.SetBounds(267, 80, 75, 23)
        cmdOK.Text = "OK"

        Me.Controls.AddRange(New Control() {lblHint, chbDontShowAgain, cmdOK})
        ' Enter presses OK, so the checkbox is saved the same way as with a click; closing the
        ' window any other way saves nothing.
        Me.AcceptButton = cmdOK
        Me.ClientSize = New Size(354, 115)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        ' TopMost keeps the modeless hint above the main window while the user works in it.
        Me.TopMost = True
        Me.Text = "Hint"
    End Sub

    Private Sub frmPopUp_Hint_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the exact text False hides the hint; the default True shows it on first run, and
        ' closing in Load ends the form before it appears.
        If GetSetting(Application.ProductName, "Options", "ShowNewProjectHint", "True") = "False" Then Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The box's negation is stored as text: a ticked box stores False, which Load later reads
        ' to close the hint.
        SaveSetting(Application.ProductName, "Options", "ShowNewProjectHint", CStr(Not chbDontShowAgain.Checked))
        Me.Close()
    End Sub

End Class
