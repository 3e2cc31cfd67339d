' Hosts a relationships diagram of database objects as a document window, backed by the ERMDiagram
' control and by a DiagramObject exposed through GUI.IDocument. Callers build it with the tree
' nodes and the server and database context, then either place objects with AddObjectToDiagram or
' load a saved model with OpenDiagramFromXML. Each placed shape carries in its Tag the
' relationships provider resolved from the root tree node, and AddRelatedShapes later reads that
' Tag to fetch related objects, add shapes and lines for them, and report progress through
' ProgressChanged. Menu handlers wrap batch work between SuspendModel and ResumeModel, show a wait
' cursor, and route failures to ErrorHandlerHelper.RaiseError rather than letting them propagate.
Imports SQLDiagrams_Class_Library
Imports SQLDiagrams_Class_Library.Database.Servers
Imports SQLDiagrams_Class_Library.Diagrams
Imports Infragistics.Win.UltraWinTree
Imports SQLDiagrams_Class_Library.Database.Commands
Imports SQLDiagrams_Class_Library.Diagrams.ERM

Imports System.Drawing.Drawing2D
Imports Aldeno.ERM
Imports Aldeno.ERM.FlowCharting
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports SQLDiagrams_Class_Library.Database
Imports System.Reflection
Imports C1.Win.C1Command

