' Drives Model through the same mouse and key handlers the window uses, by way of the MouseModel
' subclass, and checks hit testing, resizing, rubber-band selection, moves with undo and redo,
' clipboard commands, events, modes, zoom, saving and loading, grouping and text editing. Every
' test starts from NewModel's two linked rectangles in a 400 by 300 model. Press, Hover, Drag and
' Release take client pixels; at the default zoom these match model coordinates, so (60, 60) falls
' inside the first rectangle. Selection is read back through Selected, which sorts the keys so
' comparisons never depend on dictionary order.
Imports Aldeno.ERM

Namespace ERM

    Public Class ModelTests

        ''' <summary>
        ''' A Model whose mouse and key handlers are called the way the window calls them.
        ''' </summary>
        Friend Class MouseModel
            Inherits Model

            ''' <summary>
            ''' A left press with one click, as WinForms sends it; Release mirrors it.
            ''' </summary>
            Public Sub Press(ByVal x As Integer, ByVal y As Integer)
                OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
            End Sub

            Public Sub Hover(ByVal x As Integer, ByVal y As Integer)
                ' No button and zero clicks, so the model sees a plain move rather than a drag.
                OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
            End Sub

            Public Sub Drag(ByVal x As Integer, ByVal y As Integer)
                ' The left button is held during the move, which makes it a drag.
                OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, x, y, 0))
            End Sub

            Public Sub Release(ByVal x As Integer, ByVal y As Integer)
                OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
            End Sub

            Public Function KeyDown(ByVal keyData As Keys) As Boolean
                ' &H100 is the Windows key-down message; ProcessCmdKey returns True when the model
                ' handles the key, which the undo test asserts.
                Return ProcessCmdKey(Message.Create(IntPtr.Zero, &H100, IntPtr.Zero, IntPtr.Zero), keyData)
            End Function

            Public Sub Type(ByVal c As Char)
                ' Typed characters go through OnKeyPress, separate from the command keys sent
                ' through KeyDown.
                OnKeyPress(New KeyPressEventArgs(c))
            End Sub

        End Class

        ''' <summary>
        ''' A 400 by 300 model with two 100 by 60 rectangles at (40,40) and (240,40) joined by a line.
        ''' </summary>
        Friend Shared Function NewModel() As MouseModel
            Dim objModel As MouseModel = TrialNotice.Create(Function() New MouseModel())
            objModel.Size = New Size(400, 300)
            objModel.PerformLayout()

            Dim objFirst As Shape = objModel.Shapes.Add("first", New Point(40, 40))
            objFirst.Type = Shape.ShapeType.Rectangle
            Dim objSecond As Shape = objModel.Shapes.Add("second", New Point(240, 40))
            objSecond.Type = Shape.ShapeType.Rectangle
            ' The line runs from the right side of first to the left side of second.
            objModel.Lines.Add("line", objFirst, objSecond, Pivot.DockEnum.Right, Pivot.DockEnum.Left)
            objModel.Refresh()
            Return objModel
        End Function

        Private Shared Function Selected(ByVal objModel As Model) As String
            Dim arrKeys As New List(Of String)
            ' SelectedShapes enumerates as DictionaryEntry items whose keys are the shape keys.
            For Each objEntry As DictionaryEntry In objModel.SelectedShapes
                arrKeys.Add(CStr(objEntry.Key))
            Next
            arrKeys.Sort()
            Return String.Join(",", arrKeys)
        End Function

        <Fact>
        Public Sub ShapesAndLinesAreAddedFoundAndRemovedByCode()
            Dim objModel As MouseModel = NewModel()
            Dim objFirst As Shape = objModel.Shapes("first")

            Assert.Same(objFirst, objModel.ShapeFromModel(60, 60))
            ' (190, 70) lies on the line: between first's right edge at 140 and second's left edge
            ' at 240, at mid-height 40 + 30.
            Assert.Same(objModel.Lines("line"), objModel.LineFromModel(190, 70))
            Assert.Equal(1, objModel.LinesFromShape(objFirst).Count)
            Assert.Equal(2, objModel.ShapesFromLine(objModel.Lines("line")).Count)

            ' Removing a shape also removes the line attached to it, as the line count of 0 shows.
            objModel.RemoveShape(objFirst)

            Assert.False(objModel.Shapes.ContainsKey("first"))
            Assert.Equal(0, objModel.Lines.Count)
            Assert.Null(objModel.ShapeFromModel(60, 60))
        End Sub

        <Fact>
        Public Sub DraggingTheCornerHandleResizesTheShape()
            Dim objModel As MouseModel = NewModel()

            ' The press and release select first; (140, 100) is its bottom-right corner (40 + 100,
            ' 40 + 60), where the diagonal resize cursor shows.
            objModel.Press(60, 60)
            objModel.Release(60, 60)
            objModel.Hover(140, 100)
            Assert.Equal(Cursors.SizeNWSE, objModel.Cursor)

            objModel.Press(140, 100)
            objModel.Drag(170, 120)
            objModel.Release(170, 120)

            Assert.Equal(New Point(40, 40), objModel.Shapes("first").Location)
            ' Dragging the corner by (30, 20) keeps the top-left fixed and grows 100 by 60 to 130
            ' by 80.
            Assert.Equal(New Size(130, 80), objModel.Shapes("first").Size)
        End Sub

        <Fact>
        Public Sub RubberBandSelectsTheShapesItCrosses()
            Dim objModel As MouseModel = NewModel()

            ' The band from (5, 5) to (100, 150) ends inside first, which spans X 40 to 140, so
            ' crossing is enough; second starts at X 240.
            objModel.Press(5, 5)
            objModel.Drag(100, 150)
            objModel.Release(100, 150)
            Assert.Equal("first", Selected(objModel))

            objModel.Press(5, 5)
            ' Reaching X 390 crosses second as well, which spans X 240 to 340.
            objModel.Drag(390, 150)
            objModel.Release(390, 150)
            Assert.Equal("first,second", Selected(objModel))

            ' A click on empty space clears the selection.
            objModel.Press(5, 250)
            objModel.Release(5, 250)
            Assert.Equal("", Selected(objModel))
        End Sub

        <Fact>
        Public Sub PressSelectsDragMovesAndUndoAndRedoTheMove()
            Dim objModel As MouseModel = NewModel()

            objModel.Press(60, 60)
            Assert.Equal("first", Selected(objModel))
            objModel.Drag(110, 160)
            objModel.Release(110, 160)
            objModel.Press(110, 160)
            objModel.Drag(130, 170)
            objModel.Release(130, 170)
            ' The first drag moves (40, 40) by (50, 100) to (90, 140) and the second by (20, 10)
            ' to (110, 150); the unselected second shape stays put.
            Assert.Equal(New Point(110, 150), objModel.Shapes("first").Location)
            Assert.Equal(New Point(240, 40), objModel.Shapes("second").Location)

            ' Ctrl+Z undoes only the latest move, going back to (90, 140).
            Assert.True(objModel.KeyDown(Keys.Control Or Keys.Z))
            Assert.Equal(New Point(90, 140), objModel.Shapes("first").Location)

            ' Ctrl+Y redoes that move.
            Assert.True(objModel.KeyDown(Keys.Control Or Keys.Y))
            Assert.Equal(New Point(110, 150), objModel.Shapes("first").Location)
        End Sub

        <Fact>
        Public Sub CopyPasteCutAndDeleteThroughDoCommand()
            Dim objModel As MouseModel = NewModel()
            ' A paste with nothing copied adds no shape.
            objModel.DoCommand("paste")
            Assert.Equal(2, objModel.Shapes.Count)
            objModel.Shapes("first").Selected = True

            ' The copy keeps the shape as it was when copied.
            objModel.DoCommand("copy")
            objModel.Shapes("first").Location = New Point(10, 200)
            objModel.DoCommand("paste")
            Assert.Equal(3, objModel.Shapes.Count)
            Dim objPasted As Shape = objModel.SelectedShapes.Values.Cast(Of Shape).Single()
            ' The copy lands 50 right and 50 down from the copied (40, 40), not from the later
            ' (10, 200), and it alone is selected.
            Assert.Equal(New Point(90, 90), objPasted.Location)

            ' Cut removes the selected copy; a paste given a point places it there and keeps its
            ' key.
            objModel.DoCommand("cut")
            Assert.Equal(2, objModel.Shapes.Count)
            objModel.DoCommand("paste", New Point(200, 200))
            Assert.Equal(3, objModel.Shapes.Count)
            Assert.Equal(New Point(200, 200), objModel.Shapes(objPasted.Key).Location)

            ' The pasted shape is still selected, so delete removes it.
            objModel.DoCommand("delete")
            Assert.Equal(2, objModel.Shapes.Count)
            Assert.False(objModel.Shapes.ContainsKey(objPasted.Key))
        End Sub

        <Fact>
        Public Sub WireframeDragMovesTheShapeOnRelease()
            Dim objModel As MouseModel = NewModel()
            objModel.ActionStyle = Model.ActionStyleEnum.Wireframe

            objModel.Press(60, 60)
            objModel.Drag(110, 160)
            ' In wireframe style the shape stays put during the drag while an outline path is
            ' drawn.
            Assert.Equal(New Point(40, 40), objModel.Shapes("first").Location)
            Assert.NotNull(objModel.Render.ActionPath)

            objModel.Release(110, 160)
            ' The (50, 100) move is applied only on release, and the outline is cleared at the
            ' same time.
            Assert.Equal(New Point(90, 140), objModel.Shapes("first").Location)
            Assert.Null(objModel.Render.ActionPath)
        End Sub

        <Fact>
        Public Sub CollectionAndPointerEventsReachTheHost()
            Dim objModel As MouseModel = NewModel()
            Dim arrEvents As New List(Of String)
            ' Each handler appends a name, so the list records the order in which events fire.
            AddHandler objModel.ShapeAdded, Sub(sender) arrEvents.Add("ShapeAdded")
            AddHandler objModel.ShapeRemoved, Sub(sender) arrEvents.Add("ShapeRemoved")
            AddHandler objModel.LineRemoved, Sub(sender) arrEvents.Add("LineRemoved")
            AddHandler objModel.PivotAnchorChanged, Sub(sender) arrEvents.Add("PivotAnchorChanged")
            AddHandler objModel.ShapeEnter, Sub(sender, e) arrEvents.Add("ShapeEnter " & CType(sender, Shape).Key.ToString)
            AddHandler objModel.ShapeLeave, Sub(sender, e) arrEvents.Add("ShapeLeave " & CType(sender, Shape).Key.ToString)

            ' A hover into first and then out to empty space gives Enter followed by Leave.
            objModel.Hover(60, 60)
            objModel.Hover(5, 250)
            CType(objModel.Lines("line").Pivots(0), Pivot).Anchor = Pivot.AnchorEnum.X
            objModel.Shapes.Add("third", New Point(100, 200))
            ' Removing second takes its line away first, so LineRemoved comes before ShapeRemoved.
            objModel.RemoveShape(objModel.Shapes("second"))

            Assert.Equal({"ShapeEnter first", "ShapeLeave first", "PivotAnchorChanged", "ShapeAdded", "LineRemoved", "ShapeRemoved"}, arrEvents.ToArray())
        End Sub

        <Fact>
        Public Sub PressInAddShapesModeAddsAShape()
            Dim objModel As MouseModel = NewModel()
            ' In this mode a press on empty space adds a shape rather than starting a selection.
            objModel.InteractiveMode = Model.InteractiveModeEnum.AddShapes

            objModel.Press(300, 250)
            objModel.Release(300, 250)

            Assert.Equal(3, objModel.Shapes.Count)
            Dim objAdded As Shape = objModel.ShapeFromModel(295, 245)
            Assert.NotNull(objAdded)
            ' The new shape's bottom-right corner sits at the pressed point, so (295, 245), just
            ' above and left of it, hits the shape.
            Assert.Equal(New Point(300, 250), New Point(objAdded.Rectangle.Right, objAdded.Rectangle.Bottom))
        End Sub

        <Fact>
        Public Sub DragFromAShapeInAddLinesModeDrawsALineToTheOther()
            Dim objModel As MouseModel = NewModel()
            objModel.InteractiveMode = Model.InteractiveModeEnum.AddLines

            objModel.Press(60, 60)
            ' The drag starts inside first and ends inside second at (260, 70), which joins the
            ' two shapes.
            objModel.Drag(200, 120)
            objModel.Drag(260, 70)
            objModel.Release(260, 70)

            ' The new line joins the existing one and is left as the only selected line.
            Assert.Equal(2, objModel.Lines.Count)
            Dim objLine As Line = objModel.SelectedLines.Values.Cast(Of Line).Single()
            Assert.Same(objModel.Shapes("first"), objLine.FirstPivot.Shape)
            Assert.Same(objModel.Shapes("second"), objLine.LastPivot.Shape)
        End Sub

        <Fact>
        Public Sub ZoomIsAPercentage()
            Dim objModel As MouseModel = NewModel()

            objModel.Zoom = 200

            Assert.Equal(200, objModel.Zoom)
            Assert.Equal(2.0F, objModel.Render.Zoom)
            ' At 200 percent, client (100, 50) halves to model (50, 25), and client (100, 100)
            ' maps to (50, 50), inside first.
            Assert.Equal(New Point(50, 25), objModel.PointToModel(100, 50))
            Assert.Same(objModel.Shapes("first"), objModel.ShapeFromPoint(100, 100))
        End Sub

        <Fact>
        Public Sub SaveAndLoadRoundTrip()
            Dim objModel As MouseModel = NewModel()
            objModel.Zoom = 150
            objModel.ActionStyle = Model.ActionStyleEnum.Wireframe
            ' The temporary file is deleted in Finally even when an assertion fails.
            Dim strPath As String = System.IO.Path.GetTempFileName()

            Try
                objModel.SaveModel(strPath)
                Dim objLoaded As Model = TrialNotice.Create(Function() New Model())
                objLoaded.LoadModel(strPath)

                Assert.Equal(New Point(240, 40), objLoaded.Shapes("second").Location)
                ' After loading, the line's first pivot refers to the loaded first shape itself.
                Assert.Same(objLoaded.Shapes("first"), CType(objLoaded.Lines("line").Pivots(0), Pivot).Shape)
                Assert.Equal(150, objLoaded.Zoom)
                Assert.Equal(Model.ActionStyleEnum.Wireframe, objLoaded.ActionStyle)

                Dim objCopy As Model = TrialNotice.Create(Function() New Model())
                ' Comparing serialized output shows whether anything was lost in the round trip.
                objCopy.DeSerialize(objModel.Serialize())
                Assert.Equal(objModel.Serialize(), objCopy.Serialize())
            Finally
                System.IO.File.Delete(strPath)
            End Try
        End Sub

        <Fact>
        Public Sub PressingAGroupedShapeSelectsTheGroup()
            Dim objModel As MouseModel = NewModel()
            Dim objGroup As New Group
            objGroup.Add(objModel.Shapes("first"))
            objGroup.Add(objModel.Shapes("second"))
            ' With both shapes in one group, pressing either selects the whole group.
            objModel.Grouping.Add("group", objGroup)

            objModel.Press(60, 60)
            objModel.Release(60, 60)

            Assert.Equal("first,second", Selected(objModel))
        End Sub

        <Fact>
        Public Sub PressingAnEditableAnnotationEditsItsText()
            Dim objModel As MouseModel = NewModel()
            Dim objText As Annotation = objModel.Shapes("first").Annotations.Add("text", New Font(FontFamily.GenericSansSerif, 10), "Ab")
            objText.AllowEdit = True
            objModel.Refresh()

            ' The press near first's top-left corner lands on the editable text and starts editing
            ' it.
            objModel.Press(42, 45)
            objModel.Release(42, 45)
            objModel.KeyDown(Keys.End)
            objModel.Type("c"c)
            objModel.KeyDown(Keys.Back)
            objModel.Type("d"c)
            objModel.KeyDown(Keys.Enter)
            ' End puts the caret after "Ab", c is typed and then erased by Backspace, d stays, and
            ' Enter ends the edit, so the later e is not added.
            objModel.Type("e"c)

            Assert.Equal("Abd", objText.Text)
        End Sub

    End Class

End Namespace
