' Handles the menu, drag-and-drop, printing, saving and undo commands of a user control that shows
' database objects and their relationships on an Aldeno ERM diagram held in ERMDiagram. Tree nodes
' dropped on the diagram become shapes through AddObjectToDiagram and are then expanded with
' AddRelatedShapes. RemoveRelatedShapes and Arrange prune and lay out what is already drawn. The
' key helpers build strings from names, so the same object or relationship always gets the same
' key. Toggling the overview or code preview menu, or showing the control, raises events that let
' the host show or hide those windows.
Imports System.IO
Imports System.ComponentModel

Imports SQLDiagrams_Class_Library
Imports SQLDiagrams_Class_Library.Database.Servers
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects
Imports SQLDiagrams_Class_Library.GUI
Imports SQLDiagrams_Class_Library.Diagrams
Imports SQLDiagrams_Class_Library.Diagrams.ERM

Imports SQLDiagrams_Class_Library.dsERMTableTableResultset
Imports SQLDiagrams_Class_Library.dsERMTableColumnResultset
Imports SQLDiagrams_Class_Library.dsERMTableIndexResultset
Imports SQLDiagrams_Class_Library.dsERMTableForeignKeyResultset
Imports SQLDiagrams_Class_Library.dsERMTableConstraintResultset
Imports SQLDiagrams_Class_Library.dsERMTableTriggerResultset

Imports SQLDiagrams_Class_Library.dsERMViewForeignKeyResultset
Imports SQLDiagrams_Class_Library.dsERMViewColumnResultset

Imports SQLDiagrams_Class_Library.dsSPDetailResultset
Imports SQLDiagrams_Class_Library.dsSPParameterResultset

Imports SQLDiagrams_Class_Library.dsUDFDetailResultset
Imports SQLDiagrams_Class_Library.dsUDFParameterResultset

Partial Public Class ctlDoc_Diagram_Relationships
  Inherits System.Windows.Forms.UserControl
  Implements SQLDiagrams_Class_Library.GUI.IDocument

