''' <summary>
''' About box opened modally from Help > About: product name, build and the evaluation notice,
''' closed with OK.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblProduct As New Label
    Friend WithEvents lblBuild As New Label
    Friend WithEvents cmdOK As New Button

    Public Sub New()
        MyBase.New()

        lblProduct.SetBounds(12, 12, 290, 20)
        lblProduct.Text = Application.ProductName & " - Evaluation Version"
        lblBuild.SetBounds(12, 36, 290, 20)
        ' g_szApplicationBuildVersion is a global that is read once here, when the form is built.
        lblBuild.Text = "Build: " & g_szApplicationBuildVersion
        cmdOK.SetBounds(227, 68, 75, 23)
        cmdOK.Text = "OK"
        ' DialogResult OK lets the button close the modal dialog without a Click handler;
        ' AcceptButton below makes Enter do the same.
        cmdOK.DialogResult = DialogResult.OK

        Me.Controls.AddRange(New Control() {lblProduct, lblBuild, cmdOK})
        Me.AcceptButton = cmdOK
        Me.ClientSize = New Size(314, 103)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        ' CenterParent centers the box over the form that called ShowDialog.
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "About " & Application.ProductName
    End Sub

End Class
