' Declares one part of a Windows Forms user control that implements IDocument. It exposes the
' interface's ProgressChanged event and declares command-menu items for arranging, overview and
' zooming. It also keeps private state: a diagram object, three tree-node references, and server
' and database names.
Imports SQLDiagrams_Class_Library.Components
Imports SQLDiagrams_Class_Library.Diagrams
Imports SQLDiagrams_Class_Library.Diagrams.ERM
Imports SQLDiagrams_Class_Library.Forms
Imports SQLDiagrams_Class_Library.GUI
Imports SQLDiagrams_Class_Library.SQLObjects

Partial Public Class ctlDoc_Diagram_Relationships
    Inherits System.Windows.Forms.UserControl
    Implements IDocument

    ''' <summary>
    ''' Because the event is bound with Implements, handlers added through IDocument and through the
    ''' control attach to the same event.
    ''' </summary>
    Public Event ProgressChanged As IDocument.ProgressChangedEventHandler Implements IDocument.ProgressChanged


#Region "Initialisation routines"
    'Required by the Windows Form Designer

    Friend WithEvents C1CommandLink11 As C1.Win.C1Command.C1CommandLink
    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these commands, and assigning a new instance moves
    ''' those handlers to it.
    ''' </summary>
    Friend WithEvents mnuDiagram_Arrange As C1.Win.C1Command.C1Command
    Friend WithEvents cmlContext_Diagram_DiagramOverview As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_DiagramOverview As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink18 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents cmlContext_View_ZoomDiagram As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram_Minus20Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink17 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram_Plus20Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink16 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram_200Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink15 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram_150Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink14 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram_100Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink12 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuView_ZoomDiagram_50Percent As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink8 As C1.Win.C1Command.C1CommandLink
    ''' <summary>
    ''' This is a C1CommandMenu rather than a C1Command, so it can hold links to the zoom-level
    ''' commands declared above.
    ''' </summary>
    Friend WithEvents mnuView_ZoomDiagram As C1.Win.C1Command.C1CommandMenu

    Private m_objDiagram As SQLDiagrams_Class_Library.Diagrams.DiagramObject
    ''' <summary>
    ''' These three fields are UltraTreeNode references, and each is Nothing until assigned.
    ''' </summary>
    Private m_objRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode
    Private m_objServerGroupNode As Infragistics.Win.UltraWinTree.UltraTreeNode
    Private m_objOpeningNode As Infragistics.Win.UltraWinTree.UltraTreeNode
    ''' <summary>
    ''' This field and the next are Nothing until set, so code that reads them must allow for that.
    ''' </summary>
    Private m_szServerName As String
    Private m_szDatabaseName As String
#End Region

End Class
