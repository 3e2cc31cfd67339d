' Exercises the diagram component's supporting parts through their public calls: radial, flow and
' grid layouts, flowchart building, the palette, the overview thumbnail, hyperlink actions and the
' undo list. Components are built through TrialNotice.Create, which takes a factory and returns
' what it builds, while plain collections such as Shapes, Lines and UndoList are made directly.
' Each layout test follows the same order: load nodes from the shapes, link them from the lines,
' run a layout, then ApplyLayout, and shape locations are read only after that last step. Every
' test builds its own chart or collections rather than sharing them.
Imports Aldeno.ERM
Imports Aldeno.ERM.Editing
Imports Aldeno.ERM.FlowCharting
Imports Aldeno.ERM.Palettes

Namespace ERM

    ''' <summary>
    ''' The component's layouts, flowchart, palette, overview, action and undo list, each driven
    ''' through its public calls.
    ''' </summary>
    Public Class ComponentTests

        ''' <summary>
        ''' Each flowchart test starts from a fresh 800 by 600 chart made through
        ''' TrialNotice.Create.
        ''' </summary>
        Private Shared Function NewChart() As FlowChart
            Dim objChart As FlowChart = TrialNotice.Create(Function() New FlowChart())
            objChart.Size = New Size(800, 600)
            Return objChart
        End Function

        ''' <summary>
        ''' Plain Euclidean distance, returned as a Double, so a leaf at (350, 0) and a hub at (0,
        ''' 0) give exactly 350.
        ''' </summary>
        Private Shared Function Distance(ByVal a As Point, ByVal b As Point) As Double
            Return Math.Sqrt((a.X - b.X) ^ 2 + (a.Y - b.Y) ^ 2)
        End Function

        <Fact>
        Public Sub RadialLayoutAsTheProgramCallsIt()
            ' The program lays out a relationships diagram this way: a table with three related
            ' tables ends up with the three around it, 350 away.
            Dim objChart As FlowChart = NewChart()
            ' All three leaves start at the same point (10, 10), so the later Distinct check
            ' passes only if the layout spreads them apart.
            Dim objHub As FlowShape = objChart.AddFlowShape("hub", New Point(0, 0), FlowShape.FlowShapeType.Process, New Size(100, 60))
            For Each strKey As String In New String() {"a", "b", "c"}
                Dim objLeaf As FlowShape = objChart.AddFlowShape(strKey, New Point(10, 10), FlowShape.FlowShapeType.Process, New Size(100, 60))
                objChart.AddFlowLine("to" & strKey, objHub, objLeaf, Line.LineStyleEnum.Line)
            Next

            ' Nodes come from the shapes before the lines link them as children, and ApplyLayout
            ' runs before any location is read.
            With objChart.InternalLayout
                .NodesFromShapes(objChart.Shapes)
                .ChildNodesFromLines(objChart.Lines)
                ' With both arguments at 350, the test expects a return of 1 for this single hub
                ' with three leaves, and every leaf exactly 350 from the hub.
                Assert.Equal(1, .LayoutRadial(350, 350))
                .ApplyLayout()
            End With

            Dim arrLeaves As New List(Of Point)
            For Each strKey As String In New String() {"a", "b", "c"}
                ' Precision 0 makes xUnit round both values to whole numbers, so integer Point
                ' coordinates giving 349.6 still count as 350.
                Assert.Equal(350, Distance(objChart.Shapes("hub").Location, objChart.Shapes(strKey).Location), 0)
                arrLeaves.Add(objChart.Shapes(strKey).Location)
            Next
            ' Points compare by value, so three different spots give 3, while a layout that
            ' stacked the leaves would give 1.
            Assert.Equal(3, arrLeaves.Distinct().Count())
        End Sub

        <Fact>
        Public Sub FlowAndGridLayouts()
            ' root -> kid1, kid2, laid out as a flow and then as a grid, on plain collections.
            Dim objShapes As New Shapes
            Dim objLines As New Lines
            For Each strKey As String In New String() {"root", "kid1", "kid2"}
                ' Shapes.Add returns the new shape, so its Type is set in the same statement; all
                ' three start stacked at (500, 500).
                objShapes.Add(strKey, New Point(500, 500)).Type = Shape.ShapeType.Rectangle
            Next
            objLines.Add("l1", objShapes("root"), objShapes("kid1"))
            objLines.Add("l2", objShapes("root"), objShapes("kid2"))
            ' A standalone Layout works on plain collections, with no chart behind them.
            Dim objLayout As Layouts.Layout = TrialNotice.Create(Function() New Layouts.Layout())
            objLayout.NodesFromShapes(objShapes)
            objLayout.ChildNodesFromLines(objLines)

            ' The test expects children one level down to sit 100 below the root and 200 apart
            ' from each other; root at Y = y puts both kids at y + 100.
            objLayout.LayoutFlow(200, 100)
            objLayout.ApplyLayout()
            Dim ptRoot As Point = objShapes("root").Location
            Assert.Equal(ptRoot.Y + 100, objShapes("kid1").Location.Y)
            Assert.Equal(ptRoot.Y + 100, objShapes("kid2").Location.Y)
            ' Abs lets either child be the left one, since only their spacing is pinned.
            Assert.Equal(200, Math.Abs(objShapes("kid1").Location.X - objShapes("kid2").Location.X))

            ' Rows of cells 100 apart across 250, in key order: kid1, kid2, then root below.
            objLayout.Arrange(250, 100, 100, 0, 0)
            objLayout.ApplyLayout()
            ' Two 100-wide cells fit in 250 at X 0 and 100, but a third would span 200 to 300 and
            ' overrun, so root wraps to (0, 100).
            Assert.Equal(New Point(0, 0), objShapes("kid1").Location)
            Assert.Equal(New Point(100, 0), objShapes("kid2").Location)
            Assert.Equal(New Point(0, 100), objShapes("root").Location)
        End Sub

        <Fact>
        Public Sub FlowChartAddsProcessesDecisionsAndLines()
            Dim objChart As FlowChart = NewChart()
            Dim objStart As FlowShape = objChart.AddFlowShape("start", New Point(100, 50), FlowShape.FlowShapeType.Terminator, New Size(120, 60))
            ' AddProcess takes the parent shape and returns a Process that holds both the new
            ' shape and the line joining the parent to it.
            Dim objStep As Process = objChart.AddProcess("step", objStart, New Size(120, 60))
            ' A vertical chart puts the step one spacing (100) below and centred on its parent.
            Assert.Equal(New Point(100, 150), objStep.FlowShape.Location)
            ' The line runs from parent to child: its first pivot is on start and its last pivot
            ' on the new step.
            Assert.Same(objStart, objStep.FlowLine.FirstPivot.Shape)
            Assert.Same(objStep.FlowShape, objStep.FlowLine.LastPivot.Shape)

            ' The text and type pairs describe the two branch shapes; the decision hangs under
            ' step like any other child.
            Dim objDecision As Decision = objChart.AddDecision(objStep.FlowShape, "ask", New Size(120, 60), "yes", FlowShape.FlowShapeType.Process, "no", FlowShape.FlowShapeType.Process)
            ' The false branch goes on down the flow, the true branch to the side.
            Dim ptAsk As Point = objDecision.DecisionShape.Location
            ' The false shape sits 100 below the decision and the true shape 200 to its right.
            Assert.Equal(ptAsk.Y + 100, objDecision.FalseShape.Location.Y)
            Assert.Equal(ptAsk.X + 200, objDecision.TrueShape.Location.X)
            Assert.Same(objDecision.DecisionShape, objDecision.TrueLine.FirstPivot.Shape)

            Dim objLoop As FlowLine = objChart.AddFlowLine("back", objDecision.FalseShape, objStep.FlowShape, Line.LineStyleEnum.Line)
            Assert.Same(objLoop, objChart.Lines("back"))
            ' Start, step, decision and its two branches make 5 shapes; step's link, the
            ' decision's link, its two branch lines and the loop back make 5 lines.
            Assert.Equal(5, objChart.Shapes.Count)
            Assert.Equal(5, objChart.Lines.Count)
            Assert.Equal(FlowShape.FlowShapeType.Decision, objDecision.DecisionShape.Type)

            ' A parent that is not in the chart is refused.
            Dim objStray As New FlowShape(FlowShape.FlowShapeType.Process, objChart.Font, 50, 50)
            ' ThrowsAny accepts any exception type, so the test pins only that the call fails, not
            ' how it fails.
            Assert.ThrowsAny(Of Exception)(Function() objChart.AddProcess("x", objStray, New Size(50, 50)))
        End Sub

        <Fact>
        Public Sub PaletteArrangesItsShapesByKey()
            Dim objPalette As Palette = TrialNotice.Create(Function() New Palette())
            ' Keys go in as c, a, b, so the positions checked below show ordering by key rather
            ' than by insertion.
            For Each strKey As String In New String() {"c", "a", "b"}
                Dim objShape As Shape = objPalette.Shapes.Add(strKey, New Point(150, 150))
                objShape.Type = Shape.ShapeType.Rectangle
                objShape.Annotations.Add("Text", objPalette.Font, strKey)
            Next
            ' Palette items are tools: they cannot be moved or scaled by the user.
            Assert.False(objPalette.Shapes("a").AllowMove)

            ' Each cell is 60 by 60, so a, b and c land at X 0, 60 and 120 on one row.
            objPalette.Arrange(New Size(60, 60))
            Assert.Equal(New Point(0, 0), objPalette.Shapes("a").Location)
            Assert.Equal(New Point(60, 0), objPalette.Shapes("b").Location)
            Assert.Equal(New Point(120, 0), objPalette.Shapes("c").Location)
        End Sub

        <Fact>
        Public Sub OverviewDrawsTheModelAndScrollsIt()
            ' A scrolling model on a shown form, as the program hosts it.
            Dim objModel As Model = TrialNotice.Create(Function() New Model())
            ' The 400 by 300 view is far smaller than the 2000 by 1500 model, which leaves room to
            ' scroll.
            objModel.Size = New Size(400, 300)
            objModel.AutoScroll = True
            objModel.ModelSize = New Size(2000, 1500)
            Dim objForm As New Form
            objForm.Controls.Add(objModel)
            ' Showing the form gives the model a window handle, which WinForms scrolling needs.
            objForm.Show()
            Dim objShape As Shape = objModel.Shapes.Add("far", New Point(1000, 1000))
            objShape.Type = Shape.ShapeType.Rectangle
            objShape.BackColor = Color.Red

            Dim objOverview As Overview = TrialNotice.Create(Function() New Overview())
            objOverview.Model = objModel
            ' Zoom 20: the shape at (1000, 1000) is drawn at (200, 200) in the thumbnail.
            Dim objPixel As Color = objOverview.Bitmap.GetPixel(205, 205)
            ' A red fill at (205, 205), just inside the scaled shape, has R above G; the colour
            ' text becomes the failure message.
            Assert.True(objPixel.R > objPixel.G, objPixel.ToString)

            ' A click at (100, 60) is model (500, 300); the model scrolls so that point is central.
            objOverview.PositionModel(New MouseEventArgs(MouseButtons.Left, 1, 100, 60, 0))
            ' Centring model (500, 300) in a 400 by 300 view puts its top-left at (500 - 200, 300
            ' - 150) = (300, 150), and WinForms reports AutoScrollPosition negated.
            Assert.Equal(New Point(-300, -150), objModel.AutoScrollPosition)
            ' Disposing the form also disposes the model it holds.
            objForm.Dispose()
        End Sub

        <Fact>
        Public Sub ActionOpensAHyperlinkInTheGivenBrowser()
            ' The "browser" is a script that writes down the address it was given.
            Dim strDir As String = Path.Combine(Path.GetTempPath(), "erm_action_" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(strDir)
            Dim strBrowser As String = Path.Combine(strDir, "browser.sh")
            Dim strOut As String = Path.Combine(strDir, "opened.txt")
            ' The script writes its first argument into opened.txt, and its lines end with vbLf
            ' alone so sh reads them cleanly.
            File.WriteAllText(strBrowser, "#!/bin/sh" & vbLf & "echo ""$1"" > '" & strOut & "'" & vbLf)
            ' WaitForExit makes sure the execute bit is set before the action launches the script.
            Diagnostics.Process.Start("chmod", "+x " & strBrowser).WaitForExit()

            Dim objAction As Action = TrialNotice.Create(Function() New Action())
            ' OpenHyperlink receives the address together with the program to open it with.
            objAction.OpenHyperlink("http://localhost/erm", strBrowser)

            ' The script runs in a separate process, so the test polls for up to 10 seconds;
            ' AndAlso binds tighter than OrElse, so the loop ends on a non-empty file or on
            ' timeout.
            Dim dteUntil As Date = Date.Now.AddSeconds(10)
            Do Until File.Exists(strOut) AndAlso File.ReadAllText(strOut).Trim() <> "" OrElse Date.Now > dteUntil
                Threading.Thread.Sleep(50)
            Loop
            Assert.Equal("http://localhost/erm", File.ReadAllText(strOut).Trim())
            ' The folder is removed only when the assertion above has passed.
            Directory.Delete(strDir, True)
        End Sub

        <Fact>
        Public Sub UndoAndRedoWalkThePointsInOrder()
            Dim objShapes As New Shapes
            Dim objLines As New Lines
            Dim objUndo As New UndoList
            Dim objShape As Shape = objShapes.Add("s", New Point(10, 10))
            objShape.Type = Shape.ShapeType.Rectangle
            ' Each point is recorded after the change it describes, leaving three points: the add
            ' at (10, 10) and the edits to (50, 50) and (90, 90).
            objUndo.Add(objShape, UndoPoint.UndoActionEnum.Add)
            objShape.Location = New Point(50, 50)
            objUndo.Add(objShape, UndoPoint.UndoActionEnum.Edit)
            objShape.Location = New Point(90, 90)
            objUndo.Add(objShape, UndoPoint.UndoActionEnum.Edit)

            ' Each undo reverses the newest point still applied.
            objUndo.Undo(objShapes, objLines)
            Assert.Equal(New Point(50, 50), objShapes("s").Location)
            objUndo.Undo(objShapes, objLines)
            Assert.Equal(New Point(10, 10), objShapes("s").Location)
            objUndo.Undo(objShapes, objLines)
            ' Undoing the Add removes the shape from the collection passed to Undo.
            Assert.False(objShapes.ContainsKey("s"))
            ' A pointer of -1 means no point remains applied.
            Assert.Equal(-1, objUndo.UndoPointer)

            ' Redo makes each change again, in the order it was made.
            objUndo.Redo(objShapes, objLines)
            ' Redoing the Add puts the shape back where it was when it was added.
            Assert.Equal(New Point(10, 10), objShapes("s").Location)
            objUndo.Redo(objShapes, objLines)
            Assert.Equal(New Point(50, 50), objShapes("s").Location)
            objUndo.Redo(objShapes, objLines)
            Assert.Equal(New Point(90, 90), objShapes("s").Location)
            ' Three points give a last index of 2, so the pointer ends there once everything is
            ' redone.
            Assert.Equal(2, objUndo.UndoPointer)
        End Sub

        <Fact>
        Public Sub UndoRestoresAFlowShapeAsAFlowShape()
            Dim objShapes As New Shapes
            Dim objLines As New Lines
            Dim objUndo As New UndoList
            ' The FlowShape is built directly and added under the key "d".
            Dim objShape As New FlowShape(FlowShape.FlowShapeType.Decision, SystemFonts.DefaultFont, 100, 60)
            objShapes.Add("d", objShape)
            objUndo.Add(objShape, UndoPoint.UndoActionEnum.Add)
            objShape.Type = FlowShape.FlowShapeType.Process
            objUndo.Add(objShape, UndoPoint.UndoActionEnum.Edit)
            ' The shape leaves the collection before its Remove point is recorded, in keeping with
            ' the Add and Edit points.
            objShapes.Remove("d")
            objUndo.Add(objShape, UndoPoint.UndoActionEnum.Remove)

            ' Undoing the Remove must bring back a FlowShape, not a plain Shape, carrying the type
            ' from the last Edit.
            objUndo.Undo(objShapes, objLines)
            Dim objBack As FlowShape = Assert.IsType(Of FlowShape)(objShapes("d"))
            Assert.Equal(FlowShape.FlowShapeType.Process, objBack.Type)
            ' objBack is checked again, so undoing the Edit must update that same restored
            ' instance back to Decision.
            objUndo.Undo(objShapes, objLines)
            Assert.Equal(FlowShape.FlowShapeType.Decision, objBack.Type)
        End Sub

    End Class

End Namespace
