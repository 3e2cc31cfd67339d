Imports System.Reflection
Imports Infragistics.Win.UltraWinTree
Imports SQLDiagrams
Imports SQLDiagrams_Class_Library.Diagrams.ERM

Namespace App

    ''' <summary>
    ''' The relationship-diagram jobs (issue 12), run as a user runs them in frmMain: its menus (with
    ''' the diagram window's menus merged in), the tree, the diagram's context menu, the document tabs
    ''' and the panes, answering the dialogs through their controls. Server: the stand-in's SAMPLE.
    ''' </summary>
    Public Class DiagramJobsTests
        Inherits UserSession

        Private Const DB As String = "SAMPLE.Shop.dbo."
        Private Shared ReadOnly ORDERS_DIAGRAM As String() = {"CustomerTotal", "Customers", "OrderLines", "OrderTotals", "Orders", "PlaceOrder"}

#Region " The jobs "

        ''' <summary>
        ''' Open Relationships Diagram from the View menu, the tree's double-click and context menu:
        ''' a tab with the table and its related objects joined by lines, arranged; View > Open on an
        ''' object opens it alone.
        ''' </summary>
        <Fact>
        Public Sub OpenRelationshipsDiagramDrawsTheTableAndItsRelatedObjects()
            NewProject()
            Table("Orders (dbo)").Selected = True
            Choose("View", "Open Relationships Diagram")
            Assert.Equal("SAMPLE.Shop.Orders (dbo)", Documents.FocusedDocument.Text)
            Assert.Equal(ORDERS_DIAGRAM, Keys())
            Assert.Equal(10, Diagram.Lines.Count)
            Assert.Equal(6, Shapes().Select(Function(s) s.Location).Distinct().Count())

            Table("Customers (dbo)").Selected = True
            Raise(Tree, "OnDoubleClick", EventArgs.Empty)
            Assert.Equal({"Customers", "OrderTotals", "Orders"}, Keys())
            Table("OrderLines (dbo)").Selected = True
            ChooseFromContextMenu(Tree, "Open Relationships Diagram")
            Assert.Contains("OrderLines_CheckQuantity", Keys())
            Table("Products (dbo)").Selected = True
            Choose("View", "Open")
            Assert.Equal({"Products"}, Keys())
            Assert.Equal(4, Documents.TabStrips(0).Documents.Length)
            Done()
        End Sub

        ''' <summary>
        ''' Add Relationships Diagram on a database opens an empty diagram; objects dragged from the
        ''' tree land where they are dropped, joined to what is already there.
        ''' </summary>
        <Fact>
        Public Sub AddRelationshipsDiagramTakesObjectsDroppedFromTheTree()
            NewProject()
            Expand("Server Groups", "Main Group", "SAMPLE [MSSQL 2000]", "Databases", "Shop").Selected = True
            Choose("Diagram", "Add Diagram...", "Add Relationships Diagram")
            Assert.Equal("New Diagram - SAMPLE.Shop", Documents.FocusedDocument.Text)
            Assert.Empty(Keys())

            Table("Customers (dbo)").Selected = True
            Drop(New Point(300, 200))
            Table("Orders (dbo)").Selected = True
            Drop(New Point(40, 60))
            Done()
            Assert.Equal({"Customers", "Orders"}, Keys())
            Assert.Equal(New Point(300, 200), Shape("Customers").Location)
            Assert.Equal(New Point(40, 60), Shape("Orders").Location)
            Assert.Equal(1, Diagram.Lines.Count)
        End Sub

        ''' <summary>
        ''' Add/Remove Related Shapes with the dialog's Remove All, Add All and Leave All; Add All
        ''' Related Shapes; Arrange moves a shape put on top of another.
        ''' </summary>
        <Fact>
        Public Sub RelatedShapesCommandsAndArrange()
            OpenOrders()
            Shape("Customers").Selected = True
            Related("cmdRemoveAll")
            Assert.Equal({"CustomerTotal", "Customers", "OrderLines", "PlaceOrder"}, Keys())
            Related("cmdAddAll")
            Assert.Equal(ORDERS_DIAGRAM, Keys())
            Related("cmdLeaveAll")
            Assert.Equal(ORDERS_DIAGRAM, Keys())

            Shape("Customers").Selected = False
            Shape("OrderLines").Selected = True
            Choose("Diagram", "Add All Related Shapes...")
            Assert.Equal(ORDERS_DIAGRAM.Concat({"OrderLines_CheckQuantity", "Products"}).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray(), Keys())

            Shape("Products").Location = Shape("Orders").Location
            Choose("Diagram", "Arrange")
            Done()
            Assert.NotEqual(Shape("Orders").Location, Shape("Products").Location)
        End Sub

        ''' <summary>
        ''' Show/Hide Shapes and Relationships by kind, Hide All and Show All, and Show Relationship
        ''' Labels.
        ''' </summary>
        <Fact>
        Public Sub ShowHideShapesRelationshipsAndLabels()
            OpenOrders()
            For Each objKind As KeyValuePair(Of String, RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE) In {
                    New KeyValuePair(Of String, RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE)("Tables", RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.TABLE),
                    New KeyValuePair(Of String, RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE)("Views", RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.VIEW),
                    New KeyValuePair(Of String, RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE)("Stored Procedures", RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_STOREDPROCEDURE),
                    New KeyValuePair(Of String, RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE)("Functions", RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_FUNCTION)}
                Choose("Diagram", "Show/Hide Shapes", objKind.Key)
                Assert.All(Shapes(), Sub(s) Assert.Equal(s.RelationshipShapeType <> objKind.Value, s.Visible))
                Choose("Diagram", "Show/Hide Shapes", objKind.Key)
            Next
            Choose("Diagram", "Show/Hide Shapes", "Hide All...")
            Assert.DoesNotContain(Shapes(), Function(s) s.Visible)
            Choose("Diagram", "Show/Hide Shapes", "Show All...")
            Assert.All(Shapes(), Sub(s) Assert.True(s.Visible))

            For Each objKind As KeyValuePair(Of String, RelationshipsLine.RELATIONSHIP_TYPE) In {
                    New KeyValuePair(Of String, RelationshipsLine.RELATIONSHIP_TYPE)("Constraints", RelationshipsLine.RELATIONSHIP_TYPE.CONSTRAINT),
                    New KeyValuePair(Of String, RelationshipsLine.RELATIONSHIP_TYPE)("Depends", RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS),
                    New KeyValuePair(Of String, RelationshipsLine.RELATIONSHIP_TYPE)("Executes", RelationshipsLine.RELATIONSHIP_TYPE.EXECUTES)}
                Choose("Diagram", "Show/Hide Relationships", objKind.Key)
                Assert.All(Lines(), Sub(l) Assert.Equal(l.RelationshipType <> objKind.Value, l.Visible))
                Choose("Diagram", "Show/Hide Relationships", objKind.Key)
            Next
            Choose("Diagram", "Show/Hide Relationships", "Hide All...")
            Assert.DoesNotContain(Lines(), Function(l) l.Visible)
            Choose("Diagram", "Show/Hide Relationships", "Show All...")
            Assert.All(Lines(), Sub(l) Assert.True(l.Visible))

            Choose("Diagram", "Show Relationship Labels")
            Assert.All(Lines(), Sub(l) Assert.False(CType(l.Pivots(1), Aldeno.ERM.Pivot).Annotation.Visible))
            Choose("Diagram", "Show Relationship Labels")
            Assert.All(Lines(), Sub(l) Assert.True(CType(l.Pivots(1), Aldeno.ERM.Pivot).Annotation.Visible))
            Done()
        End Sub

        ''' <summary>View > Zoom Diagram: the four levels and the 20% steps.</summary>
        <Fact>
        Public Sub ZoomLevels()
            OpenOrders()
            For Each objStep As KeyValuePair(Of String, Integer) In {
                    New KeyValuePair(Of String, Integer)("50%", 50), New KeyValuePair(Of String, Integer)("150%", 150),
                    New KeyValuePair(Of String, Integer)("200%", 200), New KeyValuePair(Of String, Integer)("+20%", 220),
                    New KeyValuePair(Of String, Integer)("-20%", 200), New KeyValuePair(Of String, Integer)("100%", 100)}
                Choose("View", "Zoom Diagram", objStep.Key)
                Assert.Equal(objStep.Value, Diagram.Zoom)
            Next
            Done()
        End Sub

        ''' <summary>
        ''' Select All, Delete from Diagram, Undo and Redo (Redo offered only after an Undo).
        ''' </summary>
        <Fact>
        Public Sub EditCommands()
            OpenOrders()
            Choose("Edit", "Select All")
            Assert.All(Shapes(), Sub(s) Assert.True(s.Selected))
            Shapes().ToList().ForEach(Sub(s) s.Selected = (s.Key.ToString() = DB & "PlaceOrder"))
            Choose("Edit", "Delete from Diagram")
            Assert.DoesNotContain("PlaceOrder", Keys())
            Assert.False(Offered("Edit", "Redo"))

            Choose("Edit", "Undo")
            Assert.Contains("PlaceOrder", Keys())
            Choose("Edit", "Redo")
            Assert.DoesNotContain("PlaceOrder", Keys())

            Done()
        End Sub

        ''' <summary>
        ''' Ctrl+C, Ctrl+V (the hidden Edit > Copy and Paste): the copy of the selected shape is pasted
        ''' as a relationships shape, and the diagram draws it.
        ''' </summary>
        <Fact>
        Public Sub CopyAndPasteWithTheShortcuts()
            OpenOrders()
            Shape("Customers").Selected = True
            Press(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C)
            Press(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V)
            Done()
            Assert.Equal(7, Shapes().Length)
            Assert.Equal(2, Shapes().Count(Function(s) s.Caption = Shape("Customers").Caption))
            Diagram.RenderModel(Diagram.ClientRectangle)
        End Sub

        ''' <summary>Save As SVG writes the diagram as an SVG file.</summary>
        <Fact>
        Public Sub SaveAsSvgWritesTheDiagram()
            OpenOrders()
            Dim szFile As String = Path.Combine(Path.GetTempPath(), "DiagramJobs-" & Guid.NewGuid().ToString("N") & ".svg")
            Act(Sub(frm As Form)
                    All(Of ComboBox)(frm).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = szFile
                    All(Of Button)(frm).First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
                End Sub)
            Reply("No")
            Choose("Diagram", "Save As SVG...")
            Done()
            Try
                Assert.Contains("<svg", File.ReadAllText(szFile))
                Assert.Contains("Customers", File.ReadAllText(szFile))
            Finally
                File.Delete(szFile)
            End Try
        End Sub

        ''' <summary>
        ''' The Diagram Overview pane shows the diagram and a click in it scrolls the diagram; the Code
        ''' Preview pane shows the script of the selected shape's object.
        ''' </summary>
        <Fact>
        Public Sub OverviewAndCodePreviewPanes()
            OpenOrders()
            Choose("Diagram", "Diagram Overview")
            Dim ctlOverview As Aldeno.ERM.Overview = Find(Of Aldeno.ERM.Overview)(m_frm, "Overview")
            Assert.True(ctlOverview.Visible)
            Assert.Same(Diagram, ctlOverview.Model)
            Raise(ctlOverview, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, ctlOverview.Width - 1, ctlOverview.Height - 1, 0))
            Assert.NotEqual(Point.Empty, Diagram.AutoScrollPosition)

            Choose("Diagram", "Code Preview")
            Shape("Customers").Selected = True
            Done()
            Assert.StartsWith("CREATE TABLE [dbo].[Customers]", Find(Of Control)(m_frm, "CodeMax_CodePreview").Text)
        End Sub

        ''' <summary>
        ''' Save names the diagram and adds it to the project under the database's Diagrams folder;
        ''' opening that node reopens the diagram as saved, and Refresh Diagram reads it again.
        ''' </summary>
        <Fact>
        Public Sub SaveAddsTheDiagramToTheProjectAndOpeningItRestoresIt()
            OpenOrders()
            Dim objSaved As Point = Shape("Orders").Location
            Type("Orders and friends")
            Reply("OK")
            Choose("File", "Save")
            Done()

            Dim ndDiagram As UltraTreeNode = Descendants(Expand("Server Groups", "Main Group", "SAMPLE [MSSQL 2000]", "Databases", "Shop", "Diagrams")).Single(Function(n) n.Text = "Orders and friends")
            ndDiagram.Selected = True
            Choose("View", "Open")
            Assert.Equal("Diagram - SAMPLE.Shop.Orders and friends", Documents.FocusedDocument.Text)
            Assert.Equal(ORDERS_DIAGRAM, Keys())
            Assert.Equal(objSaved, Shape("Orders").Location)
            Assert.True(Diagram.IsArchive)

            ChooseFromContextMenu(Diagram, "Refresh Diagram")
            Done()
            Assert.False(Diagram.IsArchive)
            Assert.Equal(ORDERS_DIAGRAM, Keys())
        End Sub

        ''' <summary>Closing a diagram's tab closes its window and stops the overview that showed it.</summary>
        <Fact>
        Public Sub ClosingTheTabClosesTheDiagramAndStopsTheOverview()
            OpenOrders()
            Choose("Diagram", "Diagram Overview")
            Dim frmDiagram As Form = m_frm.MdiChildren.Single()
            Dim ctlStrip As TabControl = Documents.TabStrips(0)
            ctlStrip.ContextMenuStrip.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = "Close").PerformClick()
            Done()
            Assert.True(frmDiagram.IsDisposed)
            Assert.Empty(m_frm.MdiChildren)
            Assert.Equal(0, Documents.TabStrips.Count)
            Assert.Null(Find(Of Aldeno.ERM.Overview)(m_frm, "Overview").Model)
        End Sub

