' Declares every control of the main window and holds the program's entry point. The controls
' include the C1Command menus, toolbars, command links and context menu; the project tree; the
' docking hosts and panels with the code preview editor and diagram overview; the document
' manager; the file dialogs; and the status bar with its progress controls. Main loads the
' application settings first and only then constructs the form and hands control to the Windows
' Forms message loop, which runs until the window closes.
#Region " Imports "

Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinTree

Imports SQLDiagrams.Scripting
Imports C1.Win.C1Command

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Each WithEvents field can be wired to event handlers through Handles clauses, and assigning
    ''' a new object to the field moves those handlers to it. Friend scope lets other code in the
    ''' same assembly reach these controls directly.
    ''' </summary>
    Friend WithEvents mnuEdit_Redo As C1.Win.C1Command.C1Command
    Friend WithEvents mnuEdit_Copy As C1.Win.C1Command.C1Command
    ''' <summary>
    ''' In the C1Command model a command is defined once and placed into menus and toolbars through
    ''' link objects, so one command can appear in several places, each through its own link.
    ''' </summary>
    Friend WithEvents C1CommandLink21 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink22 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuEdit_Undo As C1.Win.C1Command.C1Command
    Friend WithEvents mnuFile_Exit As C1.Win.C1Command.C1Command
    Friend WithEvents mnuFile_ItemProperties As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink20 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuFile_AddItem As C1.Win.C1Command.C1Command
    Friend WithEvents mnuFile_SaveAll As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink19 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuFile_SaveProjectAs As C1.Win.C1Command.C1Command
    Friend WithEvents mnuEdit_Paste As C1.Win.C1Command.C1Command
    Friend WithEvents mnuFile_SaveProject As C1.Win.C1Command.C1Command
    Friend WithEvents mnuHelp_Help As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink23 As C1.Win.C1Command.C1CommandLink
    ''' <summary>
    ''' This separator is declared as a C1Command rather than as a link, so it is a command in its
    ''' own right and is placed in a menu through a link like any other command.
    ''' </summary>
    Friend WithEvents Separator1 As C1.Win.C1Command.C1Command
    Friend WithEvents mnuHelp_BuyNow As C1.Win.C1Command.C1Command
    Friend WithEvents mnuFile_CloseProject As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink18 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuFile_OpenProject As C1.Win.C1Command.C1Command
    Friend WithEvents mnuFile_NewProject As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink24 As C1.Win.C1Command.C1CommandLink
    ''' <summary>
    ''' C1CommandMenu objects are submenus whose items are the command links that point at the mnu
    ''' commands above.
    ''' </summary>
    Friend WithEvents mnuHelp As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink17 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuHelp_About As C1.Win.C1Command.C1Command
    Friend WithEvents mnuWindow As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1ContextMenu_TreeView As C1.Win.C1Command.C1ContextMenu
    Friend WithEvents C1CommandLink25 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuFile As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink16 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1ToolBar_Main As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1MainMenu As C1.Win.C1Command.C1MainMenu
    Friend WithEvents StatusBarPanel_Progress As System.Windows.Forms.StatusBarPanel
    Friend WithEvents mnuFile_SaveItem As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink26 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink15 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents C1ToolBar1 As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandLink14 As C1.Win.C1Command.C1CommandLink
    ''' <summary>
    ''' The tree is an Infragistics UltraTree rather than the standard TreeView control, despite the
    ''' field's name. Its node and event model is the one from the UltraWinTree namespace imported
    ''' above.
    ''' </summary>
    Friend WithEvents TreeView As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents Panel_TreeView As System.Windows.Forms.Panel
    Friend WithEvents C1CommandLink12 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandMenu As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink38 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents TreeViewImageList As System.Windows.Forms.ImageList
    Friend WithEvents C1CommandLink8 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandDock As C1.Win.C1Command.C1CommandDock
    Friend WithEvents C1CommandLink7 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink5 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink3 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink6 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink1 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink39 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink27 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink13 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink40 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink4 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink2 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink42 As C1.Win.C1Command.C1CommandLink
    ''' <summary>
    ''' The command holder owns the form's commands; menus, toolbars and context menus refer to
    ''' those commands through their links instead of each holding its own copy.
    ''' </summary>
    Friend WithEvents C1CommandHolder As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents C1CommandLink10 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuEdit As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink28 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink9 As C1.Win.C1Command.C1CommandLink
    ''' <summary>
    ''' A C1CommandMdiList is the menu element that lists the open MDI child windows, so the list
    ''' changes as windows open and close.
    ''' </summary>
    Friend WithEvents C1CommandMdiList1 As C1.Win.C1Command.C1CommandMdiList
    Friend WithEvents C1CommandLink11 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents C1CommandLink29 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_Add As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents mnuDiagram_Add_Relationships As C1.Win.C1Command.C1Command
    Friend WithEvents StatusBarPanel_First As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBar As System.Windows.Forms.StatusBar
    ''' <summary>
    ''' The progress bar is declared as its own control, separate from the StatusBarPanel named for
    ''' progress.
    ''' </summary>
    Friend WithEvents ProgressStatusBar As System.Windows.Forms.ProgressBar
    Friend WithEvents cmlToolbar_File_Print As C1.Win.C1Command.C1CommandLink
    Friend WithEvents cmlContext_View_Refresh As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink30 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuFile_AddServersGroup As C1.Win.C1Command.C1Command
    ''' <summary>
    ''' The Ax prefix marks a Windows Forms wrapper around an ActiveX control. ActiveX controls need
    ''' a single-threaded apartment, which is one reason Main carries the STAThread attribute.
    ''' </summary>
    Friend WithEvents CodeMax_CodePreview As AxCodeMax.AxCodeMax
    Friend WithEvents DockControl_CodePreview As DockingSuite.DockControl
    Friend WithEvents C1CommandLink41 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents DockPanel_CodePreview As DockingSuite.DockPanel
    Friend WithEvents cmlContext_Diagram_Add_Relationships As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuFile_PrintPreview As C1.Win.C1Command.C1Command
    Friend WithEvents mnuFile_Print As C1.Win.C1Command.C1Command
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can touch controls
    ''' without marshalling.
    ''' </summary>
    Friend WithEvents Timer_Overview As System.Windows.Forms.Timer
    Friend WithEvents DockPanel_DiagramOverview As DockingSuite.DockPanel
    Friend WithEvents Overview As Aldeno.ERM.Overview
    Friend WithEvents mnuView_Open As C1.Win.C1Command.C1Command
    Friend WithEvents DockControl_DiagramOverview As DockingSuite.DockControl
    Friend WithEvents DocumentManager As DocumentManager.DocumentManager
    Friend WithEvents DockControl_ProjectExplorer As DockingSuite.DockControl
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' STAThread puts the UI thread in a single-threaded COM apartment, which the ActiveX editor
    ''' and the common file dialogs need in order to work.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        ' Settings are loaded before the form exists, so they are already in place while New
        ' frmMain builds and sets up its controls. The call is made from a Shared method, so the
        ' routine must be reachable without a form instance.
        ApplicationSettings_Load()
        ' Application.Run shows the form and blocks in the message loop until it closes. Main then
        ' returns and the process ends.
        Application.Run(New frmMain)
    End Sub
    Friend WithEvents DockPanel_ProjectExplorer As DockingSuite.DockPanel
    Friend WithEvents C1CommandLink37 As C1.Win.C1Command.C1CommandLink
    ''' <summary>
    ''' There is one dock host for each edge of the form, and the docking panels such as the project
    ''' explorer, code preview and diagram overview attach to these hosts.
    ''' </summary>
    Friend WithEvents DockHost_Left As DockingSuite.DockHost
    Friend WithEvents DockHost_Top As DockingSuite.DockHost
    Friend WithEvents mnuEdit_Cut As C1.Win.C1Command.C1Command
    Friend WithEvents DockHost_Bottom As DockingSuite.DockHost
    Friend WithEvents C1CommandLink31 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents DockHost_Right As DockingSuite.DockHost
    Friend WithEvents C1CommandLink44 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink36 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_OpenRelationshipsDiagram As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink45 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink43 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink35 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink32 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink52 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1ToolBar_Diagram As C1.Win.C1Command.C1ToolBar
    Friend WithEvents C1CommandLink34 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_Refresh As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink53 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink48 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink33 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink47 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuEdit_Delete As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink46 As C1.Win.C1Command.C1CommandLink

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region

#Region " Declarations "

    ''' <summary>
    ''' Like any Boolean field in Visual Basic, this starts as False until the form's code assigns
    ''' it.
    ''' </summary>
    Private m_bDocDiagramRelationships As Boolean

#End Region

End Class
