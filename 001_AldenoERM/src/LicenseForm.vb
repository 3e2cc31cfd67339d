''' <summary>
''' The modal notice the licence provider shows: its message and an OK button.
''' </summary>
Friend Class LicenseForm
    Inherits Form

    Private mlblMessage As New Label
    Private mbtnOK As New Button
    Private mintLicenseType As LicenseTypeEnum

    Public Sub New()
        MyBase.New()

        mlblMessage.Location = New Point(12, 12)
        mlblMessage.Size = New Size(360, 100)
        mbtnOK.Text = "OK"
        mbtnOK.DialogResult = DialogResult.OK
        mbtnOK.Location = New Point(297, 124)

        Me.ClientSize = New Size(384, 159)
        Me.Controls.AddRange(New Control() {mlblMessage, mbtnOK})
        Me.AcceptButton = mbtnOK
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    Public Property LicenseType() As LicenseTypeEnum
        Get
            Return mintLicenseType
        End Get
        Set(ByVal Value As LicenseTypeEnum)
            mintLicenseType = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows the message and waits until OK is pressed.
    ''' </summary>
    Public Sub ShowLicense(ByVal Message As String)
        Me.Text = "Licence (" & mintLicenseType.ToString() & ")"
        mlblMessage.Text = Message
        Me.ShowDialog()
    End Sub

End Class