#End Region

#Region " The user "

        Private Sub OpenOrders()
            NewProject()
            Table("Orders (dbo)").Selected = True
            Choose("View", "Open Relationships Diagram")
        End Sub

        Private Function Offered(ByVal ParamArray arrPath() As String) As Boolean
            Dim mnuItem As ToolStripItem = MenuItem(arrPath)
            Return mnuItem IsNot Nothing AndAlso mnuItem.Enabled
        End Function

        ''' <summary>Opens the control's context menu and clicks the command.</summary>
        Private Sub ChooseFromContextMenu(ByVal ctl As Control, ByVal szCommand As String)
            ctl.ContextMenuStrip.Show(ctl, New Point(5, 5))
            Dim mnuItem As ToolStripItem = ctl.ContextMenuStrip.Items.Cast(Of ToolStripItem).First(Function(i) i.Available AndAlso i.Text.Replace("&", "") = szCommand)
            ctl.ContextMenuStrip.Close()
            Assert.True(mnuItem.Enabled, szCommand & " is offered")
            mnuItem.PerformClick()
        End Sub

        ''' <summary>Presses the keys in the diagram, as the main form takes a shortcut.</summary>
        Private Sub Press(ByVal keyData As System.Windows.Forms.Keys)
            m_frm.GetType().GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m_frm, {Message.Create(Diagram.Handle, &H100, IntPtr.Zero, IntPtr.Zero), keyData})
        End Sub

        ''' <summary>Runs Add/Remove Related Shapes, pressing the dialog's button and then OK.</summary>
        Private Sub Related(ByVal szButton As String)
            m_colSteps.Enqueue(Function(frm As Form) If(TypeOf frm Is frmPopUp_Relationships_AddRelatedShapes, _
                Sub()
                    Find(Of Button)(frm, szButton).PerformClick()
                    All(Of Button)(frm).First(Function(b) b.Text = "OK").PerformClick()
                End Sub, Nothing))
            Choose("Diagram", "Add/Remove Related Shapes...")
            Done()
        End Sub

        ''' <summary>Drops the tree's selection on the diagram at the client point, as a drag from the tree ends.</summary>
        Private Sub Drop(ByVal objPoint As Point)
            Dim objScreen As Point = Diagram.PointToScreen(objPoint)
            Raise(Diagram, "OnDragDrop", New DragEventArgs(New DataObject(Tree.SelectedNodes), 0, objScreen.X, objScreen.Y, DragDropEffects.All, DragDropEffects.Move))
        End Sub

        Private ReadOnly Property Documents() As DocumentManager.DocumentManager
            Get
                Return Find(Of DocumentManager.DocumentManager)(m_frm, "DocumentManager")
            End Get
        End Property

        ''' <summary>The diagram of the focused tab.</summary>
        Private ReadOnly Property Diagram() As ctlERMRelationshipsDiagram
            Get
                Return Find(Of ctlERMRelationshipsDiagram)(Documents.FocusedDocument.Control, "ERMDiagram")
            End Get
        End Property

        Private Function Shapes() As RelationshipsShape()
            Return Diagram.Shapes.Cast(Of DictionaryEntry).Select(Function(e) CType(e.Value, RelationshipsShape)).ToArray()
        End Function

        Private Function Lines() As RelationshipsLine()
            Return Diagram.Lines.Cast(Of DictionaryEntry).Select(Function(e) CType(e.Value, RelationshipsLine)).ToArray()
        End Function

        Private Function Shape(ByVal szName As String) As RelationshipsShape
            Return CType(Diagram.Shapes(DB & szName), RelationshipsShape)
        End Function

        ''' <summary>The names of the objects on the diagram, sorted.</summary>
        Private Function Keys() As String()
            Return Shapes().Select(Function(s) s.Key.ToString().Replace(DB, "")).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
        End Function

        Private Function Table(ByVal szName As String) As UltraTreeNode
            Return Expand("Server Groups", "Main Group", "SAMPLE [MSSQL 2000]", "Databases", "Shop", "Tables").Nodes.Cast(Of UltraTreeNode).Single(Function(n) n.Text = szName)
        End Function

        Private Shared Function Descendants(ByVal nd As UltraTreeNode) As IEnumerable(Of UltraTreeNode)
            Return nd.Nodes.Cast(Of UltraTreeNode).SelectMany(Function(n) {n}.Concat(Descendants(n)))
        End Function

        Private Shared Sub Raise(ByVal ctl As Control, ByVal szMethod As String, ByVal e As EventArgs)
            ctl.GetType().GetMethod(szMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(ctl, {e})
        End Sub

#End Region

    End Class

End Namespace
