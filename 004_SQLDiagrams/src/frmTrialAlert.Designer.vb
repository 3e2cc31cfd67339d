Partial Class frmTrialAlert
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents lblDelay As System.Windows.Forms.Label
    Friend WithEvents lblLink As System.Windows.Forms.LinkLabel
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents lblReminder_1 As System.Windows.Forms.Label
    Friend WithEvents lblReminder_2 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmTrialAlert))
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblDelay = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblLink = New System.Windows.Forms.LinkLabel
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblReminder_1 = New System.Windows.Forms.Label
        Me.lblReminder_2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Timer
        '
        Me.Timer.Enabled = True
        Me.Timer.Interval = 1000
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(16, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(455, 45)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Please make sure that you have the .NET Framework 1.0 Service Pack 2 or later ins" & _
        "talled. If not, you may be experiencing problems with the application."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDelay
        '
        Me.lblDelay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDelay.Location = New System.Drawing.Point(16, 256)
        Me.lblDelay.Name = "lblDelay"
        Me.lblDelay.Size = New System.Drawing.Size(155, 25)
        Me.lblDelay.TabIndex = 8
        Me.lblDelay.Text = "Evaluation delay... 5"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Enabled = False
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Location = New System.Drawing.Point(184, 256)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(125, 30)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "OK"
        '
        'lblLink
        '
        Me.lblLink.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblLink.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblLink.Location = New System.Drawing.Point(16, 216)
        Me.lblLink.Name = "lblLink"
        Me.lblLink.Size = New System.Drawing.Size(455, 20)
        Me.lblLink.TabIndex = 6
        Me.lblLink.TabStop = True
        Me.lblLink.Text = "Click here to order a full version..."
        Me.lblLink.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(455, 75)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "This is an evaluation version of SQL Diagrams. You may use it for evaluation purpo" & _
        "ses only. Save project functionality and diagram printing has been removed from " & _
        "the application. Buy a license to unlock all functionalites."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblReminder_1
        '
        Me.lblReminder_1.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblReminder_1.Location = New System.Drawing.Point(8, 160)
        Me.lblReminder_1.Name = "lblReminder_1"
        Me.lblReminder_1.Size = New System.Drawing.Size(464, 24)
        Me.lblReminder_1.TabIndex = 10
        Me.lblReminder_1.Text = "You have exceeded your evaluation period by"
        Me.lblReminder_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblReminder_2
        '
        Me.lblReminder_2.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblReminder_2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblReminder_2.Location = New System.Drawing.Point(8, 184)
        Me.lblReminder_2.Name = "lblReminder_2"
        Me.lblReminder_2.Size = New System.Drawing.Size(464, 24)
        Me.lblReminder_2.TabIndex = 11
        Me.lblReminder_2.Text = "10 days"
        Me.lblReminder_2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmTrialAlert
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(480, 300)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblReminder_2, Me.lblReminder_1, Me.lblDelay, Me.cmdOK, Me.lblLink, Me.Label1, Me.Label2})
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmTrialAlert"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SQL Diagrams evaluation reminder"
        Me.ResumeLayout(False)

    End Sub

End Class
