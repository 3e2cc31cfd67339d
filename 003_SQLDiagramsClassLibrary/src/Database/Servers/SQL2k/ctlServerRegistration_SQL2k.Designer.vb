Namespace Database.Servers.SQL2k
Partial Class ctlServerRegistration_SQL2k
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ctlServerRegistration_SQL2k))
        Me.grAuthorization = New System.Windows.Forms.GroupBox
        Me.rbAuthenticationMethod_SQL = New System.Windows.Forms.RadioButton
        Me.rbAuthenticationMethod_Windows = New System.Windows.Forms.RadioButton
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtUsername = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cbServerName = New System.Windows.Forms.ComboBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.grAuthorization.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'grAuthorization
        '
        Me.grAuthorization.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox1, Me.rbAuthenticationMethod_SQL, Me.rbAuthenticationMethod_Windows, Me.txtPassword, Me.Label4, Me.txtUsername, Me.Label5})
        Me.grAuthorization.Enabled = False
        Me.grAuthorization.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.grAuthorization.Location = New System.Drawing.Point(0, 64)
        Me.grAuthorization.Name = "grAuthorization"
        Me.grAuthorization.Size = New System.Drawing.Size(545, 140)
        Me.grAuthorization.TabIndex = 48
        Me.grAuthorization.TabStop = False
        Me.grAuthorization.Text = "3. Enter information to log on to Server"
        '
        'rbAuthenticationMethod_SQL
        '
        Me.rbAuthenticationMethod_SQL.Checked = True
        Me.rbAuthenticationMethod_SQL.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbAuthenticationMethod_SQL.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.rbAuthenticationMethod_SQL.Location = New System.Drawing.Point(20, 55)
        Me.rbAuthenticationMethod_SQL.Name = "rbAuthenticationMethod_SQL"
        Me.rbAuthenticationMethod_SQL.Size = New System.Drawing.Size(270, 24)
        Me.rbAuthenticationMethod_SQL.TabIndex = 3
        Me.rbAuthenticationMethod_SQL.TabStop = True
        Me.rbAuthenticationMethod_SQL.Text = "SQL Server Authentication"
        '
        'rbAuthenticationMethod_Windows
        '
        Me.rbAuthenticationMethod_Windows.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbAuthenticationMethod_Windows.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.rbAuthenticationMethod_Windows.Location = New System.Drawing.Point(20, 25)
        Me.rbAuthenticationMethod_Windows.Name = "rbAuthenticationMethod_Windows"
        Me.rbAuthenticationMethod_Windows.Size = New System.Drawing.Size(270, 24)
        Me.rbAuthenticationMethod_Windows.TabIndex = 2
        Me.rbAuthenticationMethod_Windows.Text = "Windows Authentication"
        '
        'txtPassword
        '
        Me.txtPassword.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.txtPassword.Location = New System.Drawing.Point(295, 105)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(234, 24)
        Me.txtPassword.TabIndex = 5
        Me.txtPassword.Text = ""
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.Label4.Location = New System.Drawing.Point(295, 85)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 16)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "Password:"
        '
        'txtUsername
        '
        Me.txtUsername.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.txtUsername.Location = New System.Drawing.Point(35, 105)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(234, 24)
        Me.txtUsername.TabIndex = 4
        Me.txtUsername.Text = ""
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.Label5.Location = New System.Drawing.Point(35, 85)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(120, 16)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "Username:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox2, Me.cbServerName})
        Me.GroupBox2.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(545, 60)
        Me.GroupBox2.TabIndex = 47
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "2. Select or enter SQL Server Name"
        '
        'cbServerName
        '
        Me.cbServerName.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.cbServerName.Location = New System.Drawing.Point(40, 24)
        Me.cbServerName.Name = "cbServerName"
        Me.cbServerName.Size = New System.Drawing.Size(410, 24)
        Me.cbServerName.TabIndex = 1
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(8, 24)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox2.TabIndex = 4
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 104)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 26
        Me.PictureBox1.TabStop = False
        '
        'ctlServerRegistration_SQL2k
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grAuthorization, Me.GroupBox2})
        Me.Name = "ctlServerRegistration_SQL2k"
        Me.Size = New System.Drawing.Size(552, 208)
        Me.grAuthorization.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents txtUsername As System.Windows.Forms.TextBox
    Public WithEvents cbServerName As System.Windows.Forms.ComboBox
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents grAuthorization As System.Windows.Forms.GroupBox
    Public WithEvents rbAuthenticationMethod_Windows As System.Windows.Forms.RadioButton
    Public WithEvents rbAuthenticationMethod_SQL As System.Windows.Forms.RadioButton

End Class
End Namespace
