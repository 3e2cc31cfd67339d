#Region "Imports"

' Base system imports
Imports System
Imports System.Windows.Forms
imports Microsoft.VisualBasic
imports System.Collections.CollectionBase
imports System.Drawing.Printing
imports System.IO.File
imports System.IO.Directory

Imports SQLDiagrams_Class_Library.GUI

imports SQLDiagrams_Class_Library.Diagrams
imports SQLDiagrams_Class_Library.Diagrams.ERM
Imports SQLDiagrams_Class_Library.General

#End Region

Partial Public Class ctlDoc_Diagram_Relationships
    Inherits UserControl
    Implements IDocument

#Region "Events"

    ''' <summary>
    ''' Signature for code-preview notifications; ERMDiagram_ShapeSelectedChanged raises it with the
    ''' SQL script that a newly selected shape's provider returns.
    ''' </summary>
    Public Delegate Sub CodePreviewChangedEventHandler(ByVal szCode As String)
    ''' <summary>
    ''' Signature for notifying listeners that the code preview pane should be shown or hidden, with
    ''' the new visibility in bVisible.
    ''' </summary>
    Public Delegate Sub CodePreviewToggledEventHandler(ByVal bVisible As Boolean)
    ''' <summary>
    ''' Signature for notifying listeners that an overview of the given model should be shown or
    ''' hidden.
    ''' </summary>
    Public Delegate Sub DiagramOverviewToggledEventHandler(ByVal objDiagram As Aldeno.ERM.Model, ByVal bVisible As Boolean)

#End Region

#Region "Controls"

#End Region

#Region "Menu Controls"

