' Keeps MDI child forms and DocumentManager documents in step, matching them by reference between
' a document's Control and a child's DiagramControl. When a document gains focus, its child form
' is activated and that child's toolbar links are merged into the diagram toolbar. When a child is
' activated, its document is made the focused one. When a child closes, its document is removed,
' its relationship-diagram events are detached, the overview is switched off if it showed that
' diagram, the toolbar is hidden once no tab strips remain, and the control is disposed.
#Region "Imports"

Imports Aldeno.Diagramming.Forms
Imports Microsoft.Win32
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ComponentModel

Imports Aldeno.ERM4
Imports Aldeno.Diagramming
Imports Aldeno.Diagramming.Drawing2D
Imports Aldeno.Diagramming.Printing
Imports Aldeno.Diagramming.Serialization
Imports Aldeno.Diagramming.Views
Imports Aldeno.Diagramming.Actions
Imports Aldeno.Diagramming.Menus
Imports Aldeno.Diagramming.Elements
Imports Aldeno.Diagramming.ComponentModel

Imports SQLDiagrams_Class_Library
Imports SQLDiagrams_Class_Library.DataUtilities
Imports SQLDiagrams_Class_Library.XmlUtilities

Imports System.Resources
#End Region

Partial Public Class frmMain
#Region "header"
    'Form
    Inherits System.Windows.Forms.Form

#End Region