Partial Public Class ctlDoc_Diagram_Relationships
    Inherits System.Windows.Forms.UserControl
    Implements GUI.IDocument
    '-------------------------------------------------------------------------------
    'EVENTS
    '-------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------
    'MODULE LEVEL VARIABLES
    '-------------------------------------------------------------------------------

    '-------------------------------------------------------------------------------
    'PROPERTIES
    '-------------------------------------------------------------------------------
    Public Property IsMerged() As Boolean
        Get
            Return m_bIsMerged
        End Get
        Set(ByVal Value As Boolean)
            m_bIsMerged = Value
        End Set
    End Property
    Private ReadOnly Property OpeningNode() As UltraTreeNode
        Get
            Return m_objOpeningNode
        End Get
    End Property
    Private ReadOnly Property RootTreeNode() As UltraTreeNode
        Get
            Return m_objRootTreeNode
        End Get
    End Property
    Private ReadOnly Property ServerGroupNode() As UltraTreeNode
        Get
            Return m_objServerGroupNode
        End Get
    End Property
    Private ReadOnly Property ServerName() As String
        Get
            Return m_szServerName
        End Get
    End Property
    Private ReadOnly Property DatabaseName() As String
        Get
            Return m_szDatabaseName
        End Get
    End Property
    ''' <summary>
    ''' Implements GUI.IDocument.Diagram and returns the diagram object chosen in the constructor:
    ''' either the one the caller passed or a new empty relationships diagram.
    ''' </summary>
    Public ReadOnly Property Diagram() As DiagramObject Implements GUI.IDocument.Diagram
        Get
            Return m_objDiagram
        End Get
    End Property

    '-------------------------------------------------------------------------------
    'CONSTRUCTORS/DESTRUCTOR
    '-------------------------------------------------------------------------------
    Public Sub New(ByVal objRootTreeNode As UltraTreeNode, ByVal objServerGroupTreeNode As UltraTreeNode, ByVal objOpeningNode As UltraTreeNode, ByVal szServerName As String, Optional ByVal szDatabaseName As String = "", Optional ByVal objDiagram As DiagramObject = Nothing)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            ' The root node is kept here for resolving shape providers in AddObjectToDiagram and
            ' AddRelatedShapes, and is also handed to the diagram control.
            m_objRootTreeNode = objRootTreeNode
            ERMDiagram.MainFormRootTreeNode = objRootTreeNode
            ' The diagram control is made with undo suspended; the document keeps an undo history.
            ERMDiagram.UndoList.ResumeUndo()
            m_objServerGroupNode = objServerGroupTreeNode
            m_objOpeningNode = objOpeningNode
            m_szServerName = szServerName
            m_szDatabaseName = szDatabaseName
            ' With no diagram passed in, a new empty relationships diagram is created. A passed
            ' diagram is used as it stands, and its DiagramType is not changed.
            If IsNothing(objDiagram) Then
                m_objDiagram = New DiagramObject("", DIAGRAM_TYPE.RELATIONSHIPS, "")
                Diagram.DiagramType = DIAGRAM_TYPE.RELATIONSHIPS

            Else
                m_objDiagram = objDiagram

            End If
            Dim objResolvers As ctlERMRelationshipsDiagram
            objResolvers = ERMDiagram

            objResolvers = Nothing

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "New", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Reshapes self-referencing lines into a visible loop. A line qualifies only if it has exactly
    ''' three pivots and its first and last pivots are attached to the same non-null shape. Pivots
    ''' are inserted at indexes 1 to 3, and each is anchored to that shape so the loop moves with
    ''' it.
    ''' </summary>
    Private Sub CheckSelfReferences()
        Try
            For Each kvpItem As DictionaryEntry In Me.ERMDiagram.Lines
                Dim objLine As Line = kvpItem.Value
                If objLine.Pivots.Count = 3 Then
                    'This may be a self referential relationship.
                    If Not objLine.FirstPivot.Shape Is Nothing Then
                        If objLine.FirstPivot.Shape Is objLine.LastPivot.Shape Then
                            Dim objShape As Shape = objLine.FirstPivot.Shape
                            Dim objPivot As Pivot
                            ' Worked example: a shape at X=100, Y=200, Width=120, Height=60 gives
                            ' a corner at (300,120). The inserted pivots land at (300,230) beside
                            ' the shape's vertical middle, at (300,120), and at (160,120) above
                            ' its horizontal middle.
                            Dim pntLocation As Point = New Point(objShape.X + objShape.Width + 80, objShape.Y - 80)
                            objPivot = objLine.AddPivot(1, New Point(pntLocation.X, objShape.Y + objShape.Height \ 2))
                            objPivot.Shape = objShape
                            objPivot.Anchor = Pivot.AnchorEnum.Both
                            objPivot = objLine.AddPivot(2, pntLocation)
                            objPivot.Shape = objShape
                            objPivot.Anchor = Pivot.AnchorEnum.Both
                            objPivot = objLine.AddPivot(3, New Point(objShape.X + objShape.Width \ 2, pntLocation.Y))
                            objPivot.Shape = objShape
                            objPivot.Anchor = Pivot.AnchorEnum.Both
                            ' The first pivot is docked to the left side and the last to the top
                            ' side, so the line leaves and re-enters the shape on two different
                            ' edges.
                            objLine.FirstPivot.Dock = Pivot.DockEnum.Left
                            objLine.LastPivot.Dock = Pivot.DockEnum.Top
                            objLine.Update()
                        End If
                    End If
                End If
            Next kvpItem
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "CheckSelfReferences", "", "")
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    'METHODS
    '-------------------------------------------------------------------------------
    Public Sub OpenDiagramFromXML(ByVal szSerializedXML As String)
        ' Loads a saved relationships model from an XML string into the diagram control. Before
        ' loading, it also flags the opening tree node with the needs-refreshing icon.
        Dim objIcon As Bitmap, objStream As System.IO.Stream
        Dim objXMLDoc As New Xml.XmlDocument
        Try
            ' The icon comes from a resource embedded in this assembly, and it is added to the
            ' opening node's right-hand images.
            objStream = Me.GetType.Assembly.GetManifestResourceStream("SQLDiagrams.Icon_Tree_Right_NeedsRefreshing.gif")
            objIcon = New Bitmap(objStream)
            OpeningNode.RightImages.Add(objIcon)
            ' With no resolver set, the document loads no external DTDs or entities while it
            ' parses. Malformed XML makes LoadXml throw, and that error reaches the Catch before
            ' any file is written.
            objXMLDoc.XmlResolver = Nothing
            objXMLDoc.LoadXml(szSerializedXML)
            ' LoadModel takes a file path, so the XML is first written to a fixed file under the
            ' user's temporary folder. Each open overwrites that file.
            objXMLDoc.Save(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "~Diagram.xml"))
            ERMDiagram.LoadModel(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "~Diagram.xml"))
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "OpenDiagramFromXML", "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Puts one database object on the diagram, or returns its existing shape. The key is built
    ''' from object name, owner, database and server, so adding the same object a second time
    ''' creates nothing new.
    ''' </summary>
    Public Function AddObjectToDiagram(ByVal enmServerType As SERVER_TYPE, ByVal szServerName As String, ByVal szDatabaseName As String, ByVal enmObjectType As RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE, ByVal szObjectName As String, ByVal szObjectOwner As String, Optional ByVal objPoint As Object = Nothing) As RelationshipsShape
        Try
            Dim szKey As String = CreateDiagramShapeKey(szObjectName, szObjectOwner, szDatabaseName, szServerName)
            If Not Me.ERMDiagram.Shapes.ContainsKey(szKey) Then
                Dim objShape As RelationshipsShape
                If IsNothing(objPoint) Then
                    ' A new shape with no point given is placed at (100,100). Its caption is the
                    ' name followed by the owner in brackets, for example "Orders (dbo)".
                    objShape = Me.ERMDiagram.AddRelationshipShape(szKey, New Point(100, 100), enmObjectType, szObjectName & " (" & szObjectOwner & ")")
                Else
                    objShape = Me.ERMDiagram.AddRelationshipShape(szKey, objPoint, enmObjectType, szObjectName & " (" & szObjectOwner & ")")
                End If
                ' The provider stored in Tag is what AddRelatedShapes later reads to fetch this
                ' object's relationships, so every shape needs it before related objects can be
                ' added.
                objShape.Tag = Me.ERMDiagram.DiagramResolver.ResolveToDiagramProvider(Me.RootTreeNode, enmServerType, szServerName, szDatabaseName, enmObjectType, szObjectName, szObjectOwner)
                Me.ERMDiagram.Refresh()
                ' After the new shape is added, the control is refreshed and the model resized to
                ' fit the current shapes.
                Me.ERMDiagram.ResizeModel()
                AddObjectToDiagram = objShape
            Else
                AddObjectToDiagram = Me.ERMDiagram.Shapes.Item(szKey)
            End If

        Catch
            ' If RaiseError returns, the function's result is left unset, so the caller receives
            ' Nothing instead of a shape.
            ErrorHandlerHelper.RaiseError(Me.Name, "AddObjectToDiagram", "", "")
        End Try
    End Function


    '-------------------------------------------------------------------------------
    'MENU EVENT HANDLERS
    '-------------------------------------------------------------------------------
    Private Sub mnuDiagram_Arrange_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_Arrange.Click
        ' The Finally block restores the default cursor even when Arrange fails.
        Try
            Me.Cursor = Cursors.WaitCursor
            Arrange()
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_Arrange_Click", "", "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Adds related objects, filtered by the user's choices in a pop-up form, for each selected
    ''' shape. Nothing happens when no shape is selected.
    ''' </summary>
    Private Sub mnuDiagram_AddRelatedShapes_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_AddRelatedShapes.Click
        Try
            Me.Cursor = Cursors.WaitCursor


            If Me.ERMDiagram.SelectedShapes.Count > 0 Then
                ' The model is resumed and refreshed before the modal dialog opens, so the diagram
                ' is painted while the user makes choices. It is suspended again only for the
                ' batch work.
                Me.ERMDiagram.ResumeModel()
                Me.ERMDiagram.Refresh()
                Me.Cursor = Cursors.WaitCursor
                Dim kvpItem As DictionaryEntry, objShape As RelationshipsShape

                Dim objPopUpForm As New frmPopUp_Relationships_AddRelatedShapes
                If objPopUpForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Me.ERMDiagram.SuspendModel()

                    ' For each selected shape, matching related objects are added,
                    ' RemoveRelatedShapes is called with the same form, and the layout is
                    ' rearranged once per shape.
                    For Each kvpItem In Me.ERMDiagram.SelectedShapes
                        objShape = kvpItem.Value
                        AddRelatedShapes(objShape, objPopUpForm, True)
                        RemoveRelatedShapes(objShape, objPopUpForm)
                        Arrange()
                        objShape = Nothing
                    Next kvpItem

                    Me.ERMDiagram.ResumeModel()
                    Me.ERMDiagram.Refresh()

                End If


                objPopUpForm.Dispose()
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_AddRelatedShapes_Click", "", "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Adds every related object, with no type filter, for each selected shape. Passing Nothing for
    ''' the form makes AddRelatedShapes include every row.
    ''' </summary>
    Private Sub mnuDiagram_AddAllRelatedShapes_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_AddAllRelatedShapes.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            If Me.ERMDiagram.SelectedShapes.Count > 0 Then
                Me.ERMDiagram.ResumeModel()
                Me.ERMDiagram.Refresh()
                Me.Cursor = Cursors.WaitCursor


                Me.ERMDiagram.SuspendModel()

                Dim kvpItem As DictionaryEntry, objShape As RelationshipsShape
                For Each kvpItem In Me.ERMDiagram.SelectedShapes
                    objShape = kvpItem.Value
                    AddRelatedShapes(objShape, Nothing, True)
                    objShape = Nothing
                Next kvpItem
                ' Here the layout is arranged once, after all selected shapes have been processed,
                ' not once per shape.
                Arrange()
                Me.ERMDiagram.ResumeModel()
                Me.ERMDiagram.Refresh()


            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_AddAllRelatedShapes_Click", "", "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Applies the menu item's current Checked state to the labels of every line on the diagram.
    ''' </summary>
    Private Sub mnuDiagram_ShowRelationshipLabels_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuDiagram_ShowRelationshipLabels.Click
        Try
            Dim kvpItem As DictionaryEntry, objLine As RelationshipsLine
            For Each kvpItem In Me.ERMDiagram.Lines
                objLine = kvpItem.Value
                ShowHideRelationshipLabel(objLine)
            Next kvpItem
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuDiagram_ShowRelationshipLabels_Click", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides a line's relationship labels. Only the annotations of inner pivots are
    ''' changed; the end pivots are skipped, so a line with just two pivots is left unchanged.
    ''' </summary>
    Private Sub ShowHideRelationshipLabel(ByVal objLine As RelationshipsLine)
        Try
            Dim objPivot As Aldeno.ERM.Pivot
            If objLine.Pivots.Count >= 1 Then
                For Each objPivot In objLine.Pivots
                    If Not objPivot Is objLine.FirstPivot AndAlso Not objPivot Is objLine.LastPivot Then
                        objPivot.Annotation.Visible = mnuDiagram_ShowRelationshipLabels.Checked
                    End If
                    objPivot = Nothing
                Next objPivot
            End If

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "ShowHideRelationshipLabel", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Removes each selected shape from the diagram through the control's RemoveShape.
    ''' </summary>
    Private Sub mnuEdit_DeleteFromDiagram_Click(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles mnuEdit_DeleteFromDiagram.Click
        Try
            Dim kvpItem As DictionaryEntry, objShape As RelationshipsShape
            For Each kvpItem In Me.ERMDiagram.SelectedShapes
                objShape = kvpItem.Value
                Me.ERMDiagram.RemoveShape(objShape)
                objShape = Nothing
                kvpItem = Nothing
            Next kvpItem


        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_DeleteFromDiagram_Click", "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Enables the delete command only while at least one shape is selected.
    ''' </summary>
    Friend Sub mnuEdit_DeleteFromDiagram_CommandStateQuery(ByVal sender As System.Object, ByVal e As C1.Win.C1Command.CommandStateQueryEventArgs) Handles mnuEdit_DeleteFromDiagram.CommandStateQuery
        Try
            If Me.ERMDiagram.SelectedShapes.Count > 0 Then
                e.Enabled = True
            Else
                e.Enabled = False
            End If
        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "mnuEdit_DeleteFromDiagram_CommandStateQuery", "", "")
        End Try
    End Sub



    '-------------------------------------------------------------------------------
    'BACKGROUND OPERATIONS AND PROGRESS METHODS
    '-------------------------------------------------------------------------------
    Public Sub AddRelatedShapes(ByVal objParentShape As RelationshipsShape, Optional ByVal objPopUpForm As frmPopUp_Relationships_AddRelatedShapes = Nothing, Optional ByVal bCreateNewShapes As Boolean = True, Optional ByVal bWithProgress As Boolean = True)
        ' Adds shapes and lines for every object related to the parent shape. It reads the
        ' IRelationshipsDiagramProvider stored in the parent's Tag and walks the ObjectB rows of
        ' the provider's resultset.
        Dim lngShapeCount As Integer, lngShapeLoopCount As Integer, objShape As RelationshipsShape, bIsIncluded As Boolean = True, szKey As String
        ' Offsets grow by 50 on every row, skipped rows included, so the nth row goes n*50 right
        ' and below the parent. For example, with the parent at (100,100), the third row lands at
        ' (250,250).
        Dim lngOffsetX As Integer = 0, lngOffsetY As Integer = 0
        Try

            Dim objDiagramProvider As IRelationshipsDiagramProvider, objResultset As dsRelationshipsResultset
            objDiagramProvider = objParentShape.Tag
            objResultset = objDiagramProvider.GetRelationships
            ' Progress is tracked only on the top-level call. The recursive calls below pass
            ' False, so nested work raises no events.
            If bWithProgress Then
                lngShapeCount = objResultset.ObjectB.Count
                RaiseEvent ProgressChanged(0)
            End If


            Dim objDataRow As dsRelationshipsResultset.ObjectBRow

            Dim objRelationshipDiagramProvider As IRelationshipsDiagramProvider
            bIsIncluded = False

            For Each objDataRow In objResultset.ObjectB
                ' DoEvents keeps the UI responsive during long loops and lets progress handlers
                ' repaint between rows.
                System.Windows.Forms.Application.DoEvents()
                If bWithProgress Then lngShapeLoopCount += 1

                With objDataRow
                    lngOffsetX += 50
                    lngOffsetY += 50

                    bIsIncluded = False

                    ' With a form, each row's type is checked against its radio button. Tables and
                    ' user data types share the tables option, and types not listed stay excluded.
                    ' Without a form, every row is included.
                    If Not IsNothing(objPopUpForm) Then
                        Select Case .ObjectType
                            Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.Table
                                If objPopUpForm.rbTables_Add.Checked Then bIsIncluded = True
                            Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_DATATYPE
                                If objPopUpForm.rbTables_Add.Checked Then bIsIncluded = True
                            Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_FUNCTION
                                If objPopUpForm.rbUDFs_Add.Checked Then bIsIncluded = True
                            Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_STOREDPROCEDURE
                                If objPopUpForm.rbSPs_Add.Checked Then bIsIncluded = True
                            Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.Trigger
                                If objPopUpForm.rbTriggers_Add.Checked Then bIsIncluded = True
                            Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.View
                                If objPopUpForm.rbViews_Add.Checked Then bIsIncluded = True
                            Case Else
                        End Select
                    Else
                        bIsIncluded = True
                    End If

                    If bIsIncluded = True Then
                        Try
                            ' The same key scheme as AddObjectToDiagram is used, so an object
                            ' already on the diagram is reused instead of duplicated.
                            szKey = CreateDiagramShapeKey(.ObjectName, .ObjectOwner, .DatabaseName, .ServerName)

                            If Not Me.ERMDiagram.Shapes.ContainsKey(szKey) Then
                                ' When new shapes are not allowed and the object is not yet on the
                                ' diagram, objShape stays Nothing, so no line is drawn for that
                                ' row.
                                If bCreateNewShapes Then
                                    objShape = Me.ERMDiagram.AddRelationshipShape(szKey, New Point(objParentShape.Location.X + lngOffsetX, objParentShape.Location.Y + lngOffsetY), .ObjectType, .ObjectName)
                                    objShape.Refresh()
                                    objRelationshipDiagramProvider = Me.ERMDiagram.DiagramResolver.ResolveToDiagramProvider(Me.RootTreeNode, .ServerType, .ServerName, .DatabaseName, .ObjectType, .ObjectName, .ObjectOwner)
                                    objShape.Tag = objRelationshipDiagramProvider
                                End If
                            Else
                                objShape = Me.ERMDiagram.Shapes.Item(szKey)
                            End If

                        Catch ex As System.Data.StrongTypingException
                        End Try

                        If Not IsNothing(objShape) Then
                            ' The line key is built from the relationship name and both shapes, so
                            ' the same relationship is drawn only once even when it is reached
                            ' from either end.
                            szKey = CreateDiagramLineKey(.RelationshipRow.Name, objParentShape, objShape)
                            If Not Me.ERMDiagram.Lines.ContainsKey(szKey) Then
                                Dim objLine As RelationshipsLine
                                objLine = Me.ERMDiagram.AddRelationshipLine(szKey, objParentShape, objShape, .RelationshipRow.Type, .RelationshipRow.StereotypeType, .RelationshipRow.Direction, .RelationshipRow.Multiplicity, .RelationshipRow.Name)
                                ' New lines take the current label visibility setting from the
                                ' menu straight away.
                                ShowHideRelationshipLabel(objLine)
                            End If
                        End If


                        ' One level of recursion follows: the related shape's own relationships
                        ' are linked only to shapes already on the diagram, because that call
                        ' creates no shapes and reports no progress.
                        If bCreateNewShapes = True Then
                            AddRelatedShapes(objShape, Nothing, False, False)
                        End If

                        ' objShape is declared outside the loop, so it is cleared here to keep a
                        ' shape from one row from leaking into the next row.
                        objShape = Nothing
                        szKey = Nothing

                    End If

                End With
                ' Worked example: with 4 rows, the percentages after each row are 25, 50, 75 and
                ' 100. With zero rows the loop never runs, so the division is never reached.
                If bWithProgress Then RaiseEvent ProgressChanged(CByte((lngShapeLoopCount / lngShapeCount) * 100))
            Next objDataRow

        Catch
            ErrorHandlerHelper.RaiseError(Me.Name, "AddRelatedShapes", "", "")

        Finally
            ' The Finally block always reports 100 on the top-level call, even when an error ended
            ' the loop early.
            If bWithProgress Then RaiseEvent ProgressChanged(100)
        End Try
    End Sub

End Class