#Region " Menu Click Handlers "

  ''' <summary>
  ''' Exports the current diagram to an SVG file. When no project is loaded (g_objProject is
  ''' Nothing), or the user cancels the dialog, nothing is written.
  ''' </summary>
  Private Sub mnuDiagram_SaveAsSVG_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_SaveAsSVG.Click
    Try
      ' The Finally block resets the cursor on every path, including the early Exit Sub after a
      ' failed AddModel.
      Me.Cursor = Cursors.WaitCursor

      If Not IsNothing(g_objProject) Then
        Me.SaveFileDialog.Title = "Save Diagram As SVG.."
        Me.SaveFileDialog.Filter = "Scalable Vector Graphics File (*.svg) | *.svg"
        Me.SaveFileDialog.FileName = "Diagram1.svg"

        If (Me.SaveFileDialog.ShowDialog = DialogResult.OK) Then

          ' A fresh SVG document is built for each export, so earlier exports leave no shapes
          ' behind.
          Dim document As New Aldeno.ERM.SVG.Document

          Try
            ' A failure while converting the model is reported to the user and stops the export
            ' before any file is written. A failure in Save or View instead goes to the outer
            ' Catch.
            document.AddModel(Me.ERMDiagram)
          Catch
            MsgBox("Unable to generate SVG file.", MsgBoxStyle.Exclamation, "Save Diagram As SVG...")
            Exit Sub
          End Try

          'now save model
          document.Save(Me.SaveFileDialog.FileName)

          'open diagram in browser
          If MsgBox("Do you want to view the SVG file in your browser?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Save Diagram As SVG...") = MsgBoxResult.Yes Then
            ' The view step runs only after the file has been saved, so it always shows what was
            ' just written.
            document.View()
          End If

        End If

      End If
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_SaveAsSVG_Click", "", "")
    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' Opens the add-objects popup for the first child node of this diagram's server group node and
  ''' for the root shape's database. If the group node has no children, Nodes(0) throws and the
  ''' error is reported. The dialog result has no effect here.
  ''' </summary>
  Private Sub mnuDiagram_AddShape_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_AddShape.Click
    Try
      Dim frmPopup As New frmPopup_Relationships_AddObjects(Me.m_objServerGroupNode.Nodes(0), Me.ERMDiagram.RootShape.DatabaseName)
      If frmPopup.ShowDialog = DialogResult.OK Then
        'nothing here
      End If

    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_AddShape_Click", "", "")
    End Try
  End Sub


  ''' <summary>
  ''' Each click raises the zoom by 20 points, for example from 100 to 120. No upper limit is
  ''' checked.
  ''' </summary>
  Private Sub mnuView_ZoomDiagram_Plus20Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_Plus20Percent.Click
    Try
      Me.ERMDiagram.Zoom += 20

      Me.ERMDiagram.Refresh()
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_Plus20Percent_Click", "", "")
    End Try
  End Sub

  Private Sub mnuView_ZoomDiagram_Minus20Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_Minus20Percent.Click
    Try
      ' The guard keeps zoom from reaching zero or going negative. From 40 it steps to 20, and at
      ' 20 or below further clicks do nothing, so no refresh happens.
      If Me.ERMDiagram.Zoom > 20 Then
        Me.ERMDiagram.Zoom -= 20
        Me.ERMDiagram.Refresh()
      End If
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_Minus20Percent_Click", "", "")
    End Try
  End Sub

  Private Sub mnuView_ZoomDiagram_50Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_50Percent.Click
    Try
      Me.ERMDiagram.Zoom = 50
      Me.ERMDiagram.Refresh()
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_50Percent_Click", "", "")
    End Try
  End Sub

  Private Sub mnuView_ZoomDiagram_100Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_100Percent.Click
    Try
      Me.ERMDiagram.Zoom = 100
      Me.ERMDiagram.Refresh()
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_100Percent_Click", "", "")
    End Try
  End Sub

  Private Sub mnuView_ZoomDiagram_150Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_150Percent.Click
    Try
      Me.ERMDiagram.Zoom = 150
      Me.ERMDiagram.Refresh()
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_150Percent_Click", "", "")
    End Try
  End Sub

  Private Sub mnuView_ZoomDiagram_200Percent_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuView_ZoomDiagram_200Percent.Click
    Try
      Me.ERMDiagram.Zoom = 200
      Me.ERMDiagram.Refresh()
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "mnuView_ZoomDiagram_200Percent_Click", "", "")
    End Try
  End Sub

  ''' <summary>
  ''' Passes the diagram and the menu's current check state to the host, which decides whether to
  ''' show the overview window.
  ''' </summary>
  Private Sub mnuDiagram_DiagramOverview_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_DiagramOverview.Click
    Try
      RaiseEvent DiagramOverviewToggled(Me.ERMDiagram, Me.mnuDiagram_DiagramOverview.Checked)
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_DiagramOverview_Click", "", "")
    End Try
  End Sub

  ''' <summary>
  ''' Tells the host whether the code preview is wanted, then re-selects the first selected shape so
  ''' the preview is filled for the current selection.
  ''' </summary>
  Private Sub mnuDiagram_CodePreview_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_CodePreview.Click
    Try
      RaiseEvent CodePreviewToggled(Me.mnuDiagram_CodePreview.Checked)

      If Me.ERMDiagram.SelectedShapes.Count > 0 Then
        Dim objDicEntry As DictionaryEntry
        Dim objShape As RelationshipsShape
        ' SelectedShapes is enumerated as DictionaryEntry items. Exit For limits the reselect to
        ' the first entry, so only one SelectionChanged is fired.
        For Each objDicEntry In Me.ERMDiagram.SelectedShapes
          objShape = objDicEntry.Value

          'have that shape fire the SelectionChanged event - bit of a hack - but it works
          objShape.Selected() = False
          ' Setting Selected to False and then True forces a real change of state. Setting True on
          ' an already selected shape might raise no event.
          objShape.Selected() = True
          Exit For
        Next
      End If

    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_DiagramOverview_Click", "", "")
    End Try
  End Sub

#End Region

#Region " Initialisers / Clean Up "

  ''' <summary>
  ''' Each time the control becomes visible, both events are raised again, so the host's overview
  ''' and preview windows match this document's menu check states. Hiding the control raises
  ''' nothing.
  ''' </summary>
  Private Sub ctlDoc_Diagram_Relationships_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
    Try

      If Me.Visible = True Then
        'force show of diagram overview and code preview windows if required
        RaiseEvent DiagramOverviewToggled(Me.ERMDiagram, Me.mnuDiagram_DiagramOverview.Checked)
        RaiseEvent CodePreviewToggled(Me.mnuDiagram_CodePreview.Checked)
      End If

    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "ctlDoc_Diagram_Relationships_VisibleChanged", "", "")
    End Try
  End Sub