#Region "Event Handlers"
    '****************************************************
    'Procedure: DocumentManager_FocusedDocumentChanged()
    'Purpose: Catches the focused document changed event
    '****************************************************
    Private Sub DocumentManager_FocusedDocumentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DocumentManager.FocusedDocumentChanged

        ' Declared outside the Try so the Finally block can clear it.
        Dim frmBaseform As frmMDIBaseForm

        Try
            If Not IsNothing(DocumentManager.FocusedDocument) Then

                'Find the MDIBaseForm associated with the control in the focused document
                For Each frmBaseform In Me.MdiChildren
                    ' Reference identity, not equality, decides which child owns the focused
                    ' document.
                    If DocumentManager.FocusedDocument.Control Is frmBaseform.DiagramControl Then
                        ' Activating the child raises this form's MdiChildActivate, which runs
                        ' frmMain_MdiChildActivate for the same child.
                        frmBaseform.Activate()
                        ' Unmerging before merging means repeated focus changes to the same child
                        ' do not stack its toolbar links.
                        C1CommandHolder.UnmergeCommandLinks(Me.C1ToolBar_Diagram.CommandLinks, Me.C1ToolBar_Diagram.CommandLinks, frmBaseform.ToolbarCommandLinks)
                        C1CommandHolder.MergeCommandLinks(Me.C1ToolBar_Diagram.CommandLinks, Me.C1ToolBar_Diagram.CommandLinks, frmBaseform.ToolbarCommandLinks)
                        Exit For
                    End If
                Next
            End If

        Catch Exc As Exception
            ' The exception is swallowed and reported only by form and procedure name, with no
            ' exception details passed on.
            ErrorHandlerHelper.RaiseError(Me.Name, "DocumentManager_FocusedDocumentChanged", "", "")

        Finally
            frmBaseform = Nothing
        End Try
    End Sub

    '****************************************************
    'Procedure: frmMain_MdiChildActivate()
    'Purpose: focus the document that belongs to the active child form
    '****************************************************
    Private Sub frmMain_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate

        Dim doc As DocumentManager.Document
        Dim frmDiagramChildForm As frmMDIBaseForm
        Dim ctlDocMgrTabStrip As DocumentManager.MdiTabStrip

        Try
            If Not IsNothing(Me.ActiveMdiChild()) Then
                ' A child that is not a frmMDIBaseForm makes DirectCast throw, which the Catch
                ' below reports.
                frmDiagramChildForm = DirectCast(Me.ActiveMdiChild(), frmMDIBaseForm)

                'Find corresponding doc to ActiveMdiChild and set it to be DocumentManager.FocusedDocument
                For Each ctlDocMgrTabStrip In Me.DocumentManager.TabStrips
                    For Each doc In ctlDocMgrTabStrip.Documents
                        If doc.Control Is frmDiagramChildForm.DiagramControl Then
                            DocumentManager.FocusedDocument = doc
                            ' Exit Sub leaves both loops at once once the match is found, and the
                            ' Finally block still runs.
                            Exit Sub
                        End If
                    Next
                Next
            End If

        Catch Exc As Exception
            ErrorHandlerHelper.RaiseError(Me.Name, "frmMain_MdiChildActivate", "", "")

        Finally
            frmDiagramChildForm = Nothing
            doc = Nothing
            ctlDocMgrTabStrip = Nothing
        End Try
    End Sub

    '****************************************************
    'Procedure: frmMain_MdiChildClosing()
    '****************************************************
    Private Sub frmMain_MdiChildClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Dim doc As DocumentManager.Document
        Dim frmBaseform As frmMDIBaseForm
        Dim ctlDocMgrTabStrip As DocumentManager.MdiTabStrip

        Try
            ' Subscribed to a child's Closing event, so sender is the closing child form.
            frmBaseform = DirectCast(sender, frmMDIBaseForm)

            'Find the doc of the closing form and remove it from the DocumentManager
            For Each ctlDocMgrTabStrip In Me.DocumentManager.TabStrips
                For Each doc In ctlDocMgrTabStrip.Documents
                    If doc.Control Is frmBaseform.DiagramControl Then
                        ' The document is removed from the manager before its control is disposed
                        ' further down.
                        Me.DocumentManager.RemoveDocument(doc)

                        'Unhook relationship diagram
                        Try
                            ' The full type name string selects the case, so only relationship
                            ' diagram controls have their events detached and other control types
                            ' skip straight to the tab strip check.
                            Dim typeName As String = doc.Control.GetType.ToString
                            Select Case typeName
                                Case "SQLDiagrams.ctlDoc_Diagram_Relationships"
                                    Dim ctlDiagramRelationships As ctlDoc_Diagram_Relationships = CType(doc.Control, ctlDoc_Diagram_Relationships)
                                    RemoveHandler ctlDiagramRelationships.DiagramOverviewToggled, AddressOf DiagramOverviewToggled
                                    RemoveHandler ctlDiagramRelationships.CodePreviewToggled, AddressOf CodePreviewToggled
                                    RemoveHandler ctlDiagramRelationships.CodePreviewChanged, AddressOf CodePreviewChanged
                                    RemoveHandler ctlDiagramRelationships.ProgressChanged, AddressOf OnProgressChanged
                                    ' The overview stops once the diagram it shows is closed.
                                    If Overview.Model Is ctlDiagramRelationships.ERMDiagram Then DiagramOverviewToggled(Nothing, False)

                                    ' Detaches this handler from the closing form's Closing event.
                                    RemoveHandler frmBaseform.Closing, AddressOf Me.frmMain_MdiChildClosing

                            End Select

                            ' Once no tab strips remain, the diagram toolbar is hidden.
                            If Me.DocumentManager.TabStrips.Count = 0 Then
                                Me.C1ToolBar_Diagram.Visible = False
                            End If

                        Catch
                        End Try

                        ' Errors in the unhook block above are ignored, so disposal still happens;
                        ' Exit For leaves only the inner loop, and the outer loop goes on scanning
                        ' the remaining tab strips.
                        doc.Control.Dispose()
                        Exit For
                    End If
                Next
            Next

        Catch Exc As Exception
            ErrorHandlerHelper.RaiseError(Me.Name, "frmMain_MdiChildClosing", "", "")

        Finally
            frmBaseform = Nothing
            doc = Nothing
            ctlDocMgrTabStrip = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets TestValue directly, hands the object to B through SetAByVal, writes TestValue through
    ''' B's objA member, then writes it directly again.
    ''' </summary>
    Private Sub Test()
        Dim objA As A
        Dim objB As B
        objA = New A
        objA.TestValue = "Oryginal"
        objB = New B
        objB.SetAByVal(objA)
        objB.objA.TestValue = "Oryginal modified from B"
        objA.TestValue = "Oryginal modified from A"
    End Sub
#End Region

End Class
