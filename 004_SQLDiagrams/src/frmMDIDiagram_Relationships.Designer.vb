Partial Class frmMDIDiagram_Relationships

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
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMDIDiagram_Relationships))
        Me.C1MainMenu1 = New C1.Win.C1Command.C1MainMenu
        Me.C1CommandHolder = New C1.Win.C1Command.C1CommandHolder
        Me.mnuDiagram = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink2 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_Arrange = New C1.Win.C1Command.C1Command
        Me.C1CommandLink4 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_AddRelatedShapes = New C1.Win.C1Command.C1Command
        Me.C1CommandLink11 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_AddAllRelatedShapes = New C1.Win.C1Command.C1Command
        Me.C1CommandLink12 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_AddShape = New C1.Win.C1Command.C1Command
        Me.C1CommandLink26 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink27 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_Constraints = New C1.Win.C1Command.C1Command
        Me.C1CommandLink28 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_Depends = New C1.Win.C1Command.C1Command
        Me.C1CommandLink29 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_Executes = New C1.Win.C1Command.C1Command
        Me.C1CommandLink30 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_Fires = New C1.Win.C1Command.C1Command
        Me.C1CommandLink32 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_ShowAll = New C1.Win.C1Command.C1Command
        Me.C1CommandLink33 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_HideAll = New C1.Win.C1Command.C1Command
        Me.C1CommandLink24 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink25 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_Tables = New C1.Win.C1Command.C1Command
        Me.C1CommandLink31 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_Views = New C1.Win.C1Command.C1Command
        Me.C1CommandLink34 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_SPs = New C1.Win.C1Command.C1Command
        Me.C1CommandLink35 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_Functions = New C1.Win.C1Command.C1Command
        Me.C1CommandLink36 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_Triggers = New C1.Win.C1Command.C1Command
        Me.C1CommandLink37 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_ShowAll = New C1.Win.C1Command.C1Command
        Me.C1CommandLink38 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_HideAll = New C1.Win.C1Command.C1Command
        Me.C1CommandLink13 = New c1.Win.c1command.C1CommandLink
        Me.mnuDiagram_ShowRelationshipLabels = New c1.Win.c1command.C1Command
        Me.C1CommandLink7 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_DiagramOverview = New C1.Win.C1Command.C1Command
        Me.C1CommandLink8 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_CodePreview = New C1.Win.C1Command.C1Command
        Me.mnuDiagram_ZoomToCombo = New C1.Win.c1command.C1CommandControl
        Me.mnuDiagram_LoadDebug = New c1.Win.c1command.C1Command
        Me.mnuDiagram_SaveDebug = New C1.Win.C1Command.C1Command
        Me.C1ContextMenu_Diagram = New C1.Win.C1Command.C1ContextMenu
        Me.cmlContext_Diagram_Arrange = New C1.Win.c1command.C1CommandLink
        Me.cmlContext_Diagram_AddRelatedShapes = New C1.Win.c1command.C1CommandLink
        Me.cmlContext_Diagram_AddAllRelatedShapes = New C1.Win.C1Command.C1CommandLink
        Me.cmlContext_Diagram_ShowRelationshipLabels = New C1.Win.C1Command.C1CommandLink
        Me.cmlContext_Edit_DeleteFromDiagram = New C1.Win.c1command.C1CommandLink
        Me.mnuEdit_DeleteFromDiagram = New C1.Win.c1command.C1Command
        Me.mnuEdit = New c1.Win.c1command.C1CommandMenu
        Me.C1CommandLink10 = New c1.Win.c1command.C1CommandLink
        Me.C1CommandLink23 = New C1.Win.C1Command.C1CommandLink
        Me.mnuEdit_SelectAll = New c1.Win.c1command.C1Command
        Me.C1Command1 = New c1.Win.c1command.C1Command
        Me.mnuView = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink15 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink16 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_50Percent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink17 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_100Percent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink18 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_150Percent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink19 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_200Percent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink20 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_Plus20Percent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink21 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_Minus20Percent = New C1.Win.C1Command.C1Command
        Me.mnuFile = New C1.Win.C1Command.C1CommandMenu
        Me.mnuFile_Print = New C1.Win.C1Command.C1Command
        Me.mnuFile_PrintPreview = New C1.Win.C1Command.C1Command
        Me.C1CommandLink22 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink9 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink14 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink1 = New C1.Win.C1Command.C1CommandLink
        Me.C1ToolBar_Diagram_Layout = New C1.Win.C1Command.C1ToolBar
        Me.C1CommandLink3 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink5 = New C1.Win.C1Command.C1CommandLink
        Me.cbDiagram_ZoomTo = New System.Windows.Forms.ComboBox
        Me.C1CommandLink6 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_SaveAsSVG = New C1.Win.C1Command.C1Command
        Me.C1CommandLink39 = New C1.Win.C1Command.C1CommandLink
        CType(Me.C1CommandHolder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1ToolBar_Diagram_Layout.SuspendLayout()
        Me.SuspendLayout()
        '
        'C1MainMenu1
        '
        Me.C1MainMenu1.CommandHolder = Me.C1CommandHolder
        Me.C1MainMenu1.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink22, Me.C1CommandLink9, Me.C1CommandLink14, Me.C1CommandLink1})
        Me.C1MainMenu1.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1MainMenu1.Name = "C1MainMenu1"
        Me.C1MainMenu1.Size = New System.Drawing.Size(632, 26)
        Me.C1MainMenu1.Text = "C1MainMenu1"
        '
        'C1CommandHolder
        '
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_Arrange)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_AddRelatedShapes)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ZoomToCombo)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_LoadDebug)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_SaveDebug)
        Me.C1CommandHolder.Commands.Add(Me.C1ContextMenu_Diagram)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_AddAllRelatedShapes)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowRelationshipLabels)
        Me.C1CommandHolder.Commands.Add(Me.mnuEdit)
        Me.C1CommandHolder.Commands.Add(Me.mnuEdit_DeleteFromDiagram)
        Me.C1CommandHolder.Commands.Add(Me.C1Command1)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_AddShape)
        Me.C1CommandHolder.Commands.Add(Me.mnuView)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_50Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_100Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_150Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_200Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_Plus20Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_Minus20Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuFile)
        Me.C1CommandHolder.Commands.Add(Me.mnuFile_Print)
        Me.C1CommandHolder.Commands.Add(Me.mnuFile_PrintPreview)
        Me.C1CommandHolder.Commands.Add(Me.mnuEdit_SelectAll)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_Tables)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_Views)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_SPs)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_Functions)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_Triggers)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_CodePreview)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_DiagramOverview)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_Constraints)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_Depends)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_Executes)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_Fires)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_ShowAll)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_HideAll)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_ShowAll)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_HideAll)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_SaveAsSVG)
        Me.C1CommandHolder.Owner = Me
        Me.C1CommandHolder.SmoothImages = False
        Me.C1CommandHolder.StateUpdateOnIdle = False
        '
        'mnuDiagram
        '
        Me.mnuDiagram.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink2, Me.C1CommandLink4, Me.C1CommandLink11, Me.C1CommandLink12, Me.C1CommandLink26, Me.C1CommandLink24, Me.C1CommandLink13, Me.C1CommandLink7, Me.C1CommandLink8, Me.C1CommandLink39})
        Me.mnuDiagram.Name = "mnuDiagram"
        Me.mnuDiagram.Text = "Diagra&m"
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.Command = Me.mnuDiagram_Arrange
        '
        'mnuDiagram_Arrange
        '
        Me.mnuDiagram_Arrange.Image = CType(resources.GetObject("mnuDiagram_Arrange.Image"), System.Drawing.Image)
        Me.mnuDiagram_Arrange.Name = "mnuDiagram_Arrange"
        Me.mnuDiagram_Arrange.Text = "A&rrange"
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.Command = Me.mnuDiagram_AddRelatedShapes
        Me.C1CommandLink4.Delimiter = True
        '
        'mnuDiagram_AddRelatedShapes
        '
        Me.mnuDiagram_AddRelatedShapes.Image = CType(resources.GetObject("mnuDiagram_AddRelatedShapes.Image"), System.Drawing.Image)
        Me.mnuDiagram_AddRelatedShapes.Name = "mnuDiagram_AddRelatedShapes"
        Me.mnuDiagram_AddRelatedShapes.Text = "Add/Remove R&elated Shapes..."
        '
        'C1CommandLink11
        '
        Me.C1CommandLink11.Command = Me.mnuDiagram_AddAllRelatedShapes
        '
        'mnuDiagram_AddAllRelatedShapes
        '
        Me.mnuDiagram_AddAllRelatedShapes.Name = "mnuDiagram_AddAllRelatedShapes"
        Me.mnuDiagram_AddAllRelatedShapes.Text = "Add All Related Shapes..."
        '
        'C1CommandLink12
        '
        Me.C1CommandLink12.Command = Me.mnuDiagram_AddShape
        Me.C1CommandLink12.Delimiter = True
        '
        'mnuDiagram_AddShape
        '
        Me.mnuDiagram_AddShape.Name = "mnuDiagram_AddShape"
        Me.mnuDiagram_AddShape.Text = "Add Shape..."
        Me.mnuDiagram_AddShape.Visible = False
        '
        'C1CommandLink26
        '
        Me.C1CommandLink26.Command = Me.mnuDiagram_ShowHideRelationships
        Me.C1CommandLink26.Delimiter = True
        '
        'mnuDiagram_ShowHideRelationships
        '
        Me.mnuDiagram_ShowHideRelationships.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink27, Me.C1CommandLink28, Me.C1CommandLink29, Me.C1CommandLink30, Me.C1CommandLink32, Me.C1CommandLink33})
        Me.mnuDiagram_ShowHideRelationships.Name = "mnuDiagram_ShowHideRelationships"
        Me.mnuDiagram_ShowHideRelationships.Text = "Show/Hide Relationships"
        '
        'C1CommandLink27
        '
        Me.C1CommandLink27.Command = Me.mnuDiagram_ShowHideRelationships_Constraints
        '
        'mnuDiagram_ShowHideRelationships_Constraints
        '
        Me.mnuDiagram_ShowHideRelationships_Constraints.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideRelationships_Constraints.Checked = True
        Me.mnuDiagram_ShowHideRelationships_Constraints.Name = "mnuDiagram_ShowHideRelationships_Constraints"
        Me.mnuDiagram_ShowHideRelationships_Constraints.Text = "Constraints"
        '
        'C1CommandLink28
        '
        Me.C1CommandLink28.Command = Me.mnuDiagram_ShowHideRelationships_Depends
        '
        'mnuDiagram_ShowHideRelationships_Depends
        '
        Me.mnuDiagram_ShowHideRelationships_Depends.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideRelationships_Depends.Checked = True
        Me.mnuDiagram_ShowHideRelationships_Depends.Name = "mnuDiagram_ShowHideRelationships_Depends"
        Me.mnuDiagram_ShowHideRelationships_Depends.Text = "Depends"
        '
        'C1CommandLink29
        '
        Me.C1CommandLink29.Command = Me.mnuDiagram_ShowHideRelationships_Executes
        '
        'mnuDiagram_ShowHideRelationships_Executes
        '
        Me.mnuDiagram_ShowHideRelationships_Executes.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideRelationships_Executes.Checked = True
        Me.mnuDiagram_ShowHideRelationships_Executes.Name = "mnuDiagram_ShowHideRelationships_Executes"
        Me.mnuDiagram_ShowHideRelationships_Executes.Text = "Executes"
        '
        'C1CommandLink30
        '
        Me.C1CommandLink30.Command = Me.mnuDiagram_ShowHideRelationships_Fires
        '
        'mnuDiagram_ShowHideRelationships_Fires
        '
        Me.mnuDiagram_ShowHideRelationships_Fires.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideRelationships_Fires.Checked = True
        Me.mnuDiagram_ShowHideRelationships_Fires.Name = "mnuDiagram_ShowHideRelationships_Fires"
        Me.mnuDiagram_ShowHideRelationships_Fires.Text = "Fires"
        '
        'C1CommandLink32
        '
        Me.C1CommandLink32.Command = Me.mnuDiagram_ShowHideRelationships_ShowAll
        Me.C1CommandLink32.Delimiter = True
        '
        'mnuDiagram_ShowHideRelationships_ShowAll
        '
        Me.mnuDiagram_ShowHideRelationships_ShowAll.Name = "mnuDiagram_ShowHideRelationships_ShowAll"
        Me.mnuDiagram_ShowHideRelationships_ShowAll.Text = "Show All..."
        '
        'C1CommandLink33
        '
        Me.C1CommandLink33.Command = Me.mnuDiagram_ShowHideRelationships_HideAll
        '
        'mnuDiagram_ShowHideRelationships_HideAll
        '
        Me.mnuDiagram_ShowHideRelationships_HideAll.Name = "mnuDiagram_ShowHideRelationships_HideAll"
        Me.mnuDiagram_ShowHideRelationships_HideAll.Text = "Hide All..."
        '
        'C1CommandLink24
        '
        Me.C1CommandLink24.Command = Me.mnuDiagram_ShowHideShapes
        '
        'mnuDiagram_ShowHideShapes
        '
        Me.mnuDiagram_ShowHideShapes.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink25, Me.C1CommandLink31, Me.C1CommandLink34, Me.C1CommandLink35, Me.C1CommandLink36, Me.C1CommandLink37, Me.C1CommandLink38})
        Me.mnuDiagram_ShowHideShapes.Name = "mnuDiagram_ShowHideShapes"
        Me.mnuDiagram_ShowHideShapes.Text = "Show/Hide Shapes"
        '
        'C1CommandLink25
        '
        Me.C1CommandLink25.Command = Me.mnuDiagram_ShowHideShapes_Tables
        '
        'mnuDiagram_ShowHideShapes_Tables
        '
        Me.mnuDiagram_ShowHideShapes_Tables.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideShapes_Tables.Checked = True
        Me.mnuDiagram_ShowHideShapes_Tables.Name = "mnuDiagram_ShowHideShapes_Tables"
        Me.mnuDiagram_ShowHideShapes_Tables.Text = "Tables"
        '
        'C1CommandLink31
        '
        Me.C1CommandLink31.Command = Me.mnuDiagram_ShowHideShapes_Views
        '
        'mnuDiagram_ShowHideShapes_Views
        '
        Me.mnuDiagram_ShowHideShapes_Views.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideShapes_Views.Checked = True
        Me.mnuDiagram_ShowHideShapes_Views.Name = "mnuDiagram_ShowHideShapes_Views"
        Me.mnuDiagram_ShowHideShapes_Views.Text = "Views"
        '
        'C1CommandLink34
        '
        Me.C1CommandLink34.Command = Me.mnuDiagram_ShowHideShapes_SPs
        '
        'mnuDiagram_ShowHideShapes_SPs
        '
        Me.mnuDiagram_ShowHideShapes_SPs.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideShapes_SPs.Checked = True
        Me.mnuDiagram_ShowHideShapes_SPs.Name = "mnuDiagram_ShowHideShapes_SPs"
        Me.mnuDiagram_ShowHideShapes_SPs.Text = "Stored Procedures"
        '
        'C1CommandLink35
        '
        Me.C1CommandLink35.Command = Me.mnuDiagram_ShowHideShapes_Functions
        '
        'mnuDiagram_ShowHideShapes_Functions
        '
        Me.mnuDiagram_ShowHideShapes_Functions.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideShapes_Functions.Checked = True
        Me.mnuDiagram_ShowHideShapes_Functions.Name = "mnuDiagram_ShowHideShapes_Functions"
        Me.mnuDiagram_ShowHideShapes_Functions.Text = "Functions"
        '
        'C1CommandLink36
        '
        Me.C1CommandLink36.Command = Me.mnuDiagram_ShowHideShapes_Triggers
        '
        'mnuDiagram_ShowHideShapes_Triggers
        '
        Me.mnuDiagram_ShowHideShapes_Triggers.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideShapes_Triggers.Checked = True
        Me.mnuDiagram_ShowHideShapes_Triggers.Name = "mnuDiagram_ShowHideShapes_Triggers"
        Me.mnuDiagram_ShowHideShapes_Triggers.Text = "Triggers"
        '
        'C1CommandLink37
        '
        Me.C1CommandLink37.Command = Me.mnuDiagram_ShowHideShapes_ShowAll
        Me.C1CommandLink37.Delimiter = True
        '
        'mnuDiagram_ShowHideShapes_ShowAll
        '
        Me.mnuDiagram_ShowHideShapes_ShowAll.Name = "mnuDiagram_ShowHideShapes_ShowAll"
        Me.mnuDiagram_ShowHideShapes_ShowAll.Text = "Show All..."
        '
        'C1CommandLink38
        '
        Me.C1CommandLink38.Command = Me.mnuDiagram_ShowHideShapes_HideAll
        '
        'mnuDiagram_ShowHideShapes_HideAll
        '
        Me.mnuDiagram_ShowHideShapes_HideAll.Name = "mnuDiagram_ShowHideShapes_HideAll"
        Me.mnuDiagram_ShowHideShapes_HideAll.Text = "Hide All..."
        '
        'C1CommandLink13
        '
        Me.C1CommandLink13.Command = Me.mnuDiagram_ShowRelationshipLabels
        Me.C1CommandLink13.Delimiter = True
        '
        'mnuDiagram_ShowRelationshipLabels
        '
        Me.mnuDiagram_ShowRelationshipLabels.CheckAutoToggle = True
        Me.mnuDiagram_ShowRelationshipLabels.Checked = True
        Me.mnuDiagram_ShowRelationshipLabels.Name = "mnuDiagram_ShowRelationshipLabels"
        Me.mnuDiagram_ShowRelationshipLabels.Text = "Show Relationship Labels"
        '
        'C1CommandLink7
        '
        Me.C1CommandLink7.Command = Me.mnuDiagram_DiagramOverview
        '
        'mnuDiagram_DiagramOverview
        '
        Me.mnuDiagram_DiagramOverview.CheckAutoToggle = True
        Me.mnuDiagram_DiagramOverview.Name = "mnuDiagram_DiagramOverview"
        Me.mnuDiagram_DiagramOverview.Text = "Diagram Overview"
        '
        'C1CommandLink8
        '
        Me.C1CommandLink8.Command = Me.mnuDiagram_CodePreview
        '
        'mnuDiagram_CodePreview
        '
        Me.mnuDiagram_CodePreview.CheckAutoToggle = True
        Me.mnuDiagram_CodePreview.Name = "mnuDiagram_CodePreview"
        Me.mnuDiagram_CodePreview.Text = "Code Preview"
        '
        'mnuDiagram_ZoomToCombo
        '
        Me.mnuDiagram_ZoomToCombo.Name = "mnuDiagram_ZoomToCombo"
        Me.mnuDiagram_ZoomToCombo.Text = "Zoom To..."
        '
        'mnuDiagram_LoadDebug
        '
        Me.mnuDiagram_LoadDebug.Image = CType(resources.GetObject("mnuDiagram_LoadDebug.Image"), System.Drawing.Image)
        Me.mnuDiagram_LoadDebug.Name = "mnuDiagram_LoadDebug"
        Me.mnuDiagram_LoadDebug.Text = "Load Debug"
        '
        'mnuDiagram_SaveDebug
        '
        Me.mnuDiagram_SaveDebug.Image = CType(resources.GetObject("mnuDiagram_SaveDebug.Image"), System.Drawing.Image)
        Me.mnuDiagram_SaveDebug.Name = "mnuDiagram_SaveDebug"
        Me.mnuDiagram_SaveDebug.Text = "Save"
        '
        'C1ContextMenu_Diagram
        '
        Me.C1ContextMenu_Diagram.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.cmlContext_Diagram_Arrange, Me.cmlContext_Diagram_AddRelatedShapes, Me.cmlContext_Diagram_AddAllRelatedShapes, Me.cmlContext_Diagram_ShowRelationshipLabels, Me.cmlContext_Edit_DeleteFromDiagram})
        Me.C1ContextMenu_Diagram.Name = "C1ContextMenu_Diagram"
        '
        'cmlContext_Diagram_Arrange
        '
        Me.cmlContext_Diagram_Arrange.Command = Me.mnuDiagram_Arrange
        '
        'cmlContext_Diagram_AddRelatedShapes
        '
        Me.cmlContext_Diagram_AddRelatedShapes.Command = Me.mnuDiagram_AddRelatedShapes
        Me.cmlContext_Diagram_AddRelatedShapes.Delimiter = True
        '
        'cmlContext_Diagram_AddAllRelatedShapes
        '
        Me.cmlContext_Diagram_AddAllRelatedShapes.Command = Me.mnuDiagram_AddAllRelatedShapes
        '
        'cmlContext_Diagram_ShowRelationshipLabels
        '
        Me.cmlContext_Diagram_ShowRelationshipLabels.Command = Me.mnuDiagram_ShowRelationshipLabels
        Me.cmlContext_Diagram_ShowRelationshipLabels.Delimiter = True
        '
        'cmlContext_Edit_DeleteFromDiagram
        '
        Me.cmlContext_Edit_DeleteFromDiagram.Command = Me.mnuEdit_DeleteFromDiagram
        Me.cmlContext_Edit_DeleteFromDiagram.Delimiter = True
        '
        'mnuEdit_DeleteFromDiagram
        '
        Me.mnuEdit_DeleteFromDiagram.Image = CType(resources.GetObject("mnuEdit_DeleteFromDiagram.Image"), System.Drawing.Image)
        Me.mnuEdit_DeleteFromDiagram.Name = "mnuEdit_DeleteFromDiagram"
        Me.mnuEdit_DeleteFromDiagram.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.mnuEdit_DeleteFromDiagram.Text = "Delete from Diagram"
        '
        'mnuEdit
        '
        Me.mnuEdit.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink10, Me.C1CommandLink23})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Text = "&Edit"
        '
        'C1CommandLink10
        '
        Me.C1CommandLink10.Command = Me.mnuEdit_DeleteFromDiagram
        Me.C1CommandLink10.Delimiter = True
        '
        'C1CommandLink23
        '
        Me.C1CommandLink23.Command = Me.mnuEdit_SelectAll
        Me.C1CommandLink23.Delimiter = True
        '
        'mnuEdit_SelectAll
        '
        Me.mnuEdit_SelectAll.Name = "mnuEdit_SelectAll"
        Me.mnuEdit_SelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.mnuEdit_SelectAll.Text = "Select &All"
        '
        'C1Command1
        '
        Me.C1Command1.Name = "C1Command1"
        Me.C1Command1.Text = "New Command"
        '
        'mnuView
        '
        Me.mnuView.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink15})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Text = "&View"
        '
        'C1CommandLink15
        '
        Me.C1CommandLink15.Command = Me.mnuView_ZoomDiagram
        Me.C1CommandLink15.Delimiter = True
        '
        'mnuView_ZoomDiagram
        '
        Me.mnuView_ZoomDiagram.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink16, Me.C1CommandLink17, Me.C1CommandLink18, Me.C1CommandLink19, Me.C1CommandLink20, Me.C1CommandLink21})
        Me.mnuView_ZoomDiagram.Image = CType(resources.GetObject("mnuView_ZoomDiagram.Image"), System.Drawing.Image)
        Me.mnuView_ZoomDiagram.Name = "mnuView_ZoomDiagram"
        Me.mnuView_ZoomDiagram.Text = "Zoom Diagram"
        '
        'C1CommandLink16
        '
        Me.C1CommandLink16.Command = Me.mnuView_ZoomDiagram_50Percent
        '
        'mnuView_ZoomDiagram_50Percent
        '
        Me.mnuView_ZoomDiagram_50Percent.Name = "mnuView_ZoomDiagram_50Percent"
        Me.mnuView_ZoomDiagram_50Percent.Text = "50%"
        '
        'C1CommandLink17
        '
        Me.C1CommandLink17.Command = Me.mnuView_ZoomDiagram_100Percent
        '
        'mnuView_ZoomDiagram_100Percent
        '
        Me.mnuView_ZoomDiagram_100Percent.Name = "mnuView_ZoomDiagram_100Percent"
        Me.mnuView_ZoomDiagram_100Percent.Shortcut = System.Windows.Forms.Shortcut.Ctrl0
        Me.mnuView_ZoomDiagram_100Percent.Text = "100%"
        '
        'C1CommandLink18
        '
        Me.C1CommandLink18.Command = Me.mnuView_ZoomDiagram_150Percent
        '
        'mnuView_ZoomDiagram_150Percent
        '
        Me.mnuView_ZoomDiagram_150Percent.Name = "mnuView_ZoomDiagram_150Percent"
        Me.mnuView_ZoomDiagram_150Percent.Text = "150%"
        '
        'C1CommandLink19
        '
        Me.C1CommandLink19.Command = Me.mnuView_ZoomDiagram_200Percent
        '
        'mnuView_ZoomDiagram_200Percent
        '
        Me.mnuView_ZoomDiagram_200Percent.Name = "mnuView_ZoomDiagram_200Percent"
        Me.mnuView_ZoomDiagram_200Percent.Text = "200%"
        '
        'C1CommandLink20
        '
        Me.C1CommandLink20.Command = Me.mnuView_ZoomDiagram_Plus20Percent
        Me.C1CommandLink20.Delimiter = True
        '
        'mnuView_ZoomDiagram_Plus20Percent
        '
        Me.mnuView_ZoomDiagram_Plus20Percent.Name = "mnuView_ZoomDiagram_Plus20Percent"
        Me.mnuView_ZoomDiagram_Plus20Percent.Shortcut = System.Windows.Forms.Shortcut.CtrlIns
        Me.mnuView_ZoomDiagram_Plus20Percent.Text = "+20%"
        '
        'C1CommandLink21
        '
        Me.C1CommandLink21.Command = Me.mnuView_ZoomDiagram_Minus20Percent
        '
        'mnuView_ZoomDiagram_Minus20Percent
        '
        Me.mnuView_ZoomDiagram_Minus20Percent.Name = "mnuView_ZoomDiagram_Minus20Percent"
        Me.mnuView_ZoomDiagram_Minus20Percent.Shortcut = System.Windows.Forms.Shortcut.CtrlDel
        Me.mnuView_ZoomDiagram_Minus20Percent.Text = "-20%"
        '
        'mnuFile
        '
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Text = "&File"
        '
        'mnuFile_Print
        '
        Me.mnuFile_Print.Image = CType(resources.GetObject("mnuFile_Print.Image"), System.Drawing.Image)
        Me.mnuFile_Print.Name = "mnuFile_Print"
        Me.mnuFile_Print.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.mnuFile_Print.Text = "&Print..."
        '
        'mnuFile_PrintPreview
        '
        Me.mnuFile_PrintPreview.Image = CType(resources.GetObject("mnuFile_PrintPreview.Image"), System.Drawing.Image)
        Me.mnuFile_PrintPreview.Name = "mnuFile_PrintPreview"
        Me.mnuFile_PrintPreview.Text = "Print Preview"
        '
        'C1CommandLink22
        '
        Me.C1CommandLink22.Command = Me.mnuFile
        Me.C1CommandLink22.MergeOrder = 1
        Me.C1CommandLink22.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        '
        'C1CommandLink9
        '
        Me.C1CommandLink9.Command = Me.mnuEdit
        Me.C1CommandLink9.MergeOrder = 2
        Me.C1CommandLink9.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        '
        'C1CommandLink14
        '
        Me.C1CommandLink14.Command = Me.mnuView
        Me.C1CommandLink14.MergeOrder = 3
        Me.C1CommandLink14.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        '
        'C1CommandLink1
        '
        Me.C1CommandLink1.Command = Me.mnuDiagram
        Me.C1CommandLink1.MergeOrder = 4
        Me.C1CommandLink1.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        '
        'C1ToolBar_Diagram_Layout
        '
        Me.C1ToolBar_Diagram_Layout.AutoSize = False
        Me.C1ToolBar_Diagram_Layout.CommandHolder = Me.C1CommandHolder
        Me.C1ToolBar_Diagram_Layout.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.C1CommandLink3, Me.C1CommandLink5})
        Me.C1ToolBar_Diagram_Layout.Controls.AddRange(New System.Windows.Forms.Control() {Me.cbDiagram_ZoomTo})
        Me.C1ToolBar_Diagram_Layout.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1ToolBar_Diagram_Layout.Location = New System.Drawing.Point(0, 26)
        Me.C1ToolBar_Diagram_Layout.Name = "C1ToolBar_Diagram_Layout"
        Me.C1ToolBar_Diagram_Layout.Size = New System.Drawing.Size(632, 30)
        Me.C1ToolBar_Diagram_Layout.Text = "Diagram Layout"
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.Command = Me.mnuDiagram_Arrange
        Me.C1CommandLink3.MergeOrder = 1
        Me.C1CommandLink3.MergeType = System.Windows.Forms.MenuMerge.MergeItems
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.mnuDiagram_AddRelatedShapes
        Me.C1CommandLink5.Delimiter = True
        Me.C1CommandLink5.MergeOrder = 1
        '
        'cbDiagram_ZoomTo
        '
        Me.cbDiagram_ZoomTo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.cbDiagram_ZoomTo.ItemHeight = 16
        Me.cbDiagram_ZoomTo.Items.AddRange(New Object() {"100%", "75%", "50%", "25%"})
        Me.cbDiagram_ZoomTo.Location = New System.Drawing.Point(88, 0)
        Me.cbDiagram_ZoomTo.Name = "cbDiagram_ZoomTo"
        Me.cbDiagram_ZoomTo.TabIndex = 3
        Me.cbDiagram_ZoomTo.Text = "100%"
        '
        'mnuDiagram_SaveAsSVG
        '
        Me.mnuDiagram_SaveAsSVG.Image = CType(resources.GetObject("mnuDiagram_SaveAsSVG.Image"), System.Drawing.Image)
        Me.mnuDiagram_SaveAsSVG.Name = "mnuDiagram_SaveAsSVG"
        Me.mnuDiagram_SaveAsSVG.Text = "Save As SVG..."
        '
        'C1CommandLink39
        '
        Me.C1CommandLink39.Command = Me.mnuDiagram_SaveAsSVG
        Me.C1CommandLink39.Delimiter = True
        '
        'frmMDIDiagram_Relationships
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(632, 367)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.C1ToolBar_Diagram_Layout, Me.C1MainMenu1})
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.Name = "frmMDIDiagram_Relationships"
        Me.Text = "Relationships Diagram - "
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.C1CommandHolder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1ToolBar_Diagram_Layout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuDiagram_Arrange As C1.Win.C1Command.C1Command
    Friend WithEvents cmlContext_Diagram_Arrange As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink11 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_AddAllRelatedShapes As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink9 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuEdit As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink10 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1ContextMenu_Diagram As C1.Win.C1Command.C1ContextMenu
    Friend WithEvents mnuEdit_DeleteFromDiagram As C1.Win.C1Command.C1Command
    Friend WithEvents C1MainMenu1 As C1.Win.C1Command.C1MainMenu
    Friend WithEvents C1CommandHolder As c1.Win.c1command.C1CommandHolder
    Friend WithEvents mnuDiagram As C1.Win.c1command.C1CommandMenu
    Friend WithEvents C1CommandLink2 As C1.Win.c1command.C1CommandLink
    Friend WithEvents C1CommandLink4 As c1.Win.c1command.C1CommandLink
    Friend WithEvents mnuDiagram_AddRelatedShapes As c1.Win.c1command.C1Command
    Friend WithEvents C1CommandLink13 As c1.Win.c1command.C1CommandLink
    Friend WithEvents cmlContext_Edit_DeleteFromDiagram As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowRelationshipLabels As c1.Win.c1command.C1Command
    Friend WithEvents mnuDiagram_ZoomToCombo As c1.Win.c1command.C1CommandControl
    Friend WithEvents mnuDiagram_LoadDebug As c1.Win.c1command.C1Command
    Friend WithEvents mnuDiagram_SaveDebug As C1.Win.C1Command.C1Command
    Friend WithEvents cmlContext_Diagram_AddRelatedShapes As C1.Win.C1Command.C1CommandLink
    Friend WithEvents cmlContext_Diagram_AddAllRelatedShapes As C1.Win.C1Command.C1CommandLink
    Friend WithEvents cmlContext_Diagram_ShowRelationshipLabels As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_SaveAsSVG As C1.Win.C1Command.C1Command
    Friend WithEvents mnuDiagram_AddShape As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink1 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink3 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink6 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink5 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink7 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink8 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram_50Percent As C1.Win.C1Command.C1Command
    Friend WithEvents cbDiagram_ZoomTo As System.Windows.Forms.ComboBox
    Friend WithEvents C1CommandLink12 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram_100Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink14 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1Command1 As C1.Win.C1Command.C1Command
    Friend WithEvents mnuView_ZoomDiagram_150Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink15 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram_200Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink16 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram_Plus20Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink17 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1ToolBar_Diagram_Layout As C1.Win.C1Command.C1ToolBar
    Friend WithEvents mnuView_ZoomDiagram_Minus20Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink18 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_DiagramOverview As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink19 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuEdit_SelectAll As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink20 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_CodePreview As C1.Win.C1Command.C1Command
    Friend WithEvents mnuFile_Print As C1.Win.C1Command.C1Command
    Friend WithEvents mnuFile_PrintPreview As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink21 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink22 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideRelationships As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink23 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink24 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideShapes As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink25 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideRelationships_Constraints As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink26 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideRelationships_Depends As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink27 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideRelationships_Executes As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink28 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideRelationships_Fires As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink29 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideRelationships_ShowAll As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink30 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideRelationships_HideAll As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink31 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink32 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideShapes_Tables As C1.Win.C1Command.C1Command
    Friend WithEvents mnuFile As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents mnuDiagram_ShowHideShapes_Views As C1.Win.C1Command.C1Command
    Friend WithEvents mnuDiagram_ShowHideShapes_SPs As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink33 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideShapes_Functions As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink34 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideShapes_Triggers As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink35 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideShapes_ShowAll As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink36 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideShapes_HideAll As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink37 As c1.Win.c1command.C1CommandLink
    Friend WithEvents C1CommandLink38 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink39 As C1.Win.C1Command.C1CommandLink

End Class
