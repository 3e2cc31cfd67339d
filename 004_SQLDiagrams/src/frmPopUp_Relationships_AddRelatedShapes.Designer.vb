Partial Class frmPopUp_Relationships_AddRelatedShapes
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPopUp_Relationships_AddRelatedShapes))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.rbTriggers_Leave = New System.Windows.Forms.RadioButton()
        Me.rbTriggers_Remove = New System.Windows.Forms.RadioButton()
        Me.rbTriggers_Add = New System.Windows.Forms.RadioButton()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.rbUDFs_Leave = New System.Windows.Forms.RadioButton()
        Me.rbUDFs_Remove = New System.Windows.Forms.RadioButton()
        Me.rbUDFs_Add = New System.Windows.Forms.RadioButton()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.rbSPs_Leave = New System.Windows.Forms.RadioButton()
        Me.rbSPs_Remove = New System.Windows.Forms.RadioButton()
        Me.rbSPs_Add = New System.Windows.Forms.RadioButton()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rbViews_Leave = New System.Windows.Forms.RadioButton()
        Me.rbViews_Remove = New System.Windows.Forms.RadioButton()
        Me.rbViews_Add = New System.Windows.Forms.RadioButton()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.rbTables_Leave = New System.Windows.Forms.RadioButton()
        Me.rbTables_Remove = New System.Windows.Forms.RadioButton()
        Me.rbTables_Add = New System.Windows.Forms.RadioButton()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdLeaveAll = New System.Windows.Forms.Button()
        Me.cmdRemoveAll = New System.Windows.Forms.Button()
        Me.cmdAddAll = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(488, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Add/Remove related shapes as necessary based on the following shape types"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel5, Me.Panel4, Me.Panel3, Me.Panel2, Me.Panel1})
        Me.GroupBox1.Location = New System.Drawing.Point(16, 48)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(568, 184)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        '
        'Panel5
        '
        Me.Panel5.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label11, Me.rbTriggers_Leave, Me.rbTriggers_Remove, Me.rbTriggers_Add, Me.PictureBox9})
        Me.Panel5.Location = New System.Drawing.Point(4, 144)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(560, 32)
        Me.Panel5.TabIndex = 50
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.Label11.Location = New System.Drawing.Point(40, 4)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(129, 20)
        Me.Label11.TabIndex = 72
        Me.Label11.Text = "Triggers"
        '
        'rbTriggers_Leave
        '
        Me.rbTriggers_Leave.Checked = True
        Me.rbTriggers_Leave.Cursor = System.Windows.Forms.Cursors.Default
        Me.rbTriggers_Leave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTriggers_Leave.Location = New System.Drawing.Point(456, 4)
        Me.rbTriggers_Leave.Name = "rbTriggers_Leave"
        Me.rbTriggers_Leave.Size = New System.Drawing.Size(96, 24)
        Me.rbTriggers_Leave.TabIndex = 15
        Me.rbTriggers_Leave.TabStop = True
        Me.rbTriggers_Leave.Text = "Leave"
        '
        'rbTriggers_Remove
        '
        Me.rbTriggers_Remove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTriggers_Remove.Location = New System.Drawing.Point(344, 4)
        Me.rbTriggers_Remove.Name = "rbTriggers_Remove"
        Me.rbTriggers_Remove.TabIndex = 14
        Me.rbTriggers_Remove.TabStop = True
        Me.rbTriggers_Remove.Text = "Remove"
        '
        'rbTriggers_Add
        '
        Me.rbTriggers_Add.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTriggers_Add.Location = New System.Drawing.Point(232, 4)
        Me.rbTriggers_Add.Name = "rbTriggers_Add"
        Me.rbTriggers_Add.TabIndex = 13
        Me.rbTriggers_Add.TabStop = True
        Me.rbTriggers_Add.Text = "Add"
        '
        'PictureBox9
        '
        Me.PictureBox9.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox9.Image = CType(resources.GetObject("PictureBox9.Image"), System.Drawing.Bitmap)
        Me.PictureBox9.Location = New System.Drawing.Point(8, 4)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox9.TabIndex = 68
        Me.PictureBox9.TabStop = False
        '
        'Panel4
        '
        Me.Panel4.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label10, Me.rbUDFs_Leave, Me.rbUDFs_Remove, Me.rbUDFs_Add, Me.PictureBox8})
        Me.Panel4.Location = New System.Drawing.Point(4, 112)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(560, 32)
        Me.Panel4.TabIndex = 49
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.Label10.Location = New System.Drawing.Point(40, 4)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 20)
        Me.Label10.TabIndex = 67
        Me.Label10.Text = "User Defined Functions"
        '
        'rbUDFs_Leave
        '
        Me.rbUDFs_Leave.Checked = True
        Me.rbUDFs_Leave.Cursor = System.Windows.Forms.Cursors.Default
        Me.rbUDFs_Leave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbUDFs_Leave.Location = New System.Drawing.Point(456, 4)
        Me.rbUDFs_Leave.Name = "rbUDFs_Leave"
        Me.rbUDFs_Leave.Size = New System.Drawing.Size(96, 24)
        Me.rbUDFs_Leave.TabIndex = 12
        Me.rbUDFs_Leave.TabStop = True
        Me.rbUDFs_Leave.Text = "Leave"
        '
        'rbUDFs_Remove
        '
        Me.rbUDFs_Remove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbUDFs_Remove.Location = New System.Drawing.Point(344, 4)
        Me.rbUDFs_Remove.Name = "rbUDFs_Remove"
        Me.rbUDFs_Remove.TabIndex = 11
        Me.rbUDFs_Remove.TabStop = True
        Me.rbUDFs_Remove.Text = "Remove"
        '
        'rbUDFs_Add
        '
        Me.rbUDFs_Add.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbUDFs_Add.Location = New System.Drawing.Point(232, 4)
        Me.rbUDFs_Add.Name = "rbUDFs_Add"
        Me.rbUDFs_Add.TabIndex = 10
        Me.rbUDFs_Add.TabStop = True
        Me.rbUDFs_Add.Text = "Add"
        '
        'PictureBox8
        '
        Me.PictureBox8.Image = CType(resources.GetObject("PictureBox8.Image"), System.Drawing.Bitmap)
        Me.PictureBox8.Location = New System.Drawing.Point(8, 4)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox8.TabIndex = 63
        Me.PictureBox8.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label9, Me.rbSPs_Leave, Me.rbSPs_Remove, Me.rbSPs_Add, Me.PictureBox7})
        Me.Panel3.Location = New System.Drawing.Point(4, 80)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(560, 32)
        Me.Panel3.TabIndex = 48
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.Label9.Location = New System.Drawing.Point(40, 4)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(129, 20)
        Me.Label9.TabIndex = 62
        Me.Label9.Text = "Stored Procedures"
        '
        'rbSPs_Leave
        '
        Me.rbSPs_Leave.Checked = True
        Me.rbSPs_Leave.Cursor = System.Windows.Forms.Cursors.Default
        Me.rbSPs_Leave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSPs_Leave.Location = New System.Drawing.Point(456, 4)
        Me.rbSPs_Leave.Name = "rbSPs_Leave"
        Me.rbSPs_Leave.Size = New System.Drawing.Size(96, 24)
        Me.rbSPs_Leave.TabIndex = 9
        Me.rbSPs_Leave.TabStop = True
        Me.rbSPs_Leave.Text = "Leave"
        '
        'rbSPs_Remove
        '
        Me.rbSPs_Remove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSPs_Remove.Location = New System.Drawing.Point(344, 4)
        Me.rbSPs_Remove.Name = "rbSPs_Remove"
        Me.rbSPs_Remove.TabIndex = 8
        Me.rbSPs_Remove.TabStop = True
        Me.rbSPs_Remove.Text = "Remove"
        '
        'rbSPs_Add
        '
        Me.rbSPs_Add.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSPs_Add.Location = New System.Drawing.Point(232, 4)
        Me.rbSPs_Add.Name = "rbSPs_Add"
        Me.rbSPs_Add.TabIndex = 7
        Me.rbSPs_Add.TabStop = True
        Me.rbSPs_Add.Text = "Add"
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Bitmap)
        Me.PictureBox7.Location = New System.Drawing.Point(8, 4)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox7.TabIndex = 58
        Me.PictureBox7.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label8, Me.rbViews_Leave, Me.rbViews_Remove, Me.rbViews_Add, Me.PictureBox6})
        Me.Panel2.Location = New System.Drawing.Point(4, 48)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(560, 32)
        Me.Panel2.TabIndex = 47
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.Label8.Location = New System.Drawing.Point(40, 4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(129, 20)
        Me.Label8.TabIndex = 57
        Me.Label8.Text = "Views"
        '
        'rbViews_Leave
        '
        Me.rbViews_Leave.Checked = True
        Me.rbViews_Leave.Cursor = System.Windows.Forms.Cursors.Default
        Me.rbViews_Leave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbViews_Leave.Location = New System.Drawing.Point(456, 4)
        Me.rbViews_Leave.Name = "rbViews_Leave"
        Me.rbViews_Leave.Size = New System.Drawing.Size(96, 24)
        Me.rbViews_Leave.TabIndex = 6
        Me.rbViews_Leave.TabStop = True
        Me.rbViews_Leave.Text = "Leave"
        '
        'rbViews_Remove
        '
        Me.rbViews_Remove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbViews_Remove.Location = New System.Drawing.Point(344, 4)
        Me.rbViews_Remove.Name = "rbViews_Remove"
        Me.rbViews_Remove.TabIndex = 5
        Me.rbViews_Remove.TabStop = True
        Me.rbViews_Remove.Text = "Remove"
        '
        'rbViews_Add
        '
        Me.rbViews_Add.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbViews_Add.Location = New System.Drawing.Point(232, 4)
        Me.rbViews_Add.Name = "rbViews_Add"
        Me.rbViews_Add.TabIndex = 4
        Me.rbViews_Add.TabStop = True
        Me.rbViews_Add.Text = "Add"
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Bitmap)
        Me.PictureBox6.Location = New System.Drawing.Point(8, 4)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox6.TabIndex = 53
        Me.PictureBox6.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label7, Me.rbTables_Leave, Me.rbTables_Remove, Me.rbTables_Add, Me.PictureBox5})
        Me.Panel1.Location = New System.Drawing.Point(4, 16)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(560, 32)
        Me.Panel1.TabIndex = 46
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.Label7.Location = New System.Drawing.Point(40, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(129, 20)
        Me.Label7.TabIndex = 52
        Me.Label7.Text = "Tables"
        '
        'rbTables_Leave
        '
        Me.rbTables_Leave.Checked = True
        Me.rbTables_Leave.Cursor = System.Windows.Forms.Cursors.Default
        Me.rbTables_Leave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTables_Leave.Location = New System.Drawing.Point(456, 4)
        Me.rbTables_Leave.Name = "rbTables_Leave"
        Me.rbTables_Leave.Size = New System.Drawing.Size(96, 24)
        Me.rbTables_Leave.TabIndex = 3
        Me.rbTables_Leave.TabStop = True
        Me.rbTables_Leave.Text = "Leave"
        '
        'rbTables_Remove
        '
        Me.rbTables_Remove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTables_Remove.Location = New System.Drawing.Point(344, 4)
        Me.rbTables_Remove.Name = "rbTables_Remove"
        Me.rbTables_Remove.TabIndex = 2
        Me.rbTables_Remove.TabStop = True
        Me.rbTables_Remove.Text = "Remove"
        '
        'rbTables_Add
        '
        Me.rbTables_Add.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTables_Add.Location = New System.Drawing.Point(232, 4)
        Me.rbTables_Add.Name = "rbTables_Add"
        Me.rbTables_Add.TabIndex = 1
        Me.rbTables_Add.TabStop = True
        Me.rbTables_Add.Text = "Add"
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Bitmap)
        Me.PictureBox5.Location = New System.Drawing.Point(8, 4)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox5.TabIndex = 48
        Me.PictureBox5.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.cmdCancel.Location = New System.Drawing.Point(384, 288)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(95, 30)
        Me.cmdCancel.TabIndex = 19
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.cmdOK.Location = New System.Drawing.Point(488, 288)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(95, 30)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        '
        'cmdLeaveAll
        '
        Me.cmdLeaveAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdLeaveAll.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.cmdLeaveAll.Location = New System.Drawing.Point(488, 240)
        Me.cmdLeaveAll.Name = "cmdLeaveAll"
        Me.cmdLeaveAll.Size = New System.Drawing.Size(95, 30)
        Me.cmdLeaveAll.TabIndex = 18
        Me.cmdLeaveAll.Text = "Leave All"
        '
        'cmdRemoveAll
        '
        Me.cmdRemoveAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdRemoveAll.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.cmdRemoveAll.Location = New System.Drawing.Point(384, 240)
        Me.cmdRemoveAll.Name = "cmdRemoveAll"
        Me.cmdRemoveAll.Size = New System.Drawing.Size(95, 30)
        Me.cmdRemoveAll.TabIndex = 17
        Me.cmdRemoveAll.Text = "Remove All"
        '
        'cmdAddAll
        '
        Me.cmdAddAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdAddAll.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.cmdAddAll.Location = New System.Drawing.Point(280, 240)
        Me.cmdAddAll.Name = "cmdAddAll"
        Me.cmdAddAll.Size = New System.Drawing.Size(95, 30)
        Me.cmdAddAll.TabIndex = 16
        Me.cmdAddAll.Text = "Add All"
        '
        'frmPopUp_Relationships_AddRelatedShapes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(594, 329)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdAddAll, Me.cmdRemoveAll, Me.cmdLeaveAll, Me.GroupBox1, Me.cmdCancel, Me.cmdOK, Me.Label2})
        Me.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPopUp_Relationships_AddRelatedShapes"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add/Remove Related Shapes"
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents PictureBox9 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdLeaveAll As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveAll As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmdAddAll As System.Windows.Forms.Button
    Friend WithEvents rbTables_Leave As System.Windows.Forms.RadioButton
    Friend WithEvents rbViews_Leave As System.Windows.Forms.RadioButton
    Friend WithEvents rbSPs_Leave As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbUDFs_Leave As System.Windows.Forms.RadioButton
    Friend WithEvents rbTriggers_Leave As System.Windows.Forms.RadioButton
    Friend WithEvents rbTables_Add As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents rbUDFs_Add As System.Windows.Forms.RadioButton
    Protected WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rbSPs_Add As System.Windows.Forms.RadioButton
    Friend WithEvents rbTriggers_Add As System.Windows.Forms.RadioButton
    Friend WithEvents rbViews_Add As System.Windows.Forms.RadioButton
    Friend WithEvents rbTables_Remove As System.Windows.Forms.RadioButton
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents rbUDFs_Remove As System.Windows.Forms.RadioButton
    Friend WithEvents rbSPs_Remove As System.Windows.Forms.RadioButton
    Friend WithEvents rbViews_Remove As System.Windows.Forms.RadioButton
    Friend WithEvents rbTriggers_Remove As System.Windows.Forms.RadioButton
End Class
