' Sorts Pivot objects into four lists by the side they dock to, orders each list along its edge by
' location, and gives the pivots on each side evenly spaced DockPercentage values. Top and bottom
' are ordered by X, left and right by Y, and AssignDockPercentages processes all four lists in one
' call.
Imports System.Collections

'Comparers used to sort pivots by location
Friend Class PivotXComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Try
            ' Subtracting the coordinates gives the negative, zero or positive result that
            ' ArrayList.Sort expects; if the cast or lookup fails, the function ends without
            ' Return and yields 0, so the two pivots count as equal.
            Return (CType(x, Pivot).mobjPivot.Location.X - CType(y, Pivot).mobjPivot.Location.X)
        Catch
        End Try

    End Function
End Class

Friend Class PivotYComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Try
            Return (CType(x, Pivot).mobjPivot.Location.Y - CType(y, Pivot).mobjPivot.Location.Y)
        Catch
        End Try

    End Function
End Class

'Collection classes
Friend Class PivotCollection

    Friend TopPivots As New ArrayList
    Friend BottomPivots As New ArrayList
    Friend LeftPivots As New ArrayList
    Friend RightPivots As New ArrayList

    Public Sub AddPivot(ByVal objPivot As Pivot)

        ' A pivot whose Dock is none of the four sides is not stored in any list.
        Select Case objPivot.Dock
            Case Pivot.DockEnum.Bottom
                Me.BottomPivots.Add(objPivot)
            Case Pivot.DockEnum.Left
                Me.LeftPivots.Add(objPivot)
            Case Pivot.DockEnum.Right
                Me.RightPivots.Add(objPivot)
            Case Pivot.DockEnum.Top
                Me.TopPivots.Add(objPivot)
        End Select

    End Sub

    Public Sub RemovePivot(ByVal objPivot As Pivot)

        ' The pivot is looked for only in the list matching its current Dock, so it is found only
        ' if Dock is the same as when it was added; ArrayList.Remove ignores an absent item.
        Select Case objPivot.Dock
            Case Pivot.DockEnum.Bottom
                Me.BottomPivots.Remove(objPivot)

            Case Pivot.DockEnum.Left
                Me.LeftPivots.Remove(objPivot)

            Case Pivot.DockEnum.Right
                Me.RightPivots.Remove(objPivot)

            Case Pivot.DockEnum.Top
                Me.TopPivots.Remove(objPivot)
        End Select

    End Sub

    Public Sub Sort(ByVal col As ArrayList, ByVal orientation As SortOrientation)

        ' Lists of zero or one item need no ordering.
        If col.Count > 1 Then

            If orientation = SortOrientation.X Then

                Dim comp As New PivotXComparer
                col.Sort(comp)
            Else
                Dim comp As New PivotYComparer
                col.Sort(comp)
            End If

        End If

    End Sub

    Friend Enum SortOrientation
        X = 0
        Y = 1
    End Enum

    Public Sub AssignDockPercentages()

        Me.AssignDockPercentage(Me.BottomPivots, SortOrientation.X)
        Me.AssignDockPercentage(Me.TopPivots, SortOrientation.X)
        Me.AssignDockPercentage(Me.LeftPivots, SortOrientation.Y)
        Me.AssignDockPercentage(Me.RightPivots, SortOrientation.Y)

    End Sub

    Public Sub AssignDockPercentage(ByVal col As ArrayList, ByVal orientation As SortOrientation)

        Dim objPivot As Pivot
        ' Integer division gives equal whole steps: three pivots give 100 \ 4 = 25, so 25, 50 and
        ' 75; two pivots give 33, so 33 and 66.
        Dim increment As Single = 100 \ (col.Count + 1)
        Dim percentage As Single

        Me.Sort(col, orientation)

        ' The loop walks a shallow copy of the sorted list, and clearing that copy afterwards
        ' leaves the original list intact.
        Dim temp As ArrayList = CType(col.Clone, ArrayList)
        For Each objPivot In temp
            percentage = percentage + increment
            objPivot.DockPercentage = percentage
        Next

        temp.Clear()

    End Sub

End Class
