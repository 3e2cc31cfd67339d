Partial Public Class frmException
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
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtHowToRecreate As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents txtEMail As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chbSendErrorReport As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDetails As System.Windows.Forms.Button
    Friend WithEvents lblErrorDescription As System.Windows.Forms.Label
    Friend WithEvents txtErrorDetails As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmException))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblErrorDescription = New System.Windows.Forms.Label
        Me.txtErrorDetails = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdDetails = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.chbSendErrorReport = New System.Windows.Forms.CheckBox
        Me.txtEMail = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtHowToRecreate = New System.Windows.Forms.TextBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 345)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(535, 5)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'lblErrorDescription
        '
        Me.lblErrorDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblErrorDescription.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.lblErrorDescription.Location = New System.Drawing.Point(75, 35)
        Me.lblErrorDescription.Name = "lblErrorDescription"
        Me.lblErrorDescription.Size = New System.Drawing.Size(470, 85)
        Me.lblErrorDescription.TabIndex = 3
        Me.lblErrorDescription.Text = "lblErrorDescription"
        Me.lblErrorDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtErrorDetails
        '
        Me.txtErrorDetails.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtErrorDetails.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.txtErrorDetails.Location = New System.Drawing.Point(10, 355)
        Me.txtErrorDetails.Multiline = True
        Me.txtErrorDetails.Name = "txtErrorDetails"
        Me.txtErrorDetails.ReadOnly = True
        Me.txtErrorDetails.Size = New System.Drawing.Size(535, 160)
        Me.txtErrorDetails.TabIndex = 2
        Me.txtErrorDetails.Text = "txtErrorDetails"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.cmdOK.Location = New System.Drawing.Point(425, 305)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(120, 30)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        '
        'cmdDetails
        '
        Me.cmdDetails.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDetails.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdDetails.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.cmdDetails.Location = New System.Drawing.Point(300, 305)
        Me.cmdDetails.Name = "cmdDetails"
        Me.cmdDetails.Size = New System.Drawing.Size(120, 30)
        Me.cmdDetails.TabIndex = 2
        Me.cmdDetails.Text = "Show Details"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Bitmap)
        Me.PictureBox1.Location = New System.Drawing.Point(20, 15)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(40, 40)
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'chbSendErrorReport
        '
        Me.chbSendErrorReport.Checked = True
        Me.chbSendErrorReport.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbSendErrorReport.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chbSendErrorReport.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.chbSendErrorReport.Location = New System.Drawing.Point(75, 130)
        Me.chbSendErrorReport.Name = "chbSendErrorReport"
        Me.chbSendErrorReport.Size = New System.Drawing.Size(470, 15)
        Me.chbSendErrorReport.TabIndex = 5
        Me.chbSendErrorReport.Text = "Send error report to LorreRo"
        '
        'txtEMail
        '
        Me.txtEMail.Location = New System.Drawing.Point(275, 195)
        Me.txtEMail.Name = "txtEMail"
        Me.txtEMail.Size = New System.Drawing.Size(270, 24)
        Me.txtEMail.TabIndex = 6
        Me.txtEMail.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(75, 200)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 20)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Your e-mail:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(75, 225)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(200, 70)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Please provide as much information as you can detailing the events leading to thi" & _
        "s error."
        '
        'txtHowToRecreate
        '
        Me.txtHowToRecreate.Location = New System.Drawing.Point(275, 225)
        Me.txtHowToRecreate.Multiline = True
        Me.txtHowToRecreate.Name = "txtHowToRecreate"
        Me.txtHowToRecreate.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtHowToRecreate.Size = New System.Drawing.Size(270, 70)
        Me.txtHowToRecreate.TabIndex = 9
        Me.txtHowToRecreate.Text = ""
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Bitmap)
        Me.PictureBox2.Location = New System.Drawing.Point(20, 130)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(40, 40)
        Me.PictureBox2.TabIndex = 10
        Me.PictureBox2.TabStop = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(75, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(470, 20)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Error description"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(75, 150)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(470, 45)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Optional - Please provide a contact information. These details will be used to co" & _
        "ntact you regarding this issue and will not be used for any other purpose."
        '
        'frmException
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(554, 344)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.txtHowToRecreate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtEMail)
        Me.Controls.Add(Me.chbSendErrorReport)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdDetails)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtErrorDetails)
        Me.Controls.Add(Me.lblErrorDescription)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmException"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Exception"
        Me.ResumeLayout(False)

    End Sub

End Class
