Partial Class frmPopup_Relationships_AddObjects
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPopup_Relationships_AddObjects))
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Override2 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.treeView_Selected = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.TreeViewImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.treeView_Avaliable = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbLimitToDefaultDatabase = New System.Windows.Forms.CheckBox()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1.SuspendLayout()
        CType(Me.treeView_Selected, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.treeView_Avaliable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.cmdCancel.Location = New System.Drawing.Point(360, 312)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(95, 30)
        Me.cmdCancel.TabIndex = 26
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.cmdOK.Location = New System.Drawing.Point(464, 312)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(95, 30)
        Me.cmdOK.TabIndex = 20
        Me.cmdOK.Text = "OK"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdRemove, Me.cmdAdd, Me.treeView_Selected, Me.treeView_Avaliable})
        Me.GroupBox1.Location = New System.Drawing.Point(16, 72)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(544, 232)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        '
        'cmdRemove
        '
        Me.cmdRemove.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.cmdRemove.Location = New System.Drawing.Point(224, 128)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(95, 30)
        Me.cmdRemove.TabIndex = 22
        Me.cmdRemove.Text = "<<"
        '
        'cmdAdd
        '
        Me.cmdAdd.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.cmdAdd.Location = New System.Drawing.Point(224, 88)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(95, 30)
        Me.cmdAdd.TabIndex = 21
        Me.cmdAdd.Text = ">>"
        '
        'treeView_Selected
        '
        Appearance1.BorderColor = System.Drawing.Color.Gray
        Me.treeView_Selected.Appearance = Appearance1
        Me.treeView_Selected.FlatMode = True
        Me.treeView_Selected.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.treeView_Selected.ImageList = Me.TreeViewImageList
        Me.treeView_Selected.Location = New System.Drawing.Point(328, 16)
        Me.treeView_Selected.Name = "treeView_Selected"
        Override1.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.treeView_Selected.Override = Override1
        Me.treeView_Selected.Size = New System.Drawing.Size(208, 208)
        Me.treeView_Selected.TabIndex = 2
        '
        'TreeViewImageList
        '
        Me.TreeViewImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.TreeViewImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.TreeViewImageList.ImageStream = CType(resources.GetObject("TreeViewImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TreeViewImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'treeView_Avaliable
        '
        Appearance2.BorderColor = System.Drawing.Color.Gray
        Me.treeView_Avaliable.Appearance = Appearance2
        Me.treeView_Avaliable.FlatMode = True
        Me.treeView_Avaliable.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.treeView_Avaliable.ImageList = Me.TreeViewImageList
        Me.treeView_Avaliable.Location = New System.Drawing.Point(8, 16)
        Me.treeView_Avaliable.Name = "treeView_Avaliable"
        Override2.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
        Me.treeView_Avaliable.Override = Override2
        Me.treeView_Avaliable.Size = New System.Drawing.Size(208, 208)
        Me.treeView_Avaliable.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(488, 20)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Add/Remove shapes as necessary from/to the diagram"
        '
        'cbLimitToDefaultDatabase
        '
        Me.cbLimitToDefaultDatabase.Location = New System.Drawing.Point(16, 48)
        Me.cbLimitToDefaultDatabase.Name = "cbLimitToDefaultDatabase"
        Me.cbLimitToDefaultDatabase.Size = New System.Drawing.Size(264, 24)
        Me.cbLimitToDefaultDatabase.TabIndex = 27
        Me.cbLimitToDefaultDatabase.Text = "Limit to the default diagram database"
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'frmPopup_Relationships_AddObjects
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(570, 353)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cbLimitToDefaultDatabase, Me.cmdCancel, Me.cmdOK, Me.GroupBox1, Me.Label2})
        Me.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPopup_Relationships_AddObjects"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Shapes to Diagram"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.treeView_Selected, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.treeView_Avaliable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cbLimitToDefaultDatabase As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents treeView_Selected As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents TreeViewImageList As System.Windows.Forms.ImageList
    Friend WithEvents treeView_Avaliable As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

End Class