#Region "Edit Menu"

    ''' <summary>
    ''' Marks every shape in the diagram as selected by casting each dictionary value to
    ''' RelationshipsShape; an entry that is not a RelationshipsShape throws, stopping the loop with
    ''' earlier shapes already selected.
    ''' </summary>
    Private Sub mnuEdit_SelectAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuEdit_SelectAll.Click

        Try

            Dim objEntry As DictionaryEntry

            ' Shapes is enumerated as DictionaryEntry pairs, and the shape object itself is in
            ' Value rather than Key.
            For Each objEntry In ERMDiagram.Shapes

                CType(objEntry.Value, RelationshipsShape).Selected = True

            Next

        Catch objException As Exception
            ' Only the control name and method name are reported; the caught exception's message
            ' and stack are not passed on.
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuEdit_SelectAll_Click", "", "")
        End Try

    End Sub

#End Region

#Region "Draw Menu"

    ''' <summary>
    ''' Sender is the shape whose selection changed; this runs only when the code preview menu item
    ''' is checked, and only a selection (never a deselection) pushes a new script, so the preview
    ''' keeps the last script after a shape is deselected.
    ''' </summary>
    Private Sub ERMDiagram_ShapeSelectedChanged(ByVal sender As Object) Handles ERMDiagram.ShapeSelectedChanged

        Try

            Dim objIRelationshipsDiagramProvider As IRelationshipsDiagramProvider

            ' When the preview is unchecked nothing is computed, which avoids building SQL scripts
            ' that no one will see.
            If mnuDiagram_CodePreview.Checked = True Then

                Cursor = Cursors.WaitCursor

                ' A sender that is not a RelationshipsShape makes CType throw, landing in the
                ' Catch; a Nothing sender passes through as Nothing and is skipped below.
                Dim RelationshipsShape As RelationshipsShape = CType(sender, RelationshipsShape)

                If IsNothing(RelationshipsShape) = False Then
                    If RelationshipsShape.Selected Then
                        ' The shape's Tag is expected to hold the object that can produce its SQL;
                        ' a shape with no Tag is skipped silently, while a Tag of another type
                        ' throws on the cast.
                        objIRelationshipsDiagramProvider = CType(RelationshipsShape.Tag, IRelationshipsDiagramProvider)
                        If IsNothing(objIRelationshipsDiagramProvider) = False Then
                            RaiseEvent CodePreviewChanged(objIRelationshipsDiagramProvider.GetSQLScript)
                        End If
                    End If
                End If

            End If

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "ERMDiagram_ShapeSelectedChanged", "", "")
        Finally
            ' Runs on every path, including when preview is unchecked and the cursor was never
            ' changed, so the wait cursor cannot be left behind by an exception.
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Calls AddRelatedShapes once for every shape currently on the diagram, passing Nothing and
    ''' the flags False and True, then clears the opening node's right-hand images and marks the
    ''' diagram as not being an archive.
    ''' </summary>
    Private Sub mnuDiagram_Refresh_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_Refresh.Click

        Try

            Dim objEntry As DictionaryEntry

            Cursor = Cursors.WaitCursor

            For Each objEntry In ERMDiagram.Shapes

                Dim RelationshipsShape As RelationshipsShape = CType(objEntry.Value, RelationshipsShape)

                If IsNothing(RelationshipsShape) = False Then

                    AddRelatedShapes(RelationshipsShape, Nothing, False, True)

                End If

            Next

            ' Cleared only after every shape has been processed; an exception in the loop skips
            ' this and the IsArchive reset below.
            OpeningNode.RightImages.Clear()

            ' Reached only when the whole refresh loop succeeds, so a failed refresh leaves
            ' IsArchive unchanged.
            ERMDiagram.IsArchive = False

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_Refresh_Click", "", "")
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Despite the name, this only pushes shapes with a negative X or Y back toward the origin by
    ''' moving them by the absolute value of that coordinate; for example X = -30, Y = 15 gives
    ''' Move(30, 0) and leaves Y alone.
    ''' </summary>
    Private Sub CheckOverlappingShapes()

        Try

            Dim objEntry As DictionaryEntry
            Dim RelationshipsShape As RelationshipsShape

            Cursor = Cursors.WaitCursor

            For Each objEntry In ERMDiagram.Shapes

                RelationshipsShape = CType(objEntry.Value, RelationshipsShape)

                If IsNothing(RelationshipsShape) = False Then

                    With RelationshipsShape

                        ' X and Y are handled as two separate moves, so a shape at X = -10, Y =
                        ' -20 receives Move(10, 0) and then Move(0, 20).
                        If .X < 0 Then
                            RelationshipsShape.Move(Math.Abs(.X), 0)
                        End If

                        ' .Y is read after the X move, from the same shape held by the With block.
                        If .Y < 0 Then
                            RelationshipsShape.Move(0, Math.Abs(.Y))
                        End If

                    End With

                End If

            Next


        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "CheckOverlappingShapes", "", "")
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' The item's current Checked state is passed as the desired visibility, so the check mark, not
    ''' a toggle of the shapes, decides whether table shapes show.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_Tables_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_Tables.Click

        Try

            ShowHideShapes(RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.TABLE, mnuDiagram_ShowHideShapes_Tables.Checked)

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideShapes_Tables_Click", "", "")
        End Try

    End Sub

    Private Sub mnuDiagram_ShowHideShapes_Views_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_Views.Click

        Try

            ' Same pattern for view shapes: the menu item's Checked value becomes the Visible
            ' value of every view shape and its lines.
            ShowHideShapes(RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.VIEW, mnuDiagram_ShowHideShapes_Views.Checked)

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideShapes_Views_Click", "", "")
        End Try

    End Sub

    Private Sub mnuDiagram_ShowHideShapes_SPs_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_SPs.Click

        Try

            ' Same pattern for user stored procedure shapes, driven by the menu item's Checked
            ' value.
            ShowHideShapes(RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_STOREDPROCEDURE, mnuDiagram_ShowHideShapes_SPs.Checked)

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideShapes_SPs_Click", "", "")
        End Try

    End Sub

    Private Sub mnuDiagram_ShowHideShapes_Functions_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_Functions.Click

        Try

            ' Same pattern for user function shapes, driven by the menu item's Checked value.
            ShowHideShapes(RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_FUNCTION, mnuDiagram_ShowHideShapes_Functions.Checked)

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideShapes_Functions_Click", "", "")
        End Try

    End Sub

    Private Sub mnuDiagram_ShowHideShapes_Triggers_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_Triggers.Click

        Try

            ' Same pattern for trigger shapes, driven by the menu item's Checked value.
            ShowHideShapes(RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.TRIGGER, mnuDiagram_ShowHideShapes_Triggers.Checked)

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideShapes_Triggers_Click", "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Relationship items call ShowHideLines instead, which changes only lines of the matching
    ''' relationship type and leaves every shape as it is.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_Constraints_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_Constraints.Click

        Try

            ShowHideLines(RelationshipsLine.RELATIONSHIP_TYPE.CONSTRAINT, mnuDiagram_ShowHideRelationships_Constraints.Checked)

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideRelationships_Constraints_Click", "", "")
        End Try

    End Sub

    Private Sub mnuDiagram_ShowHideRelationships_Depends_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_Depends.Click

        Try

            ShowHideLines(RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS, mnuDiagram_ShowHideRelationships_Depends.Checked)

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideRelationships_Depends_Click", "", "")
        End Try

    End Sub

    Private Sub mnuDiagram_ShowHideRelationships_Executes_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_Executes.Click

        Try

            ShowHideLines(RelationshipsLine.RELATIONSHIP_TYPE.EXECUTES, mnuDiagram_ShowHideRelationships_Executes.Checked)

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideRelationships_Executes_Click", "", "")
        End Try

    End Sub

    Private Sub mnuDiagram_ShowHideRelationships_Fires_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_Fires.Click

        Try

            ShowHideLines(RelationshipsLine.RELATIONSHIP_TYPE.FIRES, mnuDiagram_ShowHideRelationships_Fires.Checked)

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideRelationships_Fires_Click", "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Uses PerformClick rather than calling ShowHideShapes directly, so each item's own Click
    ''' handler runs with that item's Checked state; items already checked are skipped, and each
    ''' click triggers its own full pass and redraw.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_ShowAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_ShowAll.Click

        Try

            If mnuDiagram_ShowHideShapes_Tables.Checked = False Then
                mnuDiagram_ShowHideShapes_Tables.PerformClick()
            End If

            If mnuDiagram_ShowHideShapes_Views.Checked = False Then
                mnuDiagram_ShowHideShapes_Views.PerformClick()
            End If

            If mnuDiagram_ShowHideShapes_SPs.Checked = False Then
                mnuDiagram_ShowHideShapes_SPs.PerformClick()
            End If

            If mnuDiagram_ShowHideShapes_Functions.Checked = False Then
                mnuDiagram_ShowHideShapes_Functions.PerformClick()
            End If

            If mnuDiagram_ShowHideShapes_Triggers.Checked = False Then
                mnuDiagram_ShowHideShapes_Triggers.PerformClick()
            End If

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideShapes_ShowAll_Click", "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Mirror of show-all: only items that are currently checked are clicked, so up to five
    ''' ShowHideShapes passes run, each with its own suspend, resume and refresh.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_HideAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_HideAll.Click

        Try

            If mnuDiagram_ShowHideShapes_Tables.Checked = True Then
                mnuDiagram_ShowHideShapes_Tables.PerformClick()
            End If

            If mnuDiagram_ShowHideShapes_Views.Checked = True Then
                mnuDiagram_ShowHideShapes_Views.PerformClick()
            End If

            If mnuDiagram_ShowHideShapes_SPs.Checked = True Then
                mnuDiagram_ShowHideShapes_SPs.PerformClick()
            End If

            If mnuDiagram_ShowHideShapes_Functions.Checked = True Then
                mnuDiagram_ShowHideShapes_Functions.PerformClick()
            End If

            If mnuDiagram_ShowHideShapes_Triggers.Checked = True Then
                mnuDiagram_ShowHideShapes_Triggers.PerformClick()
            End If

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideShapes_HideAll_Click", "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Same PerformClick approach for the four relationship types, touching only items whose
    ''' Checked is False.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_ShowAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_ShowAll.Click

        Try

            If mnuDiagram_ShowHideRelationships_Constraints.Checked = False Then
                mnuDiagram_ShowHideRelationships_Constraints.PerformClick()
            End If

            If mnuDiagram_ShowHideRelationships_Depends.Checked = False Then
                mnuDiagram_ShowHideRelationships_Depends.PerformClick()
            End If

            If mnuDiagram_ShowHideRelationships_Executes.Checked = False Then
                mnuDiagram_ShowHideRelationships_Executes.PerformClick()
            End If

            If mnuDiagram_ShowHideRelationships_Fires.Checked = False Then
                mnuDiagram_ShowHideRelationships_Fires.PerformClick()
            End If

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideRelationships_ShowAll_Click", "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Clicks only the relationship items that are currently checked, each running its own
    ''' ShowHideLines pass.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_HideAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_HideAll.Click

        Try

            If mnuDiagram_ShowHideRelationships_Constraints.Checked = True Then
                mnuDiagram_ShowHideRelationships_Constraints.PerformClick()
            End If

            If mnuDiagram_ShowHideRelationships_Depends.Checked = True Then
                mnuDiagram_ShowHideRelationships_Depends.PerformClick()
            End If

            If mnuDiagram_ShowHideRelationships_Executes.Checked = True Then
                mnuDiagram_ShowHideRelationships_Executes.PerformClick()
            End If

            If mnuDiagram_ShowHideRelationships_Fires.Checked = True Then
                mnuDiagram_ShowHideRelationships_Fires.PerformClick()
            End If

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_ShowHideRelationships_HideAll_Click", "", "")
        End Try

    End Sub

    ''' <summary>
    ''' For every shape of the given type, sets its Visible and also the Visible of every line
    ''' attached to it, whatever that line's relationship type; hiding tables therefore hides their
    ''' constraint lines, and showing tables again re-shows those lines even if constraints were
    ''' hidden through ShowHideLines.
    ''' </summary>
    Private Sub ShowHideShapes(ByVal enmShapeType As RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE, ByVal bVisible As Boolean)

        Try

            Dim objEntry As DictionaryEntry
            Dim objLineEntry As DictionaryEntry

            Dim objRelationshipsLine As RelationshipsLine
            Dim objRelationshipsShape As RelationshipsShape

            Cursor = Cursors.WaitCursor

            ' Model updates are suspended for the bulk change; the Finally block always resumes
            ' and refreshes, so the diagram redraws once and is never left suspended after an
            ' exception.
            ERMDiagram.SuspendModel()

            For Each objEntry In ERMDiagram.Shapes

                objRelationshipsShape = CType(objEntry.Value, RelationshipsShape)

                If IsNothing(objRelationshipsShape) = False Then

                    With objRelationshipsShape

                        If .RelationshipShapeType = enmShapeType Then

                            .Visible = bVisible

                            ' LinesFromShape also yields DictionaryEntry pairs, with the line
                            ' object in Value.
                            For Each objLineEntry In ERMDiagram.LinesFromShape(objRelationshipsShape)

                                objRelationshipsLine = CType(objLineEntry.Value, RelationshipsLine)

                                If IsNothing(objRelationshipsLine) = False Then

                                    objRelationshipsLine.Visible = bVisible

                                End If

                            Next

                        End If

                    End With

                End If

            Next

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "ShowHideShapes", "", "")
        Finally

            ' Resume comes before Refresh so the repaint reflects every visibility change made in
            ' the loop.
            ERMDiagram.ResumeModel()
            ERMDiagram.Refresh()

            Cursor = Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' Changes Visible only on lines whose RelationshipType matches; the shapes at either end are
    ''' not touched, unlike ShowHideShapes, which also changes lines.
    ''' </summary>
    Private Sub ShowHideLines(ByVal enmLineType As RelationshipsLine.RELATIONSHIP_TYPE, ByVal bVisible As Boolean)

        Try

            Dim objEntry As DictionaryEntry
            Dim objRelationshipsLine As RelationshipsLine

            Cursor = Cursors.WaitCursor

            ' Paired with ResumeModel and Refresh in the Finally block so the loop's changes are
            ' applied and drawn together.
            ERMDiagram.SuspendModel()

            For Each objEntry In ERMDiagram.Lines

                objRelationshipsLine = CType(objEntry.Value, RelationshipsLine)

                If IsNothing(objRelationshipsLine) = False Then

                    With objRelationshipsLine

                        If .RelationshipType = enmLineType Then
                            .Visible = bVisible
                        End If

                    End With

                End If

            Next

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "ShowHideLines", "", "")
        Finally

            ERMDiagram.ResumeModel()
            ERMDiagram.Refresh()

            Cursor = Cursors.Default

        End Try

    End Sub

#End Region

#Region "Add Menu"

#Region "Add Shapes"

    ''' <summary>
    ''' Answers the command framework's state query, so enablement follows the current selection
    ''' without any explicit update; if the check throws, e.Enabled keeps whatever value it arrived
    ''' with.
    ''' </summary>
    Friend Sub mnuDiagram_AddAllRelatedShapes_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_AddAllRelatedShapes.CommandStateQuery

        Try

            'At least 1 shape must be clicked to enable the commands
            If ERMDiagram.SelectedShapes.Count > 0 Then
                e.Enabled = True
            Else
                e.Enabled = False
            End If

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_AddAllRelatedShapes_CommandStateQuery", "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Same enablement rule as the add-all command, based only on how many shapes are selected and
    ''' not on what kind they are.
    ''' </summary>
    Friend Sub mnuDiagram_AddRelatedShapes_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_AddRelatedShapes.CommandStateQuery

        Try

            'At least 1 shape must be clicked to enable the commands
            If ERMDiagram.SelectedShapes.Count > 0 Then

                e.Enabled = True

            Else

                e.Enabled = False

            End If

        Catch objException As Exception
            ErrorHandlerHelper.RaiseError(MyBase.Name, "mnuDiagram_AddRelatedShapes_CommandStateQuery", "", "")
        End Try

    End Sub

#End Region

#End Region

#End Region

    ''' <summary>
    ''' Writes the current diagram model with SaveModel to a fixed absolute path, with no prompt or
    ''' check that the folder exists.
    ''' </summary>
    Private Sub DebugSave()

        ERMDiagram.SaveModel("D:\Dev\Debug.xml")

    End Sub

    ''' <summary>
    ''' Builds an SVG document containing this diagram and hands it to View; nothing is saved to a
    ''' file within this method.
    ''' </summary>
    Private Sub SaveAsSVG()

        Dim objDocument As New Aldeno.ERM.SVG.Document

        objDocument.AddModel(ERMDiagram)
        objDocument.View()

    End Sub

End Class
