Imports System
Imports System.IO
Imports System.Xml.Serialization
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Security.Permissions
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Services.Description
Imports Microsoft.Win32

Imports C1.Win.C1Command
Imports Infragistics.Win.UltraWinTree

Imports SQLDiagrams.Connect 'To access connection objects.
Imports SQLDiagrams.Connect.SQLDMO 'To access connection objects.
Imports DocumentManager
Imports Aldeno.ERM
Imports Aldeno.ERM.Layout

Imports DockingSuite
Imports AxCodeMax

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
		Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
		Me.C1CommandHolder = New C1.Win.C1Command.C1CommandHolder
		Me.C1CommandMenu = New C1.Win.C1Command.C1CommandMenu
		Me.C1CommandLink3 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile = New C1.Win.C1Command.C1CommandMenu
		Me.C1CommandLink4 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_NewProject = New C1.Win.C1Command.C1Command
		Me.C1CommandLink14 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_OpenProject = New C1.Win.C1Command.C1Command
		Me.C1CommandLink15 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_CloseProject = New C1.Win.C1Command.C1Command
		Me.C1CommandLink17 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_SaveProject = New C1.Win.C1Command.C1Command
		Me.C1CommandLink16 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_SaveProjectAs = New C1.Win.C1Command.C1Command
		Me.C1CommandLink18 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_SaveItem = New C1.Win.C1Command.C1Command
		Me.C1CommandLink19 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_SaveAll = New C1.Win.C1Command.C1Command
		Me.C1CommandLink20 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_AddItem = New C1.Win.C1Command.C1Command
		Me.C1CommandLink21 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_ItemProperties = New C1.Win.C1Command.C1Command
		Me.C1CommandLink23 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_Print = New C1.Win.C1Command.C1Command
		Me.C1CommandLink34 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_PrintPreview = New C1.Win.C1Command.C1Command
		Me.C1CommandLink24 = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_Exit = New C1.Win.C1Command.C1Command
		Me.mnuEdit = New C1.Win.C1Command.C1CommandMenu
		Me.C1CommandLink6 = New C1.Win.C1Command.C1CommandLink
		Me.mnuEdit_Undo = New C1.Win.C1Command.C1Command
		Me.C1CommandLink25 = New C1.Win.C1Command.C1CommandLink
		Me.mnuEdit_Redo = New C1.Win.C1Command.C1Command
		Me.C1CommandLink46 = New C1.Win.C1Command.C1CommandLink
		Me.mnuEdit_Delete = New C1.Win.C1Command.C1Command
		Me.C1CommandLink26 = New C1.Win.C1Command.C1CommandLink
		Me.mnuEdit_Cut = New C1.Win.C1Command.C1Command
		Me.C1CommandLink27 = New C1.Win.C1Command.C1CommandLink
		Me.mnuEdit_Copy = New C1.Win.C1Command.C1Command
		Me.C1CommandLink28 = New C1.Win.C1Command.C1CommandLink
		Me.mnuEdit_Paste = New C1.Win.C1Command.C1Command
		Me.mnuView = New C1.Win.C1Command.C1CommandMenu
		Me.C1CommandLink43 = New C1.Win.C1Command.C1CommandLink
		Me.mnuView_OpenRelationshipsDiagram = New C1.Win.C1Command.C1Command
		Me.C1CommandLink8 = New C1.Win.C1Command.C1CommandLink
		Me.mnuView_Open = New C1.Win.C1Command.C1Command
		Me.C1CommandLink45 = New C1.Win.C1Command.C1CommandLink
		Me.mnuView_Refresh = New C1.Win.C1Command.C1Command
		Me.mnuWindow = New C1.Win.C1Command.C1CommandMenu
		Me.C1CommandLink42 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandMdiList1 = New C1.Win.C1Command.C1CommandMdiList
		Me.mnuHelp = New C1.Win.C1Command.C1CommandMenu
		Me.C1CommandLink12 = New C1.Win.C1Command.C1CommandLink
		Me.mnuHelp_Help = New C1.Win.C1Command.C1Command
		Me.C1CommandLink30 = New C1.Win.C1Command.C1CommandLink
		Me.mnuHelp_BuyNow = New C1.Win.C1Command.C1Command
		Me.C1CommandLink31 = New C1.Win.C1Command.C1CommandLink
		Me.mnuHelp_About = New C1.Win.C1Command.C1Command
		Me.Separator1 = New C1.Win.C1Command.C1Command
		Me.mnuDiagram = New C1.Win.C1Command.C1CommandMenu
		Me.C1CommandLink10 = New C1.Win.C1Command.C1CommandLink
		Me.mnuDiagram_Add = New C1.Win.C1Command.C1CommandMenu
		Me.C1CommandLink29 = New C1.Win.C1Command.C1CommandLink
		Me.mnuDiagram_Add_Relationships = New C1.Win.C1Command.C1Command
		Me.C1ContextMenu_TreeView = New C1.Win.C1Command.C1ContextMenu
		Me.C1CommandLink33 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink35 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink47 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink44 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink48 = New C1.Win.C1Command.C1CommandLink
		Me.cmlContext_Diagram_Add_Relationships = New C1.Win.C1Command.C1CommandLink
		Me.cmlContext_View_Refresh = New C1.Win.C1Command.C1CommandLink
		Me.mnuFile_AddServersGroup = New C1.Win.C1Command.C1Command
		Me.TreeView = New Infragistics.Win.UltraWinTree.UltraTree
		Me.TreeViewImageList = New System.Windows.Forms.ImageList(Me.components)
		Me.C1CommandDock = New C1.Win.C1Command.C1CommandDock
		Me.C1ToolBar_Diagram = New C1.Win.C1Command.C1ToolBar
		Me.C1ToolBar_Main = New C1.Win.C1Command.C1ToolBar
		Me.C1CommandLink13 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink32 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink36 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink37 = New C1.Win.C1Command.C1CommandLink
		Me.cmlToolbar_File_Print = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink38 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink39 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink40 = New C1.Win.C1Command.C1CommandLink
		Me.C1MainMenu = New C1.Win.C1Command.C1MainMenu
		Me.C1CommandLink2 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink5 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink41 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink7 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink9 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink11 = New C1.Win.C1Command.C1CommandLink
		Me.Panel_TreeView = New System.Windows.Forms.Panel
		Me.C1ToolBar1 = New C1.Win.C1Command.C1ToolBar
		Me.C1CommandLink1 = New C1.Win.C1Command.C1CommandLink
		Me.C1CommandLink53 = New C1.Win.C1Command.C1CommandLink
		Me.StatusBar = New System.Windows.Forms.StatusBar
		Me.StatusBarPanel_First = New System.Windows.Forms.StatusBarPanel
		Me.StatusBarPanel_Progress = New System.Windows.Forms.StatusBarPanel
		Me.Splitter1 = New System.Windows.Forms.Splitter
		Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
		Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
		Me.C1CommandLink52 = New C1.Win.C1Command.C1CommandLink
		Me.DockHost_Right = New DockingSuite.DockHost
		Me.DockHost_Bottom = New DockingSuite.DockHost
		Me.DockPanel_CodePreview = New DockingSuite.DockPanel
		Me.DockControl_CodePreview = New DockingSuite.DockControl
		Me.CodeMax_CodePreview = New AxCodeMax.AxCodeMax
		Me.DockHost_Top = New DockingSuite.DockHost
		Me.DockHost_Left = New DockingSuite.DockHost
		Me.DockPanel_ProjectExplorer = New DockingSuite.DockPanel
		Me.DockControl_ProjectExplorer = New DockingSuite.DockControl
		Me.DockPanel_DiagramOverview = New DockingSuite.DockPanel
		Me.DockControl_DiagramOverview = New DockingSuite.DockControl
		Me.Overview = New Aldeno.ERM.Overview
		Me.DocumentManager = New DocumentManager.DocumentManager
		Me.Timer_Overview = New System.Windows.Forms.Timer(Me.components)
		Me.C1CommandLink22 = New C1.Win.C1Command.C1CommandLink
		Me.ProgressStatusBar = New System.Windows.Forms.ProgressBar
		CType(Me.C1CommandHolder, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TreeView, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.C1CommandDock, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.C1CommandDock.SuspendLayout()
		Me.Panel_TreeView.SuspendLayout()
		CType(Me.StatusBarPanel_First, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.StatusBarPanel_Progress, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.DockHost_Bottom.SuspendLayout()
		Me.DockPanel_CodePreview.SuspendLayout()
		Me.DockControl_CodePreview.SuspendLayout()
		CType(Me.CodeMax_CodePreview, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.DockHost_Left.SuspendLayout()
		Me.DockPanel_ProjectExplorer.SuspendLayout()
		Me.DockControl_ProjectExplorer.SuspendLayout()
		Me.DockPanel_DiagramOverview.SuspendLayout()
		Me.DockControl_DiagramOverview.SuspendLayout()
		Me.SuspendLayout()
		'
		'C1CommandHolder
		'
		Me.C1CommandHolder.Commands.Add(Me.C1CommandMenu)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile)
		Me.C1CommandHolder.Commands.Add(Me.mnuEdit)
		Me.C1CommandHolder.Commands.Add(Me.mnuView)
		Me.C1CommandHolder.Commands.Add(Me.mnuWindow)
		Me.C1CommandHolder.Commands.Add(Me.mnuHelp)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_NewProject)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_OpenProject)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_CloseProject)
		Me.C1CommandHolder.Commands.Add(Me.Separator1)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_SaveProject)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_SaveProjectAs)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_SaveAll)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_AddItem)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_ItemProperties)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_Exit)
		Me.C1CommandHolder.Commands.Add(Me.mnuEdit_Undo)
		Me.C1CommandHolder.Commands.Add(Me.mnuEdit_Redo)
		Me.C1CommandHolder.Commands.Add(Me.mnuEdit_Cut)
		Me.C1CommandHolder.Commands.Add(Me.mnuEdit_Copy)
		Me.C1CommandHolder.Commands.Add(Me.mnuEdit_Paste)
		Me.C1CommandHolder.Commands.Add(Me.mnuDiagram)
		Me.C1CommandHolder.Commands.Add(Me.mnuHelp_Help)
		Me.C1CommandHolder.Commands.Add(Me.mnuHelp_BuyNow)
		Me.C1CommandHolder.Commands.Add(Me.mnuHelp_About)
		Me.C1CommandHolder.Commands.Add(Me.C1ContextMenu_TreeView)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_SaveItem)
		Me.C1CommandHolder.Commands.Add(Me.C1CommandMdiList1)
		Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_Add)
		Me.C1CommandHolder.Commands.Add(Me.mnuDiagram_Add_Relationships)
		Me.C1CommandHolder.Commands.Add(Me.mnuView_Open)
		Me.C1CommandHolder.Commands.Add(Me.mnuView_Refresh)
		Me.C1CommandHolder.Commands.Add(Me.mnuEdit_Delete)
		Me.C1CommandHolder.Commands.Add(Me.mnuView_OpenRelationshipsDiagram)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_Print)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_PrintPreview)
		Me.C1CommandHolder.Commands.Add(Me.mnuFile_AddServersGroup)
		Me.C1CommandHolder.Owner = Me
		Me.C1CommandHolder.SmoothImages = False
		Me.C1CommandHolder.StateUpdateOnIdle = False
		'
		'C1CommandMenu
		'
		Me.C1CommandMenu.CommandLinks.Add(Me.C1CommandLink3)
		Me.C1CommandMenu.Name = "C1CommandMenu"
		Me.C1CommandMenu.Text = "New Command"
		'
		'C1CommandLink3
		'
		Me.C1CommandLink3.Text = "New Command"
		'
		'mnuFile
		'
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink4)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink14)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink15)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink17)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink16)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink18)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink19)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink20)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink21)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink23)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink34)
		Me.mnuFile.CommandLinks.Add(Me.C1CommandLink24)
		Me.mnuFile.Name = "mnuFile"
		Me.mnuFile.Text = "&File"
		'
		'C1CommandLink4
		'
		Me.C1CommandLink4.Command = Me.mnuFile_NewProject
		'
		'mnuFile_NewProject
		'
		Me.mnuFile_NewProject.Category = "File"
		Me.mnuFile_NewProject.Image = CType(resources.GetObject("mnuFile_NewProject.Image"), System.Drawing.Image)
		Me.mnuFile_NewProject.Name = "mnuFile_NewProject"
		Me.mnuFile_NewProject.Shortcut = System.Windows.Forms.Shortcut.CtrlN
		Me.mnuFile_NewProject.Text = "&New Project"
		'
		'C1CommandLink14
		'
		Me.C1CommandLink14.Command = Me.mnuFile_OpenProject
		'
		'mnuFile_OpenProject
		'
		Me.mnuFile_OpenProject.Image = CType(resources.GetObject("mnuFile_OpenProject.Image"), System.Drawing.Image)
		Me.mnuFile_OpenProject.Name = "mnuFile_OpenProject"
		Me.mnuFile_OpenProject.Shortcut = System.Windows.Forms.Shortcut.CtrlO
		Me.mnuFile_OpenProject.Text = "&Open Project"
		'
		'C1CommandLink15
		'
		Me.C1CommandLink15.Command = Me.mnuFile_CloseProject
		'
		'mnuFile_CloseProject
		'
		Me.mnuFile_CloseProject.Name = "mnuFile_CloseProject"
		Me.mnuFile_CloseProject.Text = "&Close Project"
		'
		'C1CommandLink17
		'
		Me.C1CommandLink17.Command = Me.mnuFile_SaveProject
		Me.C1CommandLink17.Delimiter = True
		'
		'mnuFile_SaveProject
		'
		Me.mnuFile_SaveProject.Name = "mnuFile_SaveProject"
		Me.mnuFile_SaveProject.Text = "&Save Project"
		'
		'C1CommandLink16
		'
		Me.C1CommandLink16.Command = Me.mnuFile_SaveProjectAs
		'
		'mnuFile_SaveProjectAs
		'
		Me.mnuFile_SaveProjectAs.Name = "mnuFile_SaveProjectAs"
		Me.mnuFile_SaveProjectAs.Text = "Save Project &As..."
		'
		'C1CommandLink18
		'
		Me.C1CommandLink18.Command = Me.mnuFile_SaveItem
		'
		'mnuFile_SaveItem
		'
		Me.mnuFile_SaveItem.Image = CType(resources.GetObject("mnuFile_SaveItem.Image"), System.Drawing.Image)
		Me.mnuFile_SaveItem.Name = "mnuFile_SaveItem"
		Me.mnuFile_SaveItem.Shortcut = System.Windows.Forms.Shortcut.CtrlS
		Me.mnuFile_SaveItem.Text = "Save"
		'
		'C1CommandLink19
		'
		Me.C1CommandLink19.Command = Me.mnuFile_SaveAll
		'
		'mnuFile_SaveAll
		'
		Me.mnuFile_SaveAll.Image = CType(resources.GetObject("mnuFile_SaveAll.Image"), System.Drawing.Image)
		Me.mnuFile_SaveAll.Name = "mnuFile_SaveAll"
		Me.mnuFile_SaveAll.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftS
		Me.mnuFile_SaveAll.Text = "Save A&ll"
		'
		'C1CommandLink20
		'
		Me.C1CommandLink20.Command = Me.mnuFile_AddItem
		Me.C1CommandLink20.Delimiter = True
		'
		'mnuFile_AddItem
		'
		Me.mnuFile_AddItem.Name = "mnuFile_AddItem"
		Me.mnuFile_AddItem.Text = "Add Item"
		'
		'C1CommandLink21
		'
		Me.C1CommandLink21.Command = Me.mnuFile_ItemProperties
		'
		'mnuFile_ItemProperties
		'
		Me.mnuFile_ItemProperties.Image = CType(resources.GetObject("mnuFile_ItemProperties.Image"), System.Drawing.Image)
		Me.mnuFile_ItemProperties.Name = "mnuFile_ItemProperties"
		Me.mnuFile_ItemProperties.Text = "Item Properties"
		'
		'C1CommandLink23
		'
		Me.C1CommandLink23.Command = Me.mnuFile_Print
		Me.C1CommandLink23.Delimiter = True
		'
		'mnuFile_Print
		'
		Me.mnuFile_Print.Image = CType(resources.GetObject("mnuFile_Print.Image"), System.Drawing.Image)
		Me.mnuFile_Print.Name = "mnuFile_Print"
		Me.mnuFile_Print.Shortcut = System.Windows.Forms.Shortcut.CtrlP
		Me.mnuFile_Print.Text = "&Print..."
		'
		'C1CommandLink34
		'
		Me.C1CommandLink34.Command = Me.mnuFile_PrintPreview
		'
		'mnuFile_PrintPreview
		'
		Me.mnuFile_PrintPreview.Image = CType(resources.GetObject("mnuFile_PrintPreview.Image"), System.Drawing.Image)
		Me.mnuFile_PrintPreview.Name = "mnuFile_PrintPreview"
		Me.mnuFile_PrintPreview.Text = "Print Preview"
		Me.mnuFile_PrintPreview.Visible = False
		'
		'C1CommandLink24
		'
		Me.C1CommandLink24.Command = Me.mnuFile_Exit
		Me.C1CommandLink24.Delimiter = True
		'
		'mnuFile_Exit
		'
		Me.mnuFile_Exit.Name = "mnuFile_Exit"
		Me.mnuFile_Exit.Text = "E&xit"
		'
		'mnuEdit
		'
		Me.mnuEdit.CommandLinks.Add(Me.C1CommandLink6)
		Me.mnuEdit.CommandLinks.Add(Me.C1CommandLink25)
		Me.mnuEdit.CommandLinks.Add(Me.C1CommandLink46)
		Me.mnuEdit.CommandLinks.Add(Me.C1CommandLink26)
		Me.mnuEdit.CommandLinks.Add(Me.C1CommandLink27)
		Me.mnuEdit.CommandLinks.Add(Me.C1CommandLink28)
		Me.mnuEdit.Name = "mnuEdit"
		Me.mnuEdit.Text = "&Edit"
		'
		'C1CommandLink6
		'
		Me.C1CommandLink6.Command = Me.mnuEdit_Undo
		'
		'mnuEdit_Undo
		'
		Me.mnuEdit_Undo.Image = CType(resources.GetObject("mnuEdit_Undo.Image"), System.Drawing.Image)
		Me.mnuEdit_Undo.Name = "mnuEdit_Undo"
		Me.mnuEdit_Undo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
		Me.mnuEdit_Undo.Text = "&Undo"
		'
		'C1CommandLink25
		'
		Me.C1CommandLink25.Command = Me.mnuEdit_Redo
		'
		'mnuEdit_Redo
		'
		Me.mnuEdit_Redo.Image = CType(resources.GetObject("mnuEdit_Redo.Image"), System.Drawing.Image)
		Me.mnuEdit_Redo.Name = "mnuEdit_Redo"
		Me.mnuEdit_Redo.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftZ
		Me.mnuEdit_Redo.Text = "&Redo"
		'
		'C1CommandLink46
		'
		Me.C1CommandLink46.Command = Me.mnuEdit_Delete
		Me.C1CommandLink46.Delimiter = True
		'
		'mnuEdit_Delete
		'
		Me.mnuEdit_Delete.Image = CType(resources.GetObject("mnuEdit_Delete.Image"), System.Drawing.Image)
		Me.mnuEdit_Delete.Name = "mnuEdit_Delete"
		Me.mnuEdit_Delete.Shortcut = System.Windows.Forms.Shortcut.Del
		Me.mnuEdit_Delete.Text = "&Delete"
		'
		'C1CommandLink26
		'
		Me.C1CommandLink26.Command = Me.mnuEdit_Cut
		Me.C1CommandLink26.Delimiter = True
		'
		'mnuEdit_Cut
		'
		Me.mnuEdit_Cut.Image = CType(resources.GetObject("mnuEdit_Cut.Image"), System.Drawing.Image)
		Me.mnuEdit_Cut.Name = "mnuEdit_Cut"
		Me.mnuEdit_Cut.Shortcut = System.Windows.Forms.Shortcut.CtrlX
		Me.mnuEdit_Cut.Text = "Cu&t"
		Me.mnuEdit_Cut.Visible = False
		'
		'C1CommandLink27
		'
		Me.C1CommandLink27.Command = Me.mnuEdit_Copy
		'
		'mnuEdit_Copy
		'
		Me.mnuEdit_Copy.Image = CType(resources.GetObject("mnuEdit_Copy.Image"), System.Drawing.Image)
		Me.mnuEdit_Copy.Name = "mnuEdit_Copy"
		Me.mnuEdit_Copy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
		Me.mnuEdit_Copy.Text = "&Copy"
		Me.mnuEdit_Copy.Visible = False
		'
		'C1CommandLink28
		'
		Me.C1CommandLink28.Command = Me.mnuEdit_Paste
		'
		'mnuEdit_Paste
		'
		Me.mnuEdit_Paste.Image = CType(resources.GetObject("mnuEdit_Paste.Image"), System.Drawing.Image)
		Me.mnuEdit_Paste.Name = "mnuEdit_Paste"
		Me.mnuEdit_Paste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
		Me.mnuEdit_Paste.Text = "&Paste"
		Me.mnuEdit_Paste.Visible = False
		'
		'mnuView
		'
		Me.mnuView.CommandLinks.Add(Me.C1CommandLink43)
		Me.mnuView.CommandLinks.Add(Me.C1CommandLink8)
		Me.mnuView.CommandLinks.Add(Me.C1CommandLink45)
		Me.mnuView.Name = "mnuView"
		Me.mnuView.Text = "&View"
		'
		'C1CommandLink43
		'
		Me.C1CommandLink43.Command = Me.mnuView_OpenRelationshipsDiagram
		'
		'mnuView_OpenRelationshipsDiagram
		'
		Me.mnuView_OpenRelationshipsDiagram.Image = CType(resources.GetObject("mnuView_OpenRelationshipsDiagram.Image"), System.Drawing.Image)
		Me.mnuView_OpenRelationshipsDiagram.Name = "mnuView_OpenRelationshipsDiagram"
		Me.mnuView_OpenRelationshipsDiagram.Text = "Open Relationships Diagram"
		'
		'C1CommandLink8
		'
		Me.C1CommandLink8.Command = Me.mnuView_Open
		'
		'mnuView_Open
		'
		Me.mnuView_Open.Image = CType(resources.GetObject("mnuView_Open.Image"), System.Drawing.Image)
		Me.mnuView_Open.Name = "mnuView_Open"
		Me.mnuView_Open.Text = "&Open"
		'
		'C1CommandLink45
		'
		Me.C1CommandLink45.Command = Me.mnuView_Refresh
		Me.C1CommandLink45.Delimiter = True
		'
		'mnuView_Refresh
		'
		Me.mnuView_Refresh.Image = CType(resources.GetObject("mnuView_Refresh.Image"), System.Drawing.Image)
		Me.mnuView_Refresh.Name = "mnuView_Refresh"
		Me.mnuView_Refresh.Shortcut = System.Windows.Forms.Shortcut.CtrlR
		Me.mnuView_Refresh.Text = "Refresh"
		'
		'mnuWindow
		'
		Me.mnuWindow.CommandLinks.Add(Me.C1CommandLink42)
		Me.mnuWindow.Name = "mnuWindow"
		Me.mnuWindow.Text = "&Window"
		'
		'C1CommandLink42
		'
		Me.C1CommandLink42.Command = Me.C1CommandMdiList1
		'
		'C1CommandMdiList1
		'
		Me.C1CommandMdiList1.Name = "C1CommandMdiList1"
		'
		'mnuHelp
		'
		Me.mnuHelp.CommandLinks.Add(Me.C1CommandLink12)
		Me.mnuHelp.CommandLinks.Add(Me.C1CommandLink30)
		Me.mnuHelp.CommandLinks.Add(Me.C1CommandLink31)
		Me.mnuHelp.Name = "mnuHelp"
		Me.mnuHelp.Text = "&Help"
		'
		'C1CommandLink12
		'
		Me.C1CommandLink12.Command = Me.mnuHelp_Help
		'
		'mnuHelp_Help
		'
		Me.mnuHelp_Help.Image = CType(resources.GetObject("mnuHelp_Help.Image"), System.Drawing.Image)
		Me.mnuHelp_Help.Name = "mnuHelp_Help"
		Me.mnuHelp_Help.Shortcut = System.Windows.Forms.Shortcut.F1
		Me.mnuHelp_Help.Text = "&Help"
		'
		'C1CommandLink30
		'
		Me.C1CommandLink30.Command = Me.mnuHelp_BuyNow
		'
		'mnuHelp_BuyNow
		'
		Me.mnuHelp_BuyNow.Name = "mnuHelp_BuyNow"
		Me.mnuHelp_BuyNow.Text = "&Buy Now!"
		Me.mnuHelp_BuyNow.Visible = False
		'
		'C1CommandLink31
		'
		Me.C1CommandLink31.Command = Me.mnuHelp_About
		Me.C1CommandLink31.Delimiter = True
		'
		'mnuHelp_About
		'
		Me.mnuHelp_About.Name = "mnuHelp_About"
		Me.mnuHelp_About.Text = "&About"
		'
		'Separator1
		'
		Me.Separator1.Name = "Separator1"
		Me.Separator1.Text = "Separator1"
		'
		'mnuDiagram
		'
		Me.mnuDiagram.CommandLinks.Add(Me.C1CommandLink10)
		Me.mnuDiagram.Name = "mnuDiagram"
		Me.mnuDiagram.Text = "&Diagram"
		'
		'C1CommandLink10
		'
		Me.C1CommandLink10.Command = Me.mnuDiagram_Add
		'
		'mnuDiagram_Add
		'
		Me.mnuDiagram_Add.CommandLinks.Add(Me.C1CommandLink29)
		Me.mnuDiagram_Add.Name = "mnuDiagram_Add"
		Me.mnuDiagram_Add.Text = "Add Diagram..."
		'
		'C1CommandLink29
		'
		Me.C1CommandLink29.Command = Me.mnuDiagram_Add_Relationships
		'
		'mnuDiagram_Add_Relationships
		'
		Me.mnuDiagram_Add_Relationships.Image = CType(resources.GetObject("mnuDiagram_Add_Relationships.Image"), System.Drawing.Image)
		Me.mnuDiagram_Add_Relationships.Name = "mnuDiagram_Add_Relationships"
		Me.mnuDiagram_Add_Relationships.Text = "Add Relationships Diagram"
		'
		'C1ContextMenu_TreeView
		'
		Me.C1ContextMenu_TreeView.CommandLinks.Add(Me.C1CommandLink33)
		Me.C1ContextMenu_TreeView.CommandLinks.Add(Me.C1CommandLink35)
		Me.C1ContextMenu_TreeView.CommandLinks.Add(Me.C1CommandLink47)
		Me.C1ContextMenu_TreeView.CommandLinks.Add(Me.C1CommandLink44)
		Me.C1ContextMenu_TreeView.CommandLinks.Add(Me.C1CommandLink48)
		Me.C1ContextMenu_TreeView.CommandLinks.Add(Me.cmlContext_Diagram_Add_Relationships)
		Me.C1ContextMenu_TreeView.CommandLinks.Add(Me.cmlContext_View_Refresh)
		Me.C1ContextMenu_TreeView.Name = "C1ContextMenu_TreeView"
		'
		'C1CommandLink33
		'
		Me.C1CommandLink33.Command = Me.mnuFile_AddItem
		'
		'C1CommandLink35
		'
		Me.C1CommandLink35.Command = Me.mnuFile_ItemProperties
		'
		'C1CommandLink47
		'
		Me.C1CommandLink47.Command = Me.mnuEdit_Delete
		Me.C1CommandLink47.Delimiter = True
		'
		'C1CommandLink44
		'
		Me.C1CommandLink44.Command = Me.mnuView_OpenRelationshipsDiagram
		Me.C1CommandLink44.Delimiter = True
		'
		'C1CommandLink48
		'
		Me.C1CommandLink48.Command = Me.mnuView_Open
		Me.C1CommandLink48.Delimiter = True
		'
		'cmlContext_Diagram_Add_Relationships
		'
		Me.cmlContext_Diagram_Add_Relationships.Command = Me.mnuDiagram_Add_Relationships
		Me.cmlContext_Diagram_Add_Relationships.Delimiter = True
		'
		'cmlContext_View_Refresh
		'
		Me.cmlContext_View_Refresh.Command = Me.mnuView_Refresh
		Me.cmlContext_View_Refresh.Delimiter = True
		'
		'mnuFile_AddServersGroup
		'
		Me.mnuFile_AddServersGroup.Name = "mnuFile_AddServersGroup"
		Me.mnuFile_AddServersGroup.Text = "Add Servers Group"
		'
		'TreeView
		'
		Appearance1.BorderColor = System.Drawing.Color.Gray
		Me.TreeView.Appearance = Appearance1
		Me.C1CommandHolder.SetC1ContextMenu(Me.TreeView, Me.C1ContextMenu_TreeView)
		Me.TreeView.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TreeView.FlatMode = True
		Me.TreeView.Font = New System.Drawing.Font("Tahoma", 8.0!)
		Me.TreeView.ImageList = Me.TreeViewImageList
		Me.TreeView.Location = New System.Drawing.Point(0, 32)
		Me.TreeView.Name = "TreeView"
		Override1.SelectionType = Infragistics.Win.UltraWinTree.SelectType.SingleAutoDrag
		Me.TreeView.Override = Override1
		Me.TreeView.Size = New System.Drawing.Size(289, 185)
		Me.TreeView.TabIndex = 0
		'
		'TreeViewImageList
		'
		Me.TreeViewImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
		Me.TreeViewImageList.ImageSize = New System.Drawing.Size(16, 16)
		Me.TreeViewImageList.ImageStream = CType(resources.GetObject("TreeViewImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.TreeViewImageList.TransparentColor = System.Drawing.Color.Transparent
		'
		'C1CommandDock
		'
		Me.C1CommandDock.Controls.AddRange(New System.Windows.Forms.Control() {Me.C1ToolBar_Diagram, Me.C1ToolBar_Main, Me.C1MainMenu})
		Me.C1CommandDock.Dock = System.Windows.Forms.DockStyle.Top
		Me.C1CommandDock.Id = 1
		Me.C1CommandDock.Name = "C1CommandDock"
		Me.C1CommandDock.Size = New System.Drawing.Size(792, 62)
		'
		'C1ToolBar_Diagram
		'
		Me.C1ToolBar_Diagram.Border.DarkColor = System.Drawing.SystemColors.Control
		Me.C1ToolBar_Diagram.Border.LeftEdge = False
		Me.C1ToolBar_Diagram.Border.RightEdge = False
		Me.C1ToolBar_Diagram.Border.Style = C1.Win.C1Command.BorderStyleEnum.None
		Me.C1ToolBar_Diagram.CommandHolder = Me.C1CommandHolder
		Me.C1ToolBar_Diagram.Location = New System.Drawing.Point(171, 26)
		Me.C1ToolBar_Diagram.MinButtonSize = 32
		Me.C1ToolBar_Diagram.Name = "C1ToolBar_Diagram"
		Me.C1ToolBar_Diagram.Size = New System.Drawing.Size(32, 34)
		Me.C1ToolBar_Diagram.Text = "Diagram"
		Me.C1ToolBar_Diagram.Visible = False
		'
		'C1ToolBar_Main
		'
		Me.C1ToolBar_Main.Border.DarkColor = System.Drawing.SystemColors.Control
		Me.C1ToolBar_Main.Border.LeftEdge = False
		Me.C1ToolBar_Main.Border.RightEdge = False
		Me.C1ToolBar_Main.Border.Style = C1.Win.C1Command.BorderStyleEnum.None
		Me.C1ToolBar_Main.CommandHolder = Me.C1CommandHolder
		Me.C1ToolBar_Main.CommandLinks.Add(Me.C1CommandLink13)
		Me.C1ToolBar_Main.CommandLinks.Add(Me.C1CommandLink32)
		Me.C1ToolBar_Main.CommandLinks.Add(Me.C1CommandLink36)
		Me.C1ToolBar_Main.CommandLinks.Add(Me.C1CommandLink37)
		Me.C1ToolBar_Main.CommandLinks.Add(Me.cmlToolbar_File_Print)
		Me.C1ToolBar_Main.CommandLinks.Add(Me.C1CommandLink38)
		Me.C1ToolBar_Main.CommandLinks.Add(Me.C1CommandLink39)
		Me.C1ToolBar_Main.CommandLinks.Add(Me.C1CommandLink40)
		Me.C1ToolBar_Main.Location = New System.Drawing.Point(0, 26)
		Me.C1ToolBar_Main.MinButtonSize = 32
		Me.C1ToolBar_Main.Name = "C1ToolBar_Main"
		Me.C1ToolBar_Main.Size = New System.Drawing.Size(171, 36)
		Me.C1ToolBar_Main.Text = "Standard"
		'
		'C1CommandLink13
		'
		Me.C1CommandLink13.Command = Me.mnuFile_NewProject
		'
		'C1CommandLink32
		'
		Me.C1CommandLink32.Command = Me.mnuFile_OpenProject
		'
		'C1CommandLink36
		'
		Me.C1CommandLink36.Command = Me.mnuFile_SaveItem
		'
		'C1CommandLink37
		'
		Me.C1CommandLink37.Command = Me.mnuFile_SaveAll
		'
		'cmlToolbar_File_Print
		'
		Me.cmlToolbar_File_Print.Command = Me.mnuFile_Print
		Me.cmlToolbar_File_Print.Delimiter = True
		'
		'C1CommandLink38
		'
		Me.C1CommandLink38.Command = Me.mnuEdit_Cut
		Me.C1CommandLink38.Delimiter = True
		'
		'C1CommandLink39
		'
		Me.C1CommandLink39.Command = Me.mnuEdit_Copy
		'
		'C1CommandLink40
		'
		Me.C1CommandLink40.Command = Me.mnuEdit_Paste
		'
		'C1MainMenu
		'
		Me.C1MainMenu.CommandHolder = Me.C1CommandHolder
		Me.C1MainMenu.CommandLinks.Add(Me.C1CommandLink2)
		Me.C1MainMenu.CommandLinks.Add(Me.C1CommandLink5)
		Me.C1MainMenu.CommandLinks.Add(Me.C1CommandLink41)
		Me.C1MainMenu.CommandLinks.Add(Me.C1CommandLink7)
		Me.C1MainMenu.CommandLinks.Add(Me.C1CommandLink9)
		Me.C1MainMenu.CommandLinks.Add(Me.C1CommandLink11)
		Me.C1MainMenu.Dock = System.Windows.Forms.DockStyle.Top
		Me.C1MainMenu.Name = "C1MainMenu"
		Me.C1MainMenu.Size = New System.Drawing.Size(792, 26)
		Me.C1MainMenu.Text = "C1MainMenu1"
		'
		'C1CommandLink2
		'
		Me.C1CommandLink2.Command = Me.mnuFile
		Me.C1CommandLink2.MergeOrder = 1
		Me.C1CommandLink2.MergeType = System.Windows.Forms.MenuMerge.MergeItems
		'
		'C1CommandLink5
		'
		Me.C1CommandLink5.Command = Me.mnuEdit
		Me.C1CommandLink5.MergeOrder = 2
		Me.C1CommandLink5.MergeType = System.Windows.Forms.MenuMerge.MergeItems
		'
		'C1CommandLink41
		'
		Me.C1CommandLink41.Command = Me.mnuView
		Me.C1CommandLink41.MergeOrder = 3
		Me.C1CommandLink41.MergeType = System.Windows.Forms.MenuMerge.MergeItems
		'
		'C1CommandLink7
		'
		Me.C1CommandLink7.Command = Me.mnuDiagram
		Me.C1CommandLink7.MergeOrder = 4
		Me.C1CommandLink7.MergeType = System.Windows.Forms.MenuMerge.MergeItems
		Me.C1CommandLink7.Text = "Diagra&m"
		'
		'C1CommandLink9
		'
		Me.C1CommandLink9.Command = Me.mnuWindow
		Me.C1CommandLink9.MergeOrder = 5
		'
		'C1CommandLink11
		'
		Me.C1CommandLink11.Command = Me.mnuHelp
		Me.C1CommandLink11.MergeOrder = 6
		'
		'Panel_TreeView
		'
		Me.Panel_TreeView.Controls.AddRange(New System.Windows.Forms.Control() {Me.TreeView, Me.C1ToolBar1})
		Me.Panel_TreeView.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel_TreeView.Name = "Panel_TreeView"
		Me.Panel_TreeView.Size = New System.Drawing.Size(289, 217)
		Me.Panel_TreeView.TabIndex = 0
		'
		'C1ToolBar1
		'
		Me.C1ToolBar1.AutoSize = False
		Me.C1ToolBar1.CommandHolder = Me.C1CommandHolder
		Me.C1ToolBar1.CommandLinks.Add(Me.C1CommandLink1)
		Me.C1ToolBar1.CommandLinks.Add(Me.C1CommandLink53)
		Me.C1ToolBar1.Dock = System.Windows.Forms.DockStyle.Top
		Me.C1ToolBar1.MinButtonSize = 32
		Me.C1ToolBar1.Name = "C1ToolBar1"
		Me.C1ToolBar1.Size = New System.Drawing.Size(289, 32)
		Me.C1ToolBar1.Text = "C1ToolBar_TreeView"
		'
		'C1CommandLink1
		'
		Me.C1CommandLink1.Command = Me.mnuView_Refresh
		'
		'C1CommandLink53
		'
		Me.C1CommandLink53.Command = Me.mnuFile_ItemProperties
		Me.C1CommandLink53.Delimiter = True
		'
		'StatusBar
		'
		Me.StatusBar.Location = New System.Drawing.Point(0, 497)
		Me.StatusBar.Name = "StatusBar"
		Me.StatusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel_First, Me.StatusBarPanel_Progress})
		Me.StatusBar.ShowPanels = True
		Me.StatusBar.Size = New System.Drawing.Size(792, 22)
		Me.StatusBar.TabIndex = 2
		'
		'StatusBarPanel_First
		'
		Me.StatusBarPanel_First.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
		Me.StatusBarPanel_First.Text = "Ready"
		Me.StatusBarPanel_First.Width = 476
		'
		'StatusBarPanel_Progress
		'
		Me.StatusBarPanel_Progress.MinWidth = 300
		Me.StatusBarPanel_Progress.Width = 300
		'
		'Splitter1
		'
		Me.Splitter1.Location = New System.Drawing.Point(0, 62)
		Me.Splitter1.Name = "Splitter1"
		Me.Splitter1.Size = New System.Drawing.Size(3, 435)
		Me.Splitter1.TabIndex = 1
		Me.Splitter1.TabStop = False
		'
		'SaveFileDialog
		'
		Me.SaveFileDialog.FileName = "doc1"
		'
		'DockHost_Right
		'
		Me.DockHost_Right.Dock = System.Windows.Forms.DockStyle.Right
		Me.DockHost_Right.Location = New System.Drawing.Point(568, 137)
		Me.DockHost_Right.MaximumSize = 500
		Me.DockHost_Right.Name = "DockHost_Right"
		Me.DockHost_Right.Size = New System.Drawing.Size(224, 128)
		Me.DockHost_Right.TabIndex = 5
		'
		'DockHost_Bottom
		'
		Me.DockHost_Bottom.Controls.AddRange(New System.Windows.Forms.Control() {Me.DockPanel_CodePreview})
		Me.DockHost_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.DockHost_Bottom.Location = New System.Drawing.Point(296, 265)
		Me.DockHost_Bottom.MaximumSize = 500
		Me.DockHost_Bottom.Name = "DockHost_Bottom"
		Me.DockHost_Bottom.Size = New System.Drawing.Size(496, 232)
		Me.DockHost_Bottom.TabIndex = 6
		'
		'DockPanel_CodePreview
		'
		Me.DockPanel_CodePreview.AutoHide = False
		Me.DockPanel_CodePreview.Controls.AddRange(New System.Windows.Forms.Control() {Me.DockControl_CodePreview})
		Me.DockPanel_CodePreview.DockedHeight = 400
		Me.DockPanel_CodePreview.DockedWidth = 496
		Me.DockPanel_CodePreview.Location = New System.Drawing.Point(0, 4)
		Me.DockPanel_CodePreview.Name = "DockPanel_CodePreview"
		Me.DockPanel_CodePreview.SelectedTab = Me.DockControl_CodePreview
		Me.DockPanel_CodePreview.Size = New System.Drawing.Size(496, 228)
		Me.DockPanel_CodePreview.TabIndex = 0
		Me.DockPanel_CodePreview.Text = "Docked Panel"
		'
		'DockControl_CodePreview
		'
		Me.DockControl_CodePreview.Controls.AddRange(New System.Windows.Forms.Control() {Me.CodeMax_CodePreview})
		Me.DockControl_CodePreview.Guid = New System.Guid("5fa50508-749a-422a-b3c9-3dec90530f1b")
		Me.DockControl_CodePreview.Location = New System.Drawing.Point(0, 20)
		Me.DockControl_CodePreview.Name = "DockControl_CodePreview"
		Me.DockControl_CodePreview.PrimaryControl = Nothing
		Me.DockControl_CodePreview.Size = New System.Drawing.Size(496, 185)
		Me.DockControl_CodePreview.TabImage = CType(resources.GetObject("DockControl_CodePreview.TabImage"), System.Drawing.Image)
		Me.DockControl_CodePreview.TabIndex = 0
		Me.DockControl_CodePreview.Text = "Code Preview"
		'
		'CodeMax_CodePreview
		'
		Me.CodeMax_CodePreview.ContainingControl = Me
		Me.CodeMax_CodePreview.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CodeMax_CodePreview.Name = "CodeMax_CodePreview"
		Me.CodeMax_CodePreview.OcxState = CType(resources.GetObject("CodeMax_CodePreview.OcxState"), System.Windows.Forms.AxHost.State)
		Me.CodeMax_CodePreview.Size = New System.Drawing.Size(496, 185)
		Me.CodeMax_CodePreview.TabIndex = 0
		'
		'DockHost_Top
		'
		Me.DockHost_Top.Dock = System.Windows.Forms.DockStyle.Top
		Me.DockHost_Top.Location = New System.Drawing.Point(296, 62)
		Me.DockHost_Top.MaximumSize = 500
		Me.DockHost_Top.Name = "DockHost_Top"
		Me.DockHost_Top.Size = New System.Drawing.Size(496, 75)
		Me.DockHost_Top.TabIndex = 7
		'
		'DockHost_Left
		'
		Me.DockHost_Left.Controls.AddRange(New System.Windows.Forms.Control() {Me.DockPanel_ProjectExplorer, Me.DockPanel_DiagramOverview})
		Me.DockHost_Left.Dock = System.Windows.Forms.DockStyle.Left
		Me.DockHost_Left.Location = New System.Drawing.Point(3, 62)
		Me.DockHost_Left.MaximumSize = 500
		Me.DockHost_Left.Name = "DockHost_Left"
		Me.DockHost_Left.Size = New System.Drawing.Size(293, 435)
		Me.DockHost_Left.TabIndex = 4
		'
		'DockPanel_ProjectExplorer
		'
		Me.DockPanel_ProjectExplorer.AutoHide = False
		Me.DockPanel_ProjectExplorer.Controls.AddRange(New System.Windows.Forms.Control() {Me.DockControl_ProjectExplorer})
		Me.DockPanel_ProjectExplorer.DockedHeight = 263
		Me.DockPanel_ProjectExplorer.DockedWidth = 714
		Me.DockPanel_ProjectExplorer.Name = "DockPanel_ProjectExplorer"
		Me.DockPanel_ProjectExplorer.SelectedTab = Me.DockControl_ProjectExplorer
		Me.DockPanel_ProjectExplorer.Size = New System.Drawing.Size(289, 260)
		Me.DockPanel_ProjectExplorer.TabIndex = 0
		Me.DockPanel_ProjectExplorer.Text = "Docked Panel"
		'
		'DockControl_ProjectExplorer
		'
		Me.DockControl_ProjectExplorer.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel_TreeView})
		Me.DockControl_ProjectExplorer.Guid = New System.Guid("563e0dc7-81b8-4e89-a56d-55e86ba18305")
		Me.DockControl_ProjectExplorer.Location = New System.Drawing.Point(0, 20)
		Me.DockControl_ProjectExplorer.Name = "DockControl_ProjectExplorer"
		Me.DockControl_ProjectExplorer.PrimaryControl = Nothing
		Me.DockControl_ProjectExplorer.Size = New System.Drawing.Size(289, 217)
		Me.DockControl_ProjectExplorer.TabImage = CType(resources.GetObject("DockControl_ProjectExplorer.TabImage"), System.Drawing.Image)
		Me.DockControl_ProjectExplorer.TabIndex = 0
		Me.DockControl_ProjectExplorer.Text = "Project Explorer"
		'
		'DockPanel_DiagramOverview
		'
		Me.DockPanel_DiagramOverview.AutoHide = False
		Me.DockPanel_DiagramOverview.Controls.AddRange(New System.Windows.Forms.Control() {Me.DockControl_DiagramOverview})
		Me.DockPanel_DiagramOverview.DockedHeight = 172
		Me.DockPanel_DiagramOverview.DockedWidth = 0
		Me.DockPanel_DiagramOverview.Location = New System.Drawing.Point(0, 263)
		Me.DockPanel_DiagramOverview.Name = "DockPanel_DiagramOverview"
		Me.DockPanel_DiagramOverview.SelectedTab = Me.DockControl_DiagramOverview
		Me.DockPanel_DiagramOverview.Size = New System.Drawing.Size(289, 172)
		Me.DockPanel_DiagramOverview.TabIndex = 1
		Me.DockPanel_DiagramOverview.Text = "Docked Panel"
		'
		'DockControl_DiagramOverview
		'
		Me.DockControl_DiagramOverview.Controls.AddRange(New System.Windows.Forms.Control() {Me.Overview})
		Me.DockControl_DiagramOverview.Guid = New System.Guid("07422c80-147c-4bb4-9373-02ca77005722")
		Me.DockControl_DiagramOverview.Location = New System.Drawing.Point(0, 20)
		Me.DockControl_DiagramOverview.Name = "DockControl_DiagramOverview"
		Me.DockControl_DiagramOverview.PrimaryControl = Nothing
		Me.DockControl_DiagramOverview.Size = New System.Drawing.Size(289, 129)
		Me.DockControl_DiagramOverview.TabImage = CType(resources.GetObject("DockControl_DiagramOverview.TabImage"), System.Drawing.Image)
		Me.DockControl_DiagramOverview.TabIndex = 0
		Me.DockControl_DiagramOverview.Text = "Diagram Overview"
		'
		'Overview
		'
		Me.Overview.AlphaCorrection = True
		Me.Overview.AutoScroll = True
		Me.Overview.BackColor = System.Drawing.SystemColors.Window
		Me.Overview.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Overview.Model = Nothing
		Me.Overview.Name = "Overview"
		Me.Overview.Size = New System.Drawing.Size(289, 129)
		Me.Overview.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
		Me.Overview.TabIndex = 0
		Me.Overview.Transparent = False
		Me.Overview.Zoom = 20
		'
		'DocumentManager
		'
		Me.DocumentManager.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DocumentManager.Location = New System.Drawing.Point(296, 137)
		Me.DocumentManager.Name = "DocumentManager"
		Me.DocumentManager.Size = New System.Drawing.Size(272, 128)
		Me.DocumentManager.TabIndex = 10
		'
		'Timer_Overview
		'
		Me.Timer_Overview.Interval = 1000
		'
		'ProgressStatusBar
		'
		Me.ProgressStatusBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ProgressStatusBar.Location = New System.Drawing.Point(480, 500)
		Me.ProgressStatusBar.Name = "ProgressStatusBar"
		Me.ProgressStatusBar.Size = New System.Drawing.Size(290, 18)
		Me.ProgressStatusBar.TabIndex = 13
		Me.ProgressStatusBar.Visible = False
		'
		'frmMain
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
		Me.ClientSize = New System.Drawing.Size(792, 519)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ProgressStatusBar, Me.DocumentManager, Me.DockHost_Right, Me.DockHost_Bottom, Me.DockHost_Top, Me.DockHost_Left, Me.Splitter1, Me.C1CommandDock, Me.StatusBar})
		Me.Font = New System.Drawing.Font("Tahoma", 8.0!)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.IsMdiContainer = True
		Me.Name = "frmMain"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "SQL Diagrams 2004"
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		CType(Me.C1CommandHolder, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TreeView, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.C1CommandDock, System.ComponentModel.ISupportInitialize).EndInit()
		Me.C1CommandDock.ResumeLayout(False)
		Me.Panel_TreeView.ResumeLayout(False)
		CType(Me.StatusBarPanel_First, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.StatusBarPanel_Progress, System.ComponentModel.ISupportInitialize).EndInit()
		Me.DockHost_Bottom.ResumeLayout(False)
		Me.DockPanel_CodePreview.ResumeLayout(False)
		Me.DockControl_CodePreview.ResumeLayout(False)
		CType(Me.CodeMax_CodePreview, System.ComponentModel.ISupportInitialize).EndInit()
		Me.DockHost_Left.ResumeLayout(False)
		Me.DockPanel_ProjectExplorer.ResumeLayout(False)
		Me.DockControl_ProjectExplorer.ResumeLayout(False)
		Me.DockPanel_DiagramOverview.ResumeLayout(False)
		Me.DockControl_DiagramOverview.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