#End Region

#Region " Public Sub Routines "
  ''' <summary>
  ''' Removes shapes that are joined by a line to objParentShape, together with those lines. Without
  ''' a popup form every linked shape is removed. With a popup, only shape kinds whose "Remove"
  ''' radio button is checked are removed.
  ''' </summary>
  Public Sub RemoveRelatedShapes(ByVal objParentShape As RelationshipsShape, Optional ByVal objPopUpForm As frmPopUp_Relationships_AddRelatedShapes = Nothing)
    Dim objChildShape As RelationshipsShape
    Dim blnAdd As Boolean = True
    Dim blnOK As Boolean = False

    Dim objDiagramShapesToRemove As New Aldeno.ERM.Shapes
    Dim objDiagramLinesToRemove As New Aldeno.ERM.Lines

    Try
      ' The parent shape's Tag is expected to hold the provider that built it. A Tag of another
      ' type makes this assignment throw, and the error is reported.
      Dim objDiagramProvider As IRelationshipsDiagramProvider = objParentShape.Tag
      Dim dsRelated As dsRelationshipsResultset = objDiagramProvider.GetRelationships()

      Dim objDicEntry As DictionaryEntry
      Dim objModelLine As Aldeno.ERM.Line
      Dim objModelShape As Aldeno.ERM.Shape
      Dim objRelatedLine As RelationshipsLine
      ' A line counts only when one of its ends is the parent. The other end becomes the candidate
      ' child shape.
      For Each objDicEntry In Me.ERMDiagram.Lines
        objRelatedLine = objDicEntry.Value

        '//try and work out the related shape
        If objRelatedLine.FirstPivot.Shape Is objParentShape Then
          objChildShape = objRelatedLine.LastPivot.Shape

        ElseIf objRelatedLine.LastPivot.Shape Is objParentShape Then
          objChildShape = objRelatedLine.FirstPivot.Shape

        End If

        ' Lines that touch the parent at neither end leave objChildShape as Nothing and are
        ' skipped.
        If Not IsNothing(objChildShape) Then
          blnOK = False
          'if we have a popup form decide whether we want to remove this shape
          If Not IsNothing(objPopUpForm) Then

            'decide what kind of shape we are dealing with
            Select Case objChildShape.RelationshipShapeType
              ' System tables and user tables share the same Tables radio button. Any shape type
              ' not listed here leaves blnOK False, so it is kept.
              Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.SYSTEM_TABLE
                If objPopUpForm.rbTables_Remove.Checked = True Then
                  blnOK = True
                End If

              Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_TABLE
                If objPopUpForm.rbTables_Remove.Checked = True Then
                  blnOK = True
                End If

              Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_FUNCTION
                If objPopUpForm.rbUDFs_Remove.Checked = True Then
                  blnOK = True
                End If

              Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_STOREDPROCEDURE
                If objPopUpForm.rbSPs_Remove.Checked = True Then
                  blnOK = True
                End If

              Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_TRIGGER
                If objPopUpForm.rbTriggers_Remove.Checked = True Then
                  blnOK = True
                End If

              Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_VIEW
                If objPopUpForm.rbViews_Remove.Checked = True Then
                  blnOK = True
                End If
            End Select
          Else
            blnOK = True
          End If


          ' blnAdd is fixed at True, so a line and its child are queued only when blnOK is True.
          If blnOK = blnAdd Then
            objDiagramLinesToRemove.Add(objRelatedLine.Key, objRelatedLine)
            objDiagramShapesToRemove.Add(objChildShape.Key, objChildShape)
          End If

        End If

        ' The reset is needed because objChildShape is declared outside the loop. Without it, a
        ' line unrelated to the parent would reuse the previous line's child.
        objChildShape = Nothing
      Next


      'now remove the appropriate lines and shapes
      For Each objDicEntry In objDiagramShapesToRemove
        objModelShape = objDicEntry.Value
        Me.ERMDiagram.RemoveShape(objModelShape)

        objModelShape = Nothing
      Next
      For Each objDicEntry In objDiagramLinesToRemove
        objModelLine = objDicEntry.Value
        Me.ERMDiagram.Lines.Remove(objModelLine.Key)

        objModelLine = Nothing
      Next


    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "RemoveRelatedShapes", "", "")
    Finally
      objDiagramShapesToRemove = Nothing
      objDiagramLinesToRemove = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Lays out all shapes radially around the model using the diagram's internal layout engine, then
  ''' tidies up and resizes the model.
  ''' </summary>
  Public Sub Arrange()
    Try
      Me.Cursor = Cursors.WaitCursor

      Dim objDicEntry As DictionaryEntry
      Dim objModelLine As Aldeno.ERM.FlowCharting.FlowLine

      ' Before layout, each line is set to share and its pivot at index 1 is pinned, so the layout
      ' pass does not move that point.
      For Each objDicEntry In Me.ERMDiagram.Lines
        objModelLine = objDicEntry.Value
        objModelLine.Sharing = True
        CType(objModelLine.Pivots(1), Aldeno.ERM.Pivot).AllowMove = False
      Next

      ' Layout nodes must come from the shapes before child nodes are derived from the lines,
      ' because the lines link those nodes.
      Me.ERMDiagram.InternalLayout.NodesFromShapes(Me.ERMDiagram.Shapes)
      Me.ERMDiagram.InternalLayout.ChildNodesFromLines(Me.ERMDiagram.Lines)

      Me.ERMDiagram.InternalLayout.LayoutRadial(350, 350)

      Me.ERMDiagram.InternalLayout.ApplyLayout()

      ' These passes run after ApplyLayout so they work on the final, laid-out positions.
      CheckSelfReferences()
      CheckOverlappingShapes()

      Me.ERMDiagram.Refresh()
      ' ResizeModel runs after the refresh so the model extent covers shapes that the layout may
      ' have moved outward.
      Me.ERMDiagram.ResizeModel()
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "Arrange", "", "")
    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub

#End Region

#Region " Key Generators "

  ''' <summary>
  ''' Builds a dotted key of server, database, owner and name. For example, server SRV, database
  ''' Sales, owner dbo and name Orders give "SRV.Sales.dbo.Orders".
  ''' </summary>
  Private Function CreateDiagramShapeKey(ByVal szName As String, ByVal szOwner As String, ByVal szDatabase As String, ByVal szServer As String) As Object
    Try
      CreateDiagramShapeKey = CStr(szServer & "." & szDatabase & "." & szOwner & "." & szName)
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "CreateKey", "", "")
    End Try
  End Function

  ''' <summary>
  ''' Builds the same key whichever shape is the parent. The caption that compares greater always
  ''' comes first.
  ''' </summary>
  Private Function CreateDiagramLineKey(ByVal szRelationshipName As String, ByVal objParentShape As RelationshipsShape, ByVal objChildShape As RelationshipsShape) As Object
    Try
      'order in reverse alphabetical order
      If StrComp(objParentShape.Caption, objChildShape.Caption) > 0 Then
        ' Line breaks are stripped from the whole key, including any inside multi-line captions.
        CreateDiagramLineKey = CStr(szRelationshipName & "-" & objParentShape.Caption & "-" & objChildShape.Caption).Replace(vbCrLf, "")
      Else
        CreateDiagramLineKey = CStr(szRelationshipName & "-" & objChildShape.Caption & "-" & objParentShape.Caption).Replace(vbCrLf, "")
      End If
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "CreateKey", "", "")
    End Try
  End Function
#End Region

#Region " Drag Drop Handlers "
  ''' <summary>
  ''' Accepts every drag over the diagram; the data type is filtered only when the drop happens.
  ''' </summary>
  Private Sub ERMDiagram_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ERMDiagram.DragOver
    e.Effect = DragDropEffects.All
  End Sub

  Private Sub ERMDiagram_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ERMDiagram.DragDrop
    Try
      Me.Cursor = Cursors.WaitCursor

      ' When the dragged data holds no tree selection, objSelectedNodes is Nothing, and the
      ' GetEnumerator call throws into the error handler.
      Dim objSelectedNodes As Infragistics.Win.UltraWinTree.SelectedNodesCollection = e.Data.GetData(GetType(Infragistics.Win.UltraWinTree.SelectedNodesCollection))

      Dim objSelectedNodesEnumerator As Infragistics.Win.UltraWinTree.NodeEnumerator = objSelectedNodes.GetEnumerator
      Dim objNode As Infragistics.Win.UltraWinTree.UltraTreeNode
      Dim objTag As TreeViewNodeContainer
      Dim objItem As ITreeViewNodeContainable

      While objSelectedNodesEnumerator.MoveNext
        objNode = objSelectedNodesEnumerator.Current
        objTag = objNode.Tag

        ' Nodes without a container tag, and node types other than SERVER_USERDEFINED, are
        ' ignored.
        If Not IsNothing(objTag) Then
          'only interested in certain node types
          Select Case objTag.NodeType
            ' Folder nodes are ignored on drop.
            ' Folders and objects share SERVER_USERDEFINED; the object-type Select below skips folders.
            'Case GUI.TREEVIEW_NODE_TYPE.Folder

            Case GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED
              'only interested in certain contained objects
              objItem = objTag.ContainedObject

              If Not IsNothing(objItem) Then
                ' Only objects from SQL 2000 servers are handled. Drops from other server types
                ' are skipped silently.
                If objTag.ParentServerType = SERVER_TYPE.SQL_2000 Then
                  'sql2k
                  Select Case objItem.NodeType
                    Case SQL2k.TREEVIEW_NODE_TYPE.Table, SQL2k.TREEVIEW_NODE_TYPE.TABLE, SQL2k.TREEVIEW_NODE_TYPE.View, SQL2k.TREEVIEW_NODE_TYPE.VIEW, SQL2k.TREEVIEW_NODE_TYPE.STORED_PROCEDURE, SQL2k.TREEVIEW_NODE_TYPE.STORED_PROCEDURE, SQL2k.TREEVIEW_NODE_TYPE.FUNCTION, SQL2k.TREEVIEW_NODE_TYPE.Trigger
                      'create object
                      Dim objDatabaseObject As DatabaseObject = objItem

                      ' Model updates are suspended while the shape and its related shapes are
                      ' added, then resumed, refreshed and redrawn in one pass.
                      Me.ERMDiagram.SuspendModel()

                      'now add item to diagram
                      Dim objShape As RelationshipsShape = AddObjectToDiagram(SERVER_TYPE.SQL_2000, objDatabaseObject.DBManager.ServerName, objDatabaseObject.DBManager.DatabaseName, objDatabaseObject.DBManager.MapTreeviewObjectTypeToRelationshipsShapeType(objItem.NodeType), objDatabaseObject.Name, objDatabaseObject.Owner, Nothing)

                      ' AddObjectToDiagram can return Nothing, in which case no position is set
                      ' and no related shapes are added.
                      If Not IsNothing(objShape) Then
                        ' DragEventArgs X and Y are screen coordinates; they are taken to the
                        ' diagram's client area, then to model coordinates (scroll and zoom).
                        Dim pntDrop As Point = Me.ERMDiagram.PointToClient(New Point(e.X, e.Y))
                        objShape.Location = Me.ERMDiagram.PointToModel(pntDrop.X, pntDrop.Y)
                        ' Related shapes are added only after the dropped shape has its final
                        ' location.
                        AddRelatedShapes(objShape, Nothing, False, True)
                      End If

                      Me.ERMDiagram.ResumeModel()
                      Me.ERMDiagram.Refresh()
                      Me.ERMDiagram.DrawModel()
                      objShape = Nothing
                      objDatabaseObject = Nothing
                  End Select
                End If
              End If
          End Select
        End If
      End While

    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "ERMDiagram_DragDrop", "", "")
    Finally
      Me.Cursor = Cursors.Default
    End Try

  End Sub

