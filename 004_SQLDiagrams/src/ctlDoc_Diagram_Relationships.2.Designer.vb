Option Explicit On
Option Strict On

Partial Class ctlDoc_Diagram_Relationships
    Inherits System.Windows.Forms.UserControl
    Implements SQLDiagrams_Class_Library.GUI.IDocument

    Friend WithEvents mnuDiagram_ShowHideShapes_ShowAll As C1.Win.C1Command.C1Command
    Friend WithEvents cmlContext_Diagram_AddRelatedShapes As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink36 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_ShowHideShapes_HideAll As C1.Win.C1Command.C1Command
    Friend WithEvents ctlContext_Diagram_ShowHideRelationships As C1.Win.C1Command.C1CommandLink
    Friend WithEvents ctlContext_Diagram_ShowHideShapes As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_SaveAsSVG As C1.Win.C1Command.C1Command
    Friend WithEvents mnuDiagram_SaveDebug As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink37 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents C1CommandLink9 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_LoadDebug As C1.Win.C1Command.C1Command
    Friend WithEvents mnuDiagram_ZoomToCombo As C1.Win.C1Command.C1CommandControl
    Public Event DiagramOverviewToggled As DiagramOverviewToggledEventHandler
    Public Event CodePreviewToggled As CodePreviewToggledEventHandler
    Public Event CodePreviewChanged As CodePreviewChangedEventHandler


    Friend WithEvents mnuDiagram_ShowRelationshipLabels As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink13 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuDiagram_AddRelatedShapes As C1.Win.C1Command.C1Command
    Friend WithEvents C1CommandLink2 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents mnuEdit As C1.Win.C1Command.C1CommandMenu
    Friend WithEvents C1CommandLink4 As C1.Win.C1Command.C1CommandLink
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents mnuDiagram As C1.Win.C1Command.C1CommandMenu
    Private Shared m_bIsMerged As Boolean = False
    Friend WithEvents C1MainMenu1 As C1.Win.C1Command.C1MainMenu
    Friend WithEvents mnuEdit_DeleteFromDiagram As C1.Win.C1Command.C1Command
    Friend WithEvents PrintDialog As System.Windows.Forms.PrintDialog
    Friend WithEvents C1CommandLink10 As C1.Win.C1Command.C1CommandLink

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            C1ContextMenu_Diagram.Dispose()
            C1CommandHolder.Dispose()
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
