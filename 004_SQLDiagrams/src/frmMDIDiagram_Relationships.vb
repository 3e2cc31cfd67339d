' Hosts a relationships diagram control in an MDI child form and hands this form's menu and
' toolbar commands on to the matching commands of that control. Click handlers call PerformClick
' on the control's command of the same name, so the control's own handler does the real work.
' State-query handlers take one of two routes: they copy the Checked flag of the control's command
' onto this form's command, or they pass the event arguments straight to the control's own
' state-query method. Most click handlers show the wait cursor while the relayed call runs.
' Exceptions are caught and reported through ErrorHandlerHelper.RaiseError with the form name and
' the handler name. Every relaying handler reaches the control through DiagramControl and casts it
' to ctlDoc_Diagram_Relationships, so whatever DiagramControl returns must be of that type.
Option Explicit On 

Imports System.ComponentModel
Imports C1.Win.C1Command

Imports SQLDiagrams.SQLDiagrams_General

''' <summary>
''' Derives from frmMDIBaseForm and overrides its ToolbarCommandLinks property. The menu commands
''' handled below belong to this form and mirror the commands of the same names that
''' ctlDoc_Diagram_Relationships exposes, so a new relayed command needs a matching command on the
''' control.
''' </summary>
Public Class frmMDIDiagram_Relationships
    Inherits SQLDiagrams_Class_Library.frmMDIBaseForm

    ''' <summary>
    ''' Receives the relationships diagram control that this form works against and keeps it in
    ''' m_objDiagramControl. The handlers below use DiagramControl, not this field, when they cast
    ''' and call into the control.
    ''' </summary>
    Public Sub New(ByVal objDiagramControl As ctlDoc_Diagram_Relationships)
        ' In Visual Basic, MyBase.New must be the first statement of a constructor.
        ' InitializeComponent comes next so the designer-created commands and toolbar exist before
        ' any handler can be raised.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Only the field assignment sits inside the Try. An exception thrown by
        ' InitializeComponent propagates to the caller instead of reaching RaiseError.
        Try
            m_objDiagramControl = objDiagramControl

        Catch

            ' Reports the failure under the routine name New with two empty extra arguments, the
            ' same call shape every handler in this form uses.
            ErrorHandlerHelper.RaiseError(Me.Name, "New", "", "")
        End Try
    End Sub


    ''' <summary>
    '''   Returns the Commandlinks of the Toolbar.
    ''' </summary>
    Public Overrides ReadOnly Property ToolbarCommandLinks() As C1.Win.C1Command.C1CommandLinks
        Get
            ' Returns the links of this form's own layout toolbar, not links taken from the hosted
            ' control, so callers of the base property get the commands that this form relays.
            Return C1ToolBar_Diagram_Layout.CommandLinks
        End Get
    End Property


    ''' <summary>
    ''' Adds a shape by firing the control's mnuDiagram_AddShape command, so the shape-adding logic
    ''' lives only in the control. The wait cursor stays up until that call returns.
    ''' </summary>
    Private Sub mnuDiagram_AddShape_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_AddShape.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            ' The cast and the relayed call are both inside the Try. An InvalidCastException, or
            ' anything the control's handler throws, ends up in the Catch below.
            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_AddShape.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_AddShape_Click", "", "")
        Finally

            ' Finally restores the default cursor whether the relayed call succeeded or threw, so
            ' a failure never leaves the form showing the wait cursor.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Relays Arrange in the same way. Any repositioning of shapes is done by the control's
    ''' handler, and this form keeps no layout state of its own.
    ''' </summary>
    Private Sub mnuDiagram_Arrange_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_Arrange.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            ' Fires the control's Arrange command. Arranging many shapes can take a while, which
            ' is what the wait cursor set just above covers.
            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_Arrange.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_Arrange_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Passes this form's own sender and event arguments to the control's state-query method. The
    ''' control then sets the state of this form's delete command directly through e, rather than
    ''' this form copying a flag.
    ''' </summary>
    Private Sub mnuEdit_DeleteFromDiagram_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.c1command.CommandStateQueryEventArgs) Handles mnuEdit_DeleteFromDiagram.CommandStateQuery
        Try
            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuEdit_DeleteFromDiagram_CommandStateQuery(sender, e)

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_DeleteFromDiagram_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Relays the request to add shapes related to the current selection. Working out which shapes
    ''' are related is left entirely to the control.
    ''' </summary>
    Private Sub mnuDiagram_AddRelatedShapes_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_AddRelatedShapes.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_AddRelatedShapes.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_AddRelatedShapes_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Relays the broader add-all-related request with the same wait-cursor and error pattern as
    ''' the single-level command above.
    ''' </summary>
    Private Sub mnuDiagram_AddAllRelatedShapes_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_AddAllRelatedShapes.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_AddAllRelatedShapes.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_AddAllRelatedShapes_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Toggles the diagram overview by clicking the control's command. The checked state shown in
    ''' this form's menu is refreshed separately by the state-query handler below.
    ''' </summary>
    Private Sub mnuDiagram_DiagramOverview_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_DiagramOverview.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_DiagramOverview.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_DiagramOverview_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' On each state query, copies the Checked flag of the control's overview command onto this
    ''' form's command. The menu therefore shows the same toggle state as the control without this
    ''' form storing a flag of its own.
    ''' </summary>
    Private Sub mnuDiagram_DiagramOverview_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_DiagramOverview.CommandStateQuery
        Try
            Me.mnuDiagram_DiagramOverview.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_DiagramOverview.Checked

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_DiagramOverview_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the code preview through the control's command. The matching state query below keeps
    ''' this form's check mark in step with it.
    ''' </summary>
    Private Sub mnuDiagram_CodePreview_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_CodePreview.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_CodePreview.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_CodePreview_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors the Checked flag of the control's code-preview command so the two commands cannot
    ''' show different states after a toggle.
    ''' </summary>
    Private Sub mnuDiagram_CodePreview_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_CodePreview.CommandStateQuery
        Try
            Me.mnuDiagram_CodePreview.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_CodePreview.Checked

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_CodePreview_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles relationship labels through the control's command, using the same wait-cursor
    ''' pattern as the other toggles.
    ''' </summary>
    Private Sub mnuDiagram_ShowRelationshipLabels_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowRelationshipLabels.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowRelationshipLabels.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowRelationshipLabels_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors the label toggle's Checked flag from the control. Its enabled state is left at
    ''' whatever this form's command already has.
    ''' </summary>
    Private Sub mnuDiagram_ShowRelationshipLabels_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_ShowRelationshipLabels.CommandStateQuery
        Try
            Me.mnuDiagram_ShowRelationshipLabels.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowRelationshipLabels.Checked

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowRelationshipLabels_CommandStateQuery", "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Deletion is relayed to the control. Whether the command is available at all is decided by
    ''' the control through the state-query handler further up, which forwards e.
    ''' </summary>
    Private Sub mnuEdit_DeleteFromDiagram_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuEdit_DeleteFromDiagram.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuEdit_DeleteFromDiagram.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_DeleteFromDiagram_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Relays Select All. The selection itself lives in the control, so this form never holds a
    ''' list of selected shapes.
    ''' </summary>
    Private Sub mnuEdit_SelectAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuEdit_SelectAll.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuEdit_SelectAll.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_SelectAll_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The four fixed zoom handlers and the two relative ones below differ only in which control
    ''' command they fire. Any zoom arithmetic is done by the control.
    ''' </summary>
    Private Sub mnuView_ZoomDiagram_50Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_50Percent.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuView_ZoomDiagram_50Percent.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_50Percent_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Relays the 100 percent zoom with the same wait-cursor and error-reporting pattern as the
    ''' other zoom levels.
    ''' </summary>
    Private Sub mnuView_ZoomDiagram_100Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_100Percent.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuView_ZoomDiagram_100Percent.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_100Percent_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Relays the 150 percent zoom to the control's command of the same name.
    ''' </summary>
    Private Sub mnuView_ZoomDiagram_150Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_150Percent.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuView_ZoomDiagram_150Percent.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_150Percent_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Relays the 200 percent zoom to the control's command of the same name.
    ''' </summary>
    Private Sub mnuView_ZoomDiagram_200Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_200Percent.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuView_ZoomDiagram_200Percent.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_200Percent_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The relative zoom-in step is applied by the control's command, so repeated clicks build on
    ''' whatever zoom the control currently has.
    ''' </summary>
    Private Sub mnuView_ZoomDiagram_Plus20Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_Plus20Percent.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuView_ZoomDiagram_Plus20Percent.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_Plus20Percent_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The relative zoom-out step is applied by the control's command in the same way, starting
    ''' from the control's current zoom.
    ''' </summary>
    Private Sub mnuView_ZoomDiagram_Minus20Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_Minus20Percent.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuView_ZoomDiagram_Minus20Percent.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_Minus20Percent_Click", "", "")
        Finally

            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub frmMDIDiagram_Relationships_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Dispose()
        Finalize()
    End Sub

    Private Sub mnuDiagram_SaveDebug_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_SaveDebug.Click
        With CType(DiagramControl, ctlDoc_Diagram_Relationships)
            .ERMDiagram.SaveModel("D:\Loo\Diagram.xml")
        End With
    End Sub

    ''' <summary>
    ''' Each shape category has its own state-query handler, and each one copies the Checked flag of
    ''' the matching control command so the form's menu reflects which categories are visible.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_Tables_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_ShowHideShapes_Tables.CommandStateQuery
        Try
            Me.mnuDiagram_ShowHideShapes_Tables.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_Tables.Checked

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_Tables_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the visibility flag for views from the control's command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_Views_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_ShowHideShapes_Views.CommandStateQuery
        Try
            Me.mnuDiagram_ShowHideShapes_Views.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_Views.Checked

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_Views_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the visibility flag for the SPs category from the control's command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_SPs_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_ShowHideShapes_SPs.CommandStateQuery
        Try
            Me.mnuDiagram_ShowHideShapes_SPs.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_SPs.Checked
        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_SPs_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the visibility flag for functions from the control's command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_Functions_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_ShowHideShapes_Functions.CommandStateQuery
        Try
            Me.mnuDiagram_ShowHideShapes_Functions.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_Functions.Checked
        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_Functions_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the visibility flag for triggers from the control's command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_Triggers_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_ShowHideShapes_Triggers.CommandStateQuery
        Try
            Me.mnuDiagram_ShowHideShapes_Triggers.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_Triggers.Checked
        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_Triggers_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The relationship-type state queries follow the same pattern as the shape ones, copying
    ''' Checked from the control for each relationship kind.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_Constraints_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_ShowHideRelationships_Constraints.CommandStateQuery
        Try
            Me.mnuDiagram_ShowHideRelationships_Constraints.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideRelationships_Constraints.Checked
        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideRelationships_Constraints_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the Checked flag of the control's Depends relationship command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_Depends_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_ShowHideRelationships_Depends.CommandStateQuery
        Try
            Me.mnuDiagram_ShowHideRelationships_Depends.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideRelationships_Depends.Checked
        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideRelationships_Depends_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the Checked flag of the control's Executes relationship command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_Executes_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_ShowHideRelationships_Executes.CommandStateQuery
        Try
            Me.mnuDiagram_ShowHideRelationships_Executes.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideRelationships_Executes.Checked
        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideRelationships_Executes_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the Checked flag of the control's Fires relationship command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_Fires_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_ShowHideRelationships_Fires.CommandStateQuery
        Try
            Me.mnuDiagram_ShowHideRelationships_Fires.Checked = CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideRelationships_Fires.Checked
        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideRelationships_Fires_CommandStateQuery", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The show/hide click handlers relay without setting the wait cursor and have no Finally
    ''' block, unlike the add, arrange and zoom handlers above. Errors are still caught and
    ''' reported.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_Constraints_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_Constraints.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideRelationships_Constraints.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideRelationships_Constraints_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the Depends relationships through the control. The check mark updates on the next
    ''' state query, not here.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_Depends_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_Depends.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideRelationships_Depends.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideRelationships_Depends_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the Executes relationships through the control's command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_Executes_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_Executes.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideRelationships_Executes.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideRelationships_Executes_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the Fires relationships through the control's command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_Fires_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_Fires.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideRelationships_Fires.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideRelationships_Fires_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Show All and Hide All have no state-query handlers here, so this form never sets their
    ''' Checked flags. The control's command decides what each relationship kind shows.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_ShowAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_ShowAll.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideRelationships_ShowAll.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideRelationships_ShowAll_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Relays Hide All for relationships. The individual relationship check marks pick up the
    ''' result through their own state queries.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideRelationships_HideAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideRelationships_HideAll.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideRelationships_HideAll.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideRelationships_HideAll_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The shape show/hide clicks mirror the relationship ones: a plain relay to the control's
    ''' command with error reporting and no cursor change.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_Tables_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_Tables.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_Tables.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_Tables_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles view shapes through the control's command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_Views_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_Views.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_Views.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_Views_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles SPs shapes through the control's command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_SPs_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_SPs.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_SPs.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_SPs_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles function shapes through the control's command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_Functions_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_Functions.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_Functions.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_Functions_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles trigger shapes through the control's command.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_Triggers_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_Triggers.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_Triggers.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_Triggers_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Relays Show All for shapes. The per-category check marks then follow the control through
    ''' their state-query handlers.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_ShowAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_ShowAll.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_ShowAll.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_ShowAll_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Relays Hide All for shapes in the same way as Show All.
    ''' </summary>
    Private Sub mnuDiagram_ShowHideShapes_HideAll_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowHideShapes_HideAll.Click
        Try

            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_ShowHideShapes_HideAll.PerformClick()

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowHideShapes_HideAll_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Like the delete command, the related-shape commands forward the whole state-query event to
    ''' the control rather than copying Checked, so the control can set whatever state these
    ''' commands need.
    ''' </summary>
    Private Sub mnuDiagram_AddRelatedShapes_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_AddRelatedShapes.CommandStateQuery
        Try
            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_AddRelatedShapes_CommandStateQuery(sender, e)

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_AddRelatedShapes_CommandStateQuery", "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Forwards the add-all-related state query to the control, using the same event arguments this
    ''' form received.
    ''' </summary>
    Private Sub mnuDiagram_AddAllRelatedShapes_CommandStateQuery(ByVal sender As Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuDiagram_AddAllRelatedShapes.CommandStateQuery
        Try
            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_AddAllRelatedShapes_CommandStateQuery(sender, e)

        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_AddAllRelatedShapes_CommandStateQuery", "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Relays the SVG export without the wait cursor. The export itself runs in the control's
    ''' command handler.
    ''' </summary>
    Private Sub mnuDiagram_SaveAsSVG_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_SaveAsSVG.Click
        Try
            CType(DiagramControl, ctlDoc_Diagram_Relationships).mnuDiagram_SaveAsSVG.PerformClick()
        Catch

            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_SaveAsSVG_Click", "", "")
        End Try
    End Sub


End Class