#End Region

#Region " IMenuCommands Implementation "

  Public Function CanCopy() As Boolean Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.CanCopy
    Return True
  End Function

  Public Function CanCut() As Boolean Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.CanCut
    Return False
  End Function

  Public Function CanPaste() As Boolean Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.CanPaste
    Return True
  End Function

  Public Function CanSave() As Boolean Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.CanSave
    Return True
  End Function

  Public Function CanSelectAll() As Boolean Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.CanSelectAll
    Return False
  End Function

  Public Function CanUndo() As Boolean Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.CanUndo
    ' Reports Undo as available whenever the undo list holds any entry, whatever its pointer
    ' position.
    If Me.ERMDiagram.UndoList.Count > 0 Then Return True
    Return False
  End Function

  Public Function CanRedo() As Boolean Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.CanRedo
    ' Redo is possible while the pointer sits before the last entry. For example, with Count 3, a
    ' pointer of 1 allows redo and a pointer of 2 does not.
    If Me.ERMDiagram.UndoList.UndoPointer < Me.ERMDiagram.UndoList.Count - 1 Then Return True
    Return False
  End Function

  Public Sub Copy() Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.Copy
    ' Copy and Paste are sent to the diagram as named commands, so the diagram control's own
    ' clipboard handling does the work.
    Me.ERMDiagram.DoCommand("copy")
  End Sub

  Public Sub Cut() Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.Cut
  End Sub

  Public ReadOnly Property IsPrintable() As Boolean Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.IsPrintable
    Get
      Return False
    End Get
  End Property

  Public Sub Paste() Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.Paste
    Me.ERMDiagram.DoCommand("paste")
  End Sub

  Public Sub Print() Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.Print
    ' The print document wraps the live diagram. The Finally block disposes it on every path.
    Dim document As New Aldeno.ERM.PrintDocument(Me.ERMDiagram)

    Try

      'setup a new document
      With document
        .BorderStyle = Aldeno.ERM.PrintDocument.BorderStyleEnum.None
        .PageNumberStyle = Aldeno.ERM.PrintDocument.PageNumberStyleEnum.BottomRight
      End With

      'setup the print dialog
      With Me.PrintDialog
        .Document = document
        .ShowDialog()

        'transfer the printersettings
        document.PrinterSettings = .PrinterSettings
      End With

      'set the zoom factor so the current model is outputted at 100%
      document.Render.Zoom = 1
      Me.ERMDiagram.ResizeModel()

      document.PrintPreview()
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "Print", "", "")
    Finally
      document.Dispose()
    End Try
  End Sub

  ''' <summary>
  ''' Uses the same border and page-number setup as Print, but shows no printer dialog and leaves
  ''' the render zoom unchanged.
  ''' </summary>
  Public Sub PrintPreview() Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.PrintPreview
    Dim document As New Aldeno.ERM.PrintDocument(Me.ERMDiagram)

    Try
      'setup a new document
      With document
        .BorderStyle = Aldeno.ERM.PrintDocument.BorderStyleEnum.None
        .PageNumberStyle = Aldeno.ERM.PrintDocument.PageNumberStyleEnum.BottomRight
      End With

      document.PrintPreview()
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "PrintPreview", "", "")
    Finally
      document.Dispose()
    End Try
  End Sub

  Public Sub Save() Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.Save
    Try
      'where the diagram is NEW - we prompt for a name
      If Me.Diagram.Name = "" Then
        Dim strName As String = InputBox("Save this diagram as:", "Save As...", "New Diagram")
        If strName = "" Then Exit Sub
        Me.Diagram.Name = strName
      End If

      'save aldeno model to our SQLDiagrams Object
      g_objProject.AddDiagram(Me.ServerGroupNode.Text, Me.ServerName, Me.Diagram.Name, Me.DatabaseName, Me.Diagram.DiagramType, Me.ERMDiagram.Serialize)

    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "Save", "", "")
    End Try
  End Sub

#End Region

  Public Sub SelectAll() Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.SelectAll
  End Sub

  Public Sub Undo() Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.Undo
    Try
      ' The diagram's Shapes and Lines collections are passed so the undo list can restore them in
      ' place. The refresh then redraws the result.
      Me.ERMDiagram.UndoList.Undo(Me.ERMDiagram.Shapes, Me.ERMDiagram.Lines)
      Me.ERMDiagram.Refresh()
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "Undo", "", "")
    End Try
  End Sub

  Public Sub Redo() Implements SQLDiagrams_Class_Library.GUI.IMenuCommands.Redo
    Try
      ' Redo uses the same collections as Undo, moving forward through the undo list instead of
      ' back.
      Me.ERMDiagram.UndoList.Redo(Me.ERMDiagram.Shapes, Me.ERMDiagram.Lines)
      Me.ERMDiagram.Refresh()
    Catch ex As Exception
      ErrorHandlerHelper.RaiseError(Me.Name, "Redo", "", "")
    End Try
  End Sub

End Class
