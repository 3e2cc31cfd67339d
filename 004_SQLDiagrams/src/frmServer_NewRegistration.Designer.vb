Partial Public Class frmServer_NewRegistration
    Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
	Friend WithEvents cbServerType As System.Windows.Forms.ComboBox
	Friend WithEvents pnlServerConnection As System.Windows.Forms.Panel
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents GroupBox_Separator As System.Windows.Forms.GroupBox
	Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmServer_NewRegistration))
		Me.Panel1 = New System.Windows.Forms.Panel
		Me.Label1 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.GroupBox_Separator = New System.Windows.Forms.GroupBox
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.GroupBox1 = New System.Windows.Forms.GroupBox
		Me.cbServerType = New System.Windows.Forms.ComboBox
		Me.pnlServerConnection = New System.Windows.Forms.Panel
		Me.PictureBox2 = New System.Windows.Forms.PictureBox
		Me.Panel1.SuspendLayout()
		Me.GroupBox1.SuspendLayout()
		Me.SuspendLayout()
		'
		'Panel1
		'
		Me.Panel1.BackColor = System.Drawing.Color.White
		Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.Label2, Me.PictureBox1})
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(640, 75)
		Me.Panel1.TabIndex = 4
		'
		'Label1
		'
		Me.Label1.Font = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
		Me.Label1.Location = New System.Drawing.Point(25, 15)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(450, 20)
		Me.Label1.TabIndex = 2
		Me.Label1.Text = "Database Server Registration"
		'
		'Label2
		'
		Me.Label2.Font = New System.Drawing.Font("Tahoma", 8)
		Me.Label2.Location = New System.Drawing.Point(60, 35)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(450, 20)
		Me.Label2.TabIndex = 1
		Me.Label2.Text = "Please choose your server, enter authorization data."
		'
		'PictureBox1
		'
		Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
		Me.PictureBox1.Location = New System.Drawing.Point(585, 10)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(50, 50)
		Me.PictureBox1.TabIndex = 41
		Me.PictureBox1.TabStop = False
		'
		'GroupBox_Separator
		'
		Me.GroupBox_Separator.Location = New System.Drawing.Point(0, 416)
		Me.GroupBox_Separator.Name = "GroupBox_Separator"
		Me.GroupBox_Separator.Size = New System.Drawing.Size(640, 5)
		Me.GroupBox_Separator.TabIndex = 37
		Me.GroupBox_Separator.TabStop = False
		Me.GroupBox_Separator.Text = "GroupBox1"
		'
		'cmdCancel
		'
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8)
		Me.cmdCancel.Location = New System.Drawing.Point(432, 432)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(95, 30)
		Me.cmdCancel.TabIndex = 38
		Me.cmdCancel.Text = "Cancel"
		'
		'cmdOK
		'
		Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.None
		Me.cmdOK.Enabled = False
		Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8)
		Me.cmdOK.Location = New System.Drawing.Point(536, 432)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(95, 30)
		Me.cmdOK.TabIndex = 39
		Me.cmdOK.Text = "OK"
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox2, Me.cbServerType})
		Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 8)
		Me.GroupBox1.Location = New System.Drawing.Point(32, 80)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(545, 60)
		Me.GroupBox1.TabIndex = 45
		Me.GroupBox1.TabStop = False
		Me.GroupBox1.Text = "1. Choose server type"
		'
		'cbServerType
		'
		Me.cbServerType.Font = New System.Drawing.Font("Tahoma", 8)
		Me.cbServerType.Items.AddRange(New Object() {"Microsoft SQL Server 2000"})
		Me.cbServerType.Location = New System.Drawing.Point(40, 24)
		Me.cbServerType.Name = "cbServerType"
		Me.cbServerType.Size = New System.Drawing.Size(410, 24)
		Me.cbServerType.TabIndex = 2
		'
		'pnlServerConnection
		'
		Me.pnlServerConnection.Location = New System.Drawing.Point(32, 144)
		Me.pnlServerConnection.Name = "pnlServerConnection"
		Me.pnlServerConnection.Size = New System.Drawing.Size(544, 264)
		Me.pnlServerConnection.TabIndex = 46
		'
		'PictureBox2
		'
		Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
		Me.PictureBox2.Location = New System.Drawing.Point(8, 24)
		Me.PictureBox2.Name = "PictureBox2"
		Me.PictureBox2.Size = New System.Drawing.Size(24, 24)
		Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
		Me.PictureBox2.TabIndex = 3
		Me.PictureBox2.TabStop = False
		'
		'frmServer_NewRegistration
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
		Me.ClientSize = New System.Drawing.Size(640, 471)
		Me.ControlBox = False
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlServerConnection, Me.GroupBox1, Me.cmdCancel, Me.cmdOK, Me.GroupBox_Separator, Me.Panel1})
		Me.Font = New System.Drawing.Font("Tahoma", 8)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmServer_NewRegistration"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Server Registration"
		Me.Panel1.ResumeLayout(False)
		Me.GroupBox1.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
