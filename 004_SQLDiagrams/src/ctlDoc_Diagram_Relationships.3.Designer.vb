Partial Class ctlDoc_Diagram_Relationships
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ctlDoc_Diagram_Relationships))
        Me.cmlContext_Diagram_Arrange = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_Arrange = New C1.Win.C1Command.C1Command
        Me.C1CommandLink11 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_AddAllRelatedShapes = New C1.Win.C1Command.C1Command
        Me.C1CommandLink9 = New C1.Win.C1Command.C1CommandLink
        Me.mnuEdit = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink10 = New C1.Win.C1Command.C1CommandLink
        Me.mnuEdit_DeleteFromDiagram = New C1.Win.C1Command.C1Command
        Me.C1CommandLink19 = New C1.Win.C1Command.C1CommandLink
        Me.mnuEdit_SelectAll = New C1.Win.C1Command.C1Command
        Me.C1MainMenu1 = New C1.Win.C1Command.C1MainMenu
        Me.C1CommandHolder = New C1.Win.C1Command.C1CommandHolder
        Me.mnuDiagram = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink2 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink4 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_AddRelatedShapes = New C1.Win.C1Command.C1Command
        Me.C1CommandLink22 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink23 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_Constraints = New C1.Win.C1Command.C1Command
        Me.C1CommandLink26 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_Depends = New C1.Win.C1Command.C1Command
        Me.C1CommandLink27 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_Executes = New C1.Win.C1Command.C1Command
        Me.C1CommandLink28 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_Fires = New C1.Win.C1Command.C1Command
        Me.C1CommandLink29 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_ShowAll = New C1.Win.C1Command.C1Command
        Me.C1CommandLink30 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideRelationships_HideAll = New C1.Win.C1Command.C1Command
        Me.C1CommandLink24 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink25 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_Tables = New C1.Win.C1Command.C1Command
        Me.C1CommandLink31 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_Views = New C1.Win.C1Command.C1Command
        Me.C1CommandLink32 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_SPs = New C1.Win.C1Command.C1Command
        Me.C1CommandLink33 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_Functions = New C1.Win.C1Command.C1Command
        Me.C1CommandLink34 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_Triggers = New C1.Win.C1Command.C1Command
        Me.C1CommandLink35 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_ShowAll = New C1.Win.C1Command.C1Command
        Me.C1CommandLink36 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowHideShapes_HideAll = New C1.Win.C1Command.C1Command
        Me.C1CommandLink3 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_AddShape = New C1.Win.C1Command.C1Command
        Me.C1CommandLink13 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_ShowRelationshipLabels = New C1.Win.C1Command.C1Command
        Me.C1CommandLink18 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_DiagramOverview = New C1.Win.C1Command.C1Command
        Me.C1CommandLink20 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_CodePreview = New C1.Win.C1Command.C1Command
        Me.C1CommandLink21 = New C1.Win.C1Command.C1CommandLink
        Me.mnuDiagram_Refresh = New C1.Win.C1Command.C1Command
        Me.mnuDiagram_ZoomToCombo = New C1.Win.C1Command.C1CommandControl
        Me.mnuDiagram_LoadDebug = New C1.Win.C1Command.C1Command
        Me.mnuDiagram_SaveDebug = New C1.Win.C1Command.C1Command
        Me.C1ContextMenu_Diagram = New C1.Win.C1Command.C1ContextMenu
        Me.cmlContext_Diagram_AddRelatedShapes = New C1.Win.C1Command.C1CommandLink
        Me.cmlContext_Diagram_AddAllRelatedShapes = New C1.Win.C1Command.C1CommandLink
        Me.ctlContext_Diagram_ShowHideRelationships = New C1.Win.C1Command.C1CommandLink
        Me.ctlContext_Diagram_ShowHideShapes = New C1.Win.C1Command.C1CommandLink
        Me.cmlContext_Diagram_ShowRelationshipLabels = New C1.Win.C1Command.C1CommandLink
        Me.cmlContext_Diagram_DiagramOverview = New C1.Win.C1Command.C1CommandLink
        Me.cmlContext_Diagram_CodePreview = New C1.Win.C1Command.C1CommandLink
        Me.cmlContext_View_ZoomDiagram = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink8 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_50Percent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink12 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_100Percent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink14 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_150Percent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink15 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_200Percent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink16 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_Plus20Percent = New C1.Win.C1Command.C1Command
        Me.C1CommandLink17 = New C1.Win.C1Command.C1CommandLink
        Me.mnuView_ZoomDiagram_Minus20Percent = New C1.Win.C1Command.C1Command
        Me.cmlContext_Edit_DeleteFromDiagram = New C1.Win.C1Command.C1CommandLink
        Me.cmlContext_Diagram_Refresh = New C1.Win.C1Command.C1CommandLink
        Me.mnuView = New C1.Win.C1Command.C1CommandMenu
        Me.C1CommandLink7 = New C1.Win.C1Command.C1CommandLink
        Me.ERMDiagram = New SQLDiagrams_Class_Library.Diagrams.ERM.ctlERMRelationshipsDiagram
        Me.C1CommandLink5 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink1 = New C1.Win.C1Command.C1CommandLink
        Me.C1CommandLink6 = New C1.Win.C1Command.C1CommandLink
        Me.PrintDialog = New System.Windows.Forms.PrintDialog
        Me.mnuDiagram_SaveAsSVG = New C1.Win.C1Command.C1Command
        Me.C1CommandLink37 = New C1.Win.C1Command.C1CommandLink
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        CType(Me.C1CommandHolder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmlContext_Diagram_Arrange
        '
        Me.cmlContext_Diagram_Arrange.Command = Me.mnuDiagram_Arrange
        '
        'mnuDiagram_Arrange
        '
        Me.mnuDiagram_Arrange.Image = CType(resources.GetObject("mnuDiagram_Arrange.Image"), System.Drawing.Bitmap)
        Me.mnuDiagram_Arrange.Name = "mnuDiagram_Arrange"
        Me.mnuDiagram_Arrange.Text = "A&rrange"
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
        'C1CommandLink9
        '
        Me.C1CommandLink9.Command = Me.mnuEdit
        '
        'mnuEdit
        '
        Me.mnuEdit.CommandLinks.Add(Me.C1CommandLink10)
        Me.mnuEdit.CommandLinks.Add(Me.C1CommandLink19)
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Text = "&Edit"
        '
        'C1CommandLink10
        '
        Me.C1CommandLink10.Command = Me.mnuEdit_DeleteFromDiagram
        Me.C1CommandLink10.Delimiter = True
        '
        'mnuEdit_DeleteFromDiagram
        '
        Me.mnuEdit_DeleteFromDiagram.Image = CType(resources.GetObject("mnuEdit_DeleteFromDiagram.Image"), System.Drawing.Bitmap)
        Me.mnuEdit_DeleteFromDiagram.Name = "mnuEdit_DeleteFromDiagram"
        Me.mnuEdit_DeleteFromDiagram.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.mnuEdit_DeleteFromDiagram.Text = "Delete from Diagram"
        '
        'C1CommandLink19
        '
        Me.C1CommandLink19.Command = Me.mnuEdit_SelectAll
        Me.C1CommandLink19.Delimiter = True
        '
        'mnuEdit_SelectAll
        '
        Me.mnuEdit_SelectAll.Name = "mnuEdit_SelectAll"
        Me.mnuEdit_SelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.mnuEdit_SelectAll.Text = "Select &All"
        '
        'C1MainMenu1
        '
        Me.C1MainMenu1.CanMerge = False
        Me.C1MainMenu1.CommandHolder = Me.C1CommandHolder
        Me.C1MainMenu1.CommandLinks.Add(Me.C1CommandLink9)
        Me.C1MainMenu1.CommandLinks.Add(Me.C1CommandLink5)
        Me.C1MainMenu1.CommandLinks.Add(Me.C1CommandLink1)
        Me.C1MainMenu1.Dock = System.Windows.Forms.DockStyle.Top
        Me.C1MainMenu1.Name = "C1MainMenu1"
        Me.C1MainMenu1.Size = New System.Drawing.Size(528, 26)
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
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_AddShape)
        Me.C1CommandHolder.Commands.Add(Me.mnuView)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_50Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_100Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_150Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_200Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_Plus20Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuView_ZoomDiagram_Minus20Percent)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_DiagramOverview)
        Me.C1CommandHolder.Commands.Add(Me.mnuEdit_SelectAll)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_CodePreview)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_Refresh)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_Constraints)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_Depends)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_Executes)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_Fires)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_ShowAll)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideRelationships_HideAll)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_Tables)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_Views)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_SPs)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_Functions)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_Triggers)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_ShowAll)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_ShowHideShapes_HideAll)
        Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_SaveAsSVG)
        Me.C1CommandHolder.Owner = Me
        Me.C1CommandHolder.SmoothImages = False
        Me.C1CommandHolder.StateUpdateOnIdle = False
        '
        'mnuDiagram
        '
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink2)
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink4)
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink11)
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink22)
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink24)
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink3)
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink13)
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink18)
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink20)
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink37)
        Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink21)
        Me.mnuDiagram.Name = "mnuDiagram"
        Me.mnuDiagram.Text = "Diagra&m"
        '
        'C1CommandLink2
        '
        Me.C1CommandLink2.Command = Me.mnuDiagram_Arrange
        '
        'C1CommandLink4
        '
        Me.C1CommandLink4.Command = Me.mnuDiagram_AddRelatedShapes
        Me.C1CommandLink4.Delimiter = True
        '
        'mnuDiagram_AddRelatedShapes
        '
        Me.mnuDiagram_AddRelatedShapes.Image = CType(resources.GetObject("mnuDiagram_AddRelatedShapes.Image"), System.Drawing.Bitmap)
        Me.mnuDiagram_AddRelatedShapes.Name = "mnuDiagram_AddRelatedShapes"
        Me.mnuDiagram_AddRelatedShapes.Text = "Add/Remove R&elated Shapes..."
        '
        'C1CommandLink22
        '
        Me.C1CommandLink22.Command = Me.mnuDiagram_ShowHideRelationships
        Me.C1CommandLink22.Delimiter = True
        '
        'mnuDiagram_ShowHideRelationships
        '
        Me.mnuDiagram_ShowHideRelationships.CommandLinks.Add(Me.C1CommandLink23)
        Me.mnuDiagram_ShowHideRelationships.CommandLinks.Add(Me.C1CommandLink26)
        Me.mnuDiagram_ShowHideRelationships.CommandLinks.Add(Me.C1CommandLink27)
        Me.mnuDiagram_ShowHideRelationships.CommandLinks.Add(Me.C1CommandLink28)
        Me.mnuDiagram_ShowHideRelationships.CommandLinks.Add(Me.C1CommandLink29)
        Me.mnuDiagram_ShowHideRelationships.CommandLinks.Add(Me.C1CommandLink30)
        Me.mnuDiagram_ShowHideRelationships.Name = "mnuDiagram_ShowHideRelationships"
        Me.mnuDiagram_ShowHideRelationships.Text = "Show/Hide Relationships"
        '
        'C1CommandLink23
        '
        Me.C1CommandLink23.Command = Me.mnuDiagram_ShowHideRelationships_Constraints
        '
        'mnuDiagram_ShowHideRelationships_Constraints
        '
        Me.mnuDiagram_ShowHideRelationships_Constraints.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideRelationships_Constraints.Checked = True
        Me.mnuDiagram_ShowHideRelationships_Constraints.Name = "mnuDiagram_ShowHideRelationships_Constraints"
        Me.mnuDiagram_ShowHideRelationships_Constraints.Text = "Constraints"
        '
        'C1CommandLink26
        '
        Me.C1CommandLink26.Command = Me.mnuDiagram_ShowHideRelationships_Depends
        '
        'mnuDiagram_ShowHideRelationships_Depends
        '
        Me.mnuDiagram_ShowHideRelationships_Depends.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideRelationships_Depends.Checked = True
        Me.mnuDiagram_ShowHideRelationships_Depends.DropDown = True
        Me.mnuDiagram_ShowHideRelationships_Depends.Name = "mnuDiagram_ShowHideRelationships_Depends"
        Me.mnuDiagram_ShowHideRelationships_Depends.Text = "Depends"
        '
        'C1CommandLink27
        '
        Me.C1CommandLink27.Command = Me.mnuDiagram_ShowHideRelationships_Executes
        '
        'mnuDiagram_ShowHideRelationships_Executes
        '
        Me.mnuDiagram_ShowHideRelationships_Executes.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideRelationships_Executes.Checked = True
        Me.mnuDiagram_ShowHideRelationships_Executes.Name = "mnuDiagram_ShowHideRelationships_Executes"
        Me.mnuDiagram_ShowHideRelationships_Executes.Text = "Executes"
        '
        'C1CommandLink28
        '
        Me.C1CommandLink28.Command = Me.mnuDiagram_ShowHideRelationships_Fires
        '
        'mnuDiagram_ShowHideRelationships_Fires
        '
        Me.mnuDiagram_ShowHideRelationships_Fires.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideRelationships_Fires.Checked = True
        Me.mnuDiagram_ShowHideRelationships_Fires.Name = "mnuDiagram_ShowHideRelationships_Fires"
        Me.mnuDiagram_ShowHideRelationships_Fires.Text = "Fires"
        '
        'C1CommandLink29
        '
        Me.C1CommandLink29.Command = Me.mnuDiagram_ShowHideRelationships_ShowAll
        Me.C1CommandLink29.Delimiter = True
        '
        'mnuDiagram_ShowHideRelationships_ShowAll
        '
        Me.mnuDiagram_ShowHideRelationships_ShowAll.Name = "mnuDiagram_ShowHideRelationships_ShowAll"
        Me.mnuDiagram_ShowHideRelationships_ShowAll.Text = "Show All Relationships..."
        '
        'C1CommandLink30
        '
        Me.C1CommandLink30.Command = Me.mnuDiagram_ShowHideRelationships_HideAll
        '
        'mnuDiagram_ShowHideRelationships_HideAll
        '
        Me.mnuDiagram_ShowHideRelationships_HideAll.Name = "mnuDiagram_ShowHideRelationships_HideAll"
        Me.mnuDiagram_ShowHideRelationships_HideAll.Text = "Hide All Relationships..."
        '
        'C1CommandLink24
        '
        Me.C1CommandLink24.Command = Me.mnuDiagram_ShowHideShapes
        '
        'mnuDiagram_ShowHideShapes
        '
        Me.mnuDiagram_ShowHideShapes.CommandLinks.Add(Me.C1CommandLink25)
        Me.mnuDiagram_ShowHideShapes.CommandLinks.Add(Me.C1CommandLink31)
        Me.mnuDiagram_ShowHideShapes.CommandLinks.Add(Me.C1CommandLink32)
        Me.mnuDiagram_ShowHideShapes.CommandLinks.Add(Me.C1CommandLink33)
        Me.mnuDiagram_ShowHideShapes.CommandLinks.Add(Me.C1CommandLink34)
        Me.mnuDiagram_ShowHideShapes.CommandLinks.Add(Me.C1CommandLink35)
        Me.mnuDiagram_ShowHideShapes.CommandLinks.Add(Me.C1CommandLink36)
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
        'C1CommandLink32
        '
        Me.C1CommandLink32.Command = Me.mnuDiagram_ShowHideShapes_SPs
        '
        'mnuDiagram_ShowHideShapes_SPs
        '
        Me.mnuDiagram_ShowHideShapes_SPs.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideShapes_SPs.Checked = True
        Me.mnuDiagram_ShowHideShapes_SPs.Name = "mnuDiagram_ShowHideShapes_SPs"
        Me.mnuDiagram_ShowHideShapes_SPs.Text = "Stored Procedures"
        '
        'C1CommandLink33
        '
        Me.C1CommandLink33.Command = Me.mnuDiagram_ShowHideShapes_Functions
        '
        'mnuDiagram_ShowHideShapes_Functions
        '
        Me.mnuDiagram_ShowHideShapes_Functions.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideShapes_Functions.Checked = True
        Me.mnuDiagram_ShowHideShapes_Functions.Name = "mnuDiagram_ShowHideShapes_Functions"
        Me.mnuDiagram_ShowHideShapes_Functions.Text = "Functions"
        '
        'C1CommandLink34
        '
        Me.C1CommandLink34.Command = Me.mnuDiagram_ShowHideShapes_Triggers
        '
        'mnuDiagram_ShowHideShapes_Triggers
        '
        Me.mnuDiagram_ShowHideShapes_Triggers.CheckAutoToggle = True
        Me.mnuDiagram_ShowHideShapes_Triggers.Checked = True
        Me.mnuDiagram_ShowHideShapes_Triggers.Name = "mnuDiagram_ShowHideShapes_Triggers"
        Me.mnuDiagram_ShowHideShapes_Triggers.Text = "Triggers"
        '
        'C1CommandLink35
        '
        Me.C1CommandLink35.Command = Me.mnuDiagram_ShowHideShapes_ShowAll
        Me.C1CommandLink35.Delimiter = True
        '
        'mnuDiagram_ShowHideShapes_ShowAll
        '
        Me.mnuDiagram_ShowHideShapes_ShowAll.Name = "mnuDiagram_ShowHideShapes_ShowAll"
        Me.mnuDiagram_ShowHideShapes_ShowAll.Text = "Show All Shapes..."
        '
        'C1CommandLink36
        '
        Me.C1CommandLink36.Command = Me.mnuDiagram_ShowHideShapes_HideAll
        '
        'mnuDiagram_ShowHideShapes_HideAll
        '
        Me.mnuDiagram_ShowHideShapes_HideAll.Name = "mnuDiagram_ShowHideShapes_HideAll"
        Me.mnuDiagram_ShowHideShapes_HideAll.Text = "Hide All Shapes..."
        '
        'C1CommandLink3
        '
        Me.C1CommandLink3.Command = Me.mnuDiagram_AddShape
        Me.C1CommandLink3.Delimiter = True
        '
        'mnuDiagram_AddShape
        '
        Me.mnuDiagram_AddShape.Name = "mnuDiagram_AddShape"
        Me.mnuDiagram_AddShape.Text = "Add Shape..."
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
        'C1CommandLink18
        '
        Me.C1CommandLink18.Command = Me.mnuDiagram_DiagramOverview
        '
        'mnuDiagram_DiagramOverview
        '
        Me.mnuDiagram_DiagramOverview.CheckAutoToggle = True
        Me.mnuDiagram_DiagramOverview.Name = "mnuDiagram_DiagramOverview"
        Me.mnuDiagram_DiagramOverview.Text = "Diagram Overview"
        '
        'C1CommandLink20
        '
        Me.C1CommandLink20.Command = Me.mnuDiagram_CodePreview
        '
        'mnuDiagram_CodePreview
        '
        Me.mnuDiagram_CodePreview.CheckAutoToggle = True
        Me.mnuDiagram_CodePreview.Name = "mnuDiagram_CodePreview"
        Me.mnuDiagram_CodePreview.Text = "Code Preview"
        '
        'C1CommandLink21
        '
        Me.C1CommandLink21.Command = Me.mnuDiagram_Refresh
        Me.C1CommandLink21.Delimiter = True
        '
        'mnuDiagram_Refresh
        '
        Me.mnuDiagram_Refresh.Image = CType(resources.GetObject("mnuDiagram_Refresh.Image"), System.Drawing.Bitmap)
        Me.mnuDiagram_Refresh.Name = "mnuDiagram_Refresh"
        Me.mnuDiagram_Refresh.Text = "Refresh Diagram"
        '
        'mnuDiagram_ZoomToCombo
        '
        Me.mnuDiagram_ZoomToCombo.Name = "mnuDiagram_ZoomToCombo"
        Me.mnuDiagram_ZoomToCombo.Text = "Zoom To..."
        '
        'mnuDiagram_LoadDebug
        '
        Me.mnuDiagram_LoadDebug.Image = CType(resources.GetObject("mnuDiagram_LoadDebug.Image"), System.Drawing.Bitmap)
        Me.mnuDiagram_LoadDebug.Name = "mnuDiagram_LoadDebug"
        Me.mnuDiagram_LoadDebug.Text = "Load Debug"
        '
        'mnuDiagram_SaveDebug
        '
        Me.mnuDiagram_SaveDebug.Image = CType(resources.GetObject("mnuDiagram_SaveDebug.Image"), System.Drawing.Bitmap)
        Me.mnuDiagram_SaveDebug.Name = "mnuDiagram_SaveDebug"
        Me.mnuDiagram_SaveDebug.Text = "Save"
        '
        'C1ContextMenu_Diagram
        '
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.cmlContext_Diagram_Arrange)
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.cmlContext_Diagram_AddRelatedShapes)
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.cmlContext_Diagram_AddAllRelatedShapes)
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.ctlContext_Diagram_ShowHideRelationships)
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.ctlContext_Diagram_ShowHideShapes)
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.cmlContext_Diagram_ShowRelationshipLabels)
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.cmlContext_Diagram_DiagramOverview)
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.cmlContext_Diagram_CodePreview)
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.cmlContext_View_ZoomDiagram)
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.cmlContext_Edit_DeleteFromDiagram)
        Me.C1ContextMenu_Diagram.CommandLinks.Add(Me.cmlContext_Diagram_Refresh)
        Me.C1ContextMenu_Diagram.Name = "C1ContextMenu_Diagram"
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
        'ctlContext_Diagram_ShowHideRelationships
        '
        Me.ctlContext_Diagram_ShowHideRelationships.Command = Me.mnuDiagram_ShowHideRelationships
        Me.ctlContext_Diagram_ShowHideRelationships.Delimiter = True
        '
        'ctlContext_Diagram_ShowHideShapes
        '
        Me.ctlContext_Diagram_ShowHideShapes.Command = Me.mnuDiagram_ShowHideShapes
        '
        'cmlContext_Diagram_ShowRelationshipLabels
        '
        Me.cmlContext_Diagram_ShowRelationshipLabels.Command = Me.mnuDiagram_ShowRelationshipLabels
        Me.cmlContext_Diagram_ShowRelationshipLabels.Delimiter = True
        '
        'cmlContext_Diagram_DiagramOverview
        '
        Me.cmlContext_Diagram_DiagramOverview.Command = Me.mnuDiagram_DiagramOverview
        '
        'cmlContext_Diagram_CodePreview
        '
        Me.cmlContext_Diagram_CodePreview.Command = Me.mnuDiagram_CodePreview
        '
        'cmlContext_View_ZoomDiagram
        '
        Me.cmlContext_View_ZoomDiagram.Command = Me.mnuView_ZoomDiagram
        Me.cmlContext_View_ZoomDiagram.Delimiter = True
        '
        'mnuView_ZoomDiagram
        '
        Me.mnuView_ZoomDiagram.CommandLinks.Add(Me.C1CommandLink8)
        Me.mnuView_ZoomDiagram.CommandLinks.Add(Me.C1CommandLink12)
        Me.mnuView_ZoomDiagram.CommandLinks.Add(Me.C1CommandLink14)
        Me.mnuView_ZoomDiagram.CommandLinks.Add(Me.C1CommandLink15)
        Me.mnuView_ZoomDiagram.CommandLinks.Add(Me.C1CommandLink16)
        Me.mnuView_ZoomDiagram.CommandLinks.Add(Me.C1CommandLink17)
        Me.mnuView_ZoomDiagram.Image = CType(resources.GetObject("mnuView_ZoomDiagram.Image"), System.Drawing.Bitmap)
        Me.mnuView_ZoomDiagram.Name = "mnuView_ZoomDiagram"
        Me.mnuView_ZoomDiagram.Text = "Zoom Diagram"
        '
        'C1CommandLink8
        '
        Me.C1CommandLink8.Command = Me.mnuView_ZoomDiagram_50Percent
        '
        'mnuView_ZoomDiagram_50Percent
        '
        Me.mnuView_ZoomDiagram_50Percent.Name = "mnuView_ZoomDiagram_50Percent"
        Me.mnuView_ZoomDiagram_50Percent.Text = "50%"
        '
        'C1CommandLink12
        '
        Me.C1CommandLink12.Command = Me.mnuView_ZoomDiagram_100Percent
        '
        'mnuView_ZoomDiagram_100Percent
        '
        Me.mnuView_ZoomDiagram_100Percent.Name = "mnuView_ZoomDiagram_100Percent"
        Me.mnuView_ZoomDiagram_100Percent.Shortcut = System.Windows.Forms.Shortcut.Ctrl0
        Me.mnuView_ZoomDiagram_100Percent.Text = "100%"
        '
        'C1CommandLink14
        '
        Me.C1CommandLink14.Command = Me.mnuView_ZoomDiagram_150Percent
        '
        'mnuView_ZoomDiagram_150Percent
        '
        Me.mnuView_ZoomDiagram_150Percent.Name = "mnuView_ZoomDiagram_150Percent"
        Me.mnuView_ZoomDiagram_150Percent.Text = "150%"
        '
        'C1CommandLink15
        '
        Me.C1CommandLink15.Command = Me.mnuView_ZoomDiagram_200Percent
        '
        'mnuView_ZoomDiagram_200Percent
        '
        Me.mnuView_ZoomDiagram_200Percent.Name = "mnuView_ZoomDiagram_200Percent"
        Me.mnuView_ZoomDiagram_200Percent.Text = "200%"
        '
        'C1CommandLink16
        '
        Me.C1CommandLink16.Command = Me.mnuView_ZoomDiagram_Plus20Percent
        Me.C1CommandLink16.Delimiter = True
        '
        'mnuView_ZoomDiagram_Plus20Percent
        '
        Me.mnuView_ZoomDiagram_Plus20Percent.Name = "mnuView_ZoomDiagram_Plus20Percent"
        Me.mnuView_ZoomDiagram_Plus20Percent.Shortcut = System.Windows.Forms.Shortcut.CtrlIns
        Me.mnuView_ZoomDiagram_Plus20Percent.Text = "+20%"
        '
        'C1CommandLink17
        '
        Me.C1CommandLink17.Command = Me.mnuView_ZoomDiagram_Minus20Percent
        '
        'mnuView_ZoomDiagram_Minus20Percent
        '
        Me.mnuView_ZoomDiagram_Minus20Percent.Name = "mnuView_ZoomDiagram_Minus20Percent"
        Me.mnuView_ZoomDiagram_Minus20Percent.Shortcut = System.Windows.Forms.Shortcut.CtrlDel
        Me.mnuView_ZoomDiagram_Minus20Percent.Text = "-20%"
        '
        'cmlContext_Edit_DeleteFromDiagram
        '
        Me.cmlContext_Edit_DeleteFromDiagram.Command = Me.mnuEdit_DeleteFromDiagram
        Me.cmlContext_Edit_DeleteFromDiagram.Delimiter = True
        '
        'cmlContext_Diagram_Refresh
        '
        Me.cmlContext_Diagram_Refresh.Command = Me.mnuDiagram_Refresh
        Me.cmlContext_Diagram_Refresh.Delimiter = True
        '
        'mnuView
        '
        Me.mnuView.CommandLinks.Add(Me.C1CommandLink7)
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Text = "&View"
        '
        'C1CommandLink7
        '
        Me.C1CommandLink7.Command = Me.mnuView_ZoomDiagram
        '
        'ERMDiagram
        '
        Me.ERMDiagram.ActionStyle = Aldeno.ERM.Model.ActionStyleEnum.Pan
        Me.ERMDiagram.AlignGrid = False
        Me.ERMDiagram.AllowDrop = True
        Me.ERMDiagram.AlphaCorrection = True
        Me.ERMDiagram.AutoLayout = False
        Me.ERMDiagram.AutoScroll = True
        Me.ERMDiagram.AutoScrollMinSize = New System.Drawing.Size(528, 296)
        Me.ERMDiagram.BackColor = System.Drawing.SystemColors.Window
        Me.C1CommandHolder.SetC1ContextMenu(Me.ERMDiagram, Me.C1ContextMenu_Diagram)
        Me.ERMDiagram.ColumnOrientation = Aldeno.ERM.Layouts.Layout.OrientationEnum.Horizontal
        Me.ERMDiagram.DeleteMode = Aldeno.ERM.Model.DeleteModeEnum.DeleteShapesLines
        Me.ERMDiagram.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ERMDiagram.DragScroll = True
        Me.ERMDiagram.DragSelect = True
        Me.ERMDiagram.DragShape = Nothing
        Me.ERMDiagram.GridColor = System.Drawing.Color.Silver
        Me.ERMDiagram.GridStyle = Aldeno.ERM.Render.GridStyleEnum.Cross
        Me.ERMDiagram.InteractiveMode = Aldeno.ERM.Model.InteractiveModeEnum.Interactive
        Me.ERMDiagram.IsArchive = False
        Me.ERMDiagram.MainFormRootTreeNode = Nothing
        Me.ERMDiagram.ModelSize = New System.Drawing.Size(528, 296)
        Me.ERMDiagram.Name = "ERMDiagram"
        Me.ERMDiagram.Orientation = Aldeno.ERM.Layouts.Layout.OrientationEnum.Horizontal
        Me.ERMDiagram.RootShape = Nothing
        Me.ERMDiagram.ShadowOffset = New System.Drawing.Point(8, 6)
        Me.ERMDiagram.ShowGrid = True
        Me.ERMDiagram.ShowSelection = True
        Me.ERMDiagram.ShowShadows = True
        Me.ERMDiagram.ShowTooltips = True
        Me.ERMDiagram.Size = New System.Drawing.Size(528, 296)
        Me.ERMDiagram.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
        Me.ERMDiagram.Spacing = New System.Drawing.Size(200, 100)
        Me.ERMDiagram.TabIndex = 2
        Me.ERMDiagram.Zoom = 100
        '
        'C1CommandLink5
        '
        Me.C1CommandLink5.Command = Me.mnuView
        '
        'C1CommandLink1
        '
        Me.C1CommandLink1.Command = Me.mnuDiagram
        '
        'PrintDialog
        '
        Me.PrintDialog.AllowSelection = True
        Me.PrintDialog.AllowSomePages = True
        '
        'mnuDiagram_SaveAsSVG
        '
        Me.mnuDiagram_SaveAsSVG.Image = CType(resources.GetObject("mnuDiagram_SaveAsSVG.Image"), System.Drawing.Bitmap)
        Me.mnuDiagram_SaveAsSVG.Name = "mnuDiagram_SaveAsSVG"
        Me.mnuDiagram_SaveAsSVG.Text = "Save As SVG..."
        '
        'C1CommandLink37
        '
        Me.C1CommandLink37.Command = Me.mnuDiagram_SaveAsSVG
        Me.C1CommandLink37.Delimiter = True
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.FileName = "doc1"
        '
        'ctlDoc_Diagram_Relationships
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.C1MainMenu1, Me.ERMDiagram})
        Me.Name = "ctlDoc_Diagram_Relationships"
        Me.Size = New System.Drawing.Size(528, 296)
        CType(Me.C1CommandHolder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
