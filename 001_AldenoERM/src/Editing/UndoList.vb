' Records shape and line changes as serialized snapshots in an ArrayList and replays them
' backwards or forwards against the live Shapes and Lines collections. Each Add overload goes
' through AddItem, which wraps the item in an UndoPoint, drops any points past the pointer and
' appends the new one. Undo and Redo both go through UndoOp, which reads the point at the pointer,
' chooses the XML and the effective action, changes the collections and raises Undone or Redone.
' UndoPointer holds the index of the last applied point, or -1 when none, and recording is
' switched off while a step is being replayed.
Imports System.Collections.Generic
Imports System.ComponentModel

Imports Aldeno.Diagramming

Namespace Editing

''' <summary>
''' One recorded change: the item's key, whether it is a shape or a line, the action, and a
''' serialized copy of the item.
''' </summary>
Public NotInheritable Class UndoPoint

    '**************************************
    '* Enumerations
    '***************************************
    Public Enum UndoActionEnum
        ''' <summary>
        ''' Undoing an Add removes the item by key and undoing a Remove rebuilds it from the
        ''' snapshot; a redo applies the opposite of each.
        ''' </summary>
        Add
        Edit
        Remove
    End Enum

    ''' <summary>
    ''' Selects which collection, Shapes or Lines, UndoOp acts on, and whether PreviousXML treats
    ''' two points as the same item.
    ''' </summary>
    Public Enum UndoTypeEnum
        UndoShape
        UndoLine
    End Enum

    '**************************************
    '* Local variables
    '***************************************
    Private mKey As Object
    ''' <summary>
    ''' Serialized state of the item, taken when the point is constructed; an edit deserializes it
    ''' and a re-add rebuilds the item from it.
    ''' </summary>
    Private mXML As String
    Private mAction As UndoActionEnum
    Private mDescription As String

    '**************************************
    '* Public properties
    '***************************************
    <Description("Sets or returns a reference to the key.")> _
    Public Property Key() As Object
        Get

            Return mKey

        End Get

        Set(ByVal Value As Object)

            mKey = Value

        End Set
    End Property

    <Description("Sets or returns the undo xml.")> _
    Public Property XML() As String
        Get

            Return mXML

        End Get

        Set(ByVal Value As String)

            mXML = Value

        End Set
    End Property

    <Description("Sets or returns the type of undo.")> _
    Public Property UndoType() As UndoTypeEnum
        Get

            Return mType

        End Get

        Set(ByVal Value As UndoTypeEnum)

            mType = Value

        End Set
    End Property

    <Description("Sets or returns the undo action.")> _
    Public Property Action() As UndoActionEnum
        Get

            Return mAction

        End Get

        Set(ByVal Value As UndoActionEnum)

            mAction = Value

        End Set
    End Property

    <Description("Sets or returns the undo description.")> _
    Public Property Description() As String
        Get

            Return mDescription

        End Get

        Set(ByVal Value As String)

            mDescription = Value

        End Set
    End Property

    '**************************************
    '* Private variables and properties
    '***************************************
    Private mType As UndoTypeEnum
    ''' <summary>
    ''' Runtime type of a recorded shape, so that a removed shape can be recreated as that exact
    ''' type; only the Shape constructor sets it.
    ''' </summary>
    Friend mObjectType As Type

    '**************************************
    '* Constructors
    '***************************************
    Public Sub New(ByVal Shape As Shape, ByVal Action As UndoActionEnum)

        ' Everything is captured at construction, so the snapshot reflects the shape as it is at
        ' the moment Add is called.
        mKey = Shape.Key
        mXML = Shape.Serialize
        mType = UndoTypeEnum.UndoShape
        mAction = Action
        mObjectType = Shape.GetType

    End Sub


    ''' <summary>
    ''' Same capture for a line; mObjectType stays unset because lines are rebuilt with the Line
    ''' constructor directly.
    ''' </summary>
    Public Sub New(ByVal Line As Line, ByVal Action As UndoActionEnum)

        mKey = Line.Key
        mXML = Line.Serialize
        mType = UndoTypeEnum.UndoLine
        mAction = Action

    End Sub

End Class

''' <summary>
''' A linear history with a cursor: points up to UndoPointer are applied, and points after it can be
''' redone until a new point is added.
''' </summary>
Public Class UndoList
    Inherits ArrayList

    '************************************************
    '* Events
    '*
    '*
    '************************************************
    Public Event Undone(ByVal e As UndoPoint)
    Public Event Redone(ByVal e As UndoPoint)

    'Allow an internal procedure to suspend the undo operation
    Public mblnInternalSuspend As Boolean

    '********************************************
    '* Local variables
    '*
    '*
    '********************************************
    Private mblnSuspendUndo As Boolean = False
    ''' <summary>
    ''' -1 means nothing is applied; Count - 1 means there is nothing left to redo.
    ''' </summary>
    Private mintUndoPointer As Integer = -1

    '********************************************
    '* Constructors
    '*
    '*
    '********************************************
    Public Sub New()

        MyBase.New()

    End Sub

    '********************************************
    '* Public properties
    '*
    '*
    '********************************************
    Public Property UndoPointer() As Integer
        Get

            Return mintUndoPointer

        End Get

        Set(ByVal Value As Integer)

            mintUndoPointer = Value

        End Set
    End Property

    '********************************************
    '* Add method
    '*
    '*
    '********************************************
    Public Overloads Function Add(ByVal Shape As Shape, ByVal Action As UndoPoint.UndoActionEnum) As UndoPoint

        ' The overloads without a description pass an empty string, which AddItem replaces with a
        ' text built from the action and the item kind.
        Return AddItem(Shape, Action, "")

    End Function

    Public Overloads Function Add(ByVal Line As Line, ByVal Action As UndoPoint.UndoActionEnum) As UndoPoint

        Return AddItem(Line, Action, "")

    End Function

    Public Overloads Function Add(ByVal Shape As Shape, ByVal Action As UndoPoint.UndoActionEnum, ByVal Description As String) As UndoPoint

        Return AddItem(Shape, Action, Description)

    End Function

    Public Overloads Function Add(ByVal Line As Line, ByVal Action As UndoPoint.UndoActionEnum, ByVal Description As String) As UndoPoint

        Return AddItem(Line, Action, Description)

    End Function

    '********************************************
    '* IsSuspended property
    '*
    '*
    '********************************************
    Public Overridable ReadOnly Property IsSuspended() As Boolean
        Get

            Return mblnSuspendUndo

        End Get

    End Property

    '********************************************
    '* Clear
    '*
    '*
    '********************************************
    Public Overrides Sub Clear()

        ' Resetting the pointer keeps it valid for the emptied list; otherwise Undo would read an
        ' index past the end.
        mintUndoPointer = -1

        MyBase.Clear()

    End Sub

    '********************************************
    '* Suspend/ResumeUndo
    '*
    '*
    '********************************************
    Public Overridable Sub SuspendUndo()

        ' While this is set, every Add returns Nothing and records nothing; UndoOp sets and clears
        ' the same flag itself.
        mblnSuspendUndo = True

    End Sub

    Public Overridable Sub ResumeUndo()

        mblnSuspendUndo = False

    End Sub

    '********************************************
    '* Undo/Redo
    '*
    '*
    '********************************************
    Public Overridable Sub Undo(ByVal Shapes As Shapes, ByVal Lines As Lines)

        ' Undo and Redo differ only in the direction flag they pass to UndoOp.
        UndoOp(Shapes, Lines, True)

    End Sub

    Public Overridable Sub Redo(ByVal Shapes As Shapes, ByVal Lines As Lines)

        UndoOp(Shapes, Lines, False)

    End Sub

    '********************************************
    '* On methods
    '*
    '*
    '********************************************
    Protected Overridable Sub OnUndone(ByVal e As UndoPoint)

        ' Raised by UndoOp after the collections have changed and before recording is switched
        ' back on, so edits made by handlers add no points.
        RaiseEvent Undone(e)

    End Sub

    Protected Overridable Sub OnRedone(ByVal e As UndoPoint)

        RaiseEvent Redone(e)

    End Sub

    '********************************************
    '* Private methods
    '*
    '*
    '********************************************
    Private Function AddItem(ByVal Item As Object, ByVal Action As UndoPoint.UndoActionEnum, ByVal Description As String) As UndoPoint

        'Only save if undo is not suspended
        If Not mblnSuspendUndo Then

            'Create a new undo point
            Dim undoAt As UndoPoint
            ' Item kind used in the default description, as in "Add Shape".
            Dim strType As String

            ' Anything other than a Shape or a Line yields Nothing and leaves the list and pointer
            ' unchanged, as does a call made while recording is suspended.
            If TypeOf (Item) Is Shape Then

                undoAt = New UndoPoint(CType(Item, Shape), Action)
                strType = "Shape"

            ElseIf TypeOf (Item) Is Line Then

                undoAt = New UndoPoint(CType(Item, Line), Action)
                strType = "Line"

            Else

                Return Nothing

            End If

            'If not at end the remove all items from undo pointer +1 to end
            If mintUndoPointer < MyBase.Count Then

                ' With 5 points and the pointer at 2, this removes 2 points starting at index 3,
                ' discarding the redo branch; with the pointer at -1 it removes all 5, and at
                ' Count - 1 it removes none.
                MyBase.RemoveRange(mintUndoPointer + 1, MyBase.Count - mintUndoPointer - 1)

            End If

            ' An explicit description wins; otherwise, for example, Edit on a Line gives "Edit
            ' Line".
            If Description = "" Then

                Select Case Action

                    Case UndoPoint.UndoActionEnum.Add
                        undoAt.Description = "Add " & strType

                    Case UndoPoint.UndoActionEnum.Edit
                        undoAt.Description = "Edit " & strType

                    Case UndoPoint.UndoActionEnum.Remove
                        undoAt.Description = "Remove " & strType

                End Select

            Else

                undoAt.Description = Description

            End If

            'Add to end and reset pointer
            MyBase.Add(undoAt)
            ' The pointer ends on the point just added, so the next Undo reverses it.
            mintUndoPointer = MyBase.Count - 1

            Return undoAt

        End If

    End Function

    Private Sub UndoOp(ByVal Shapes As Shapes, ByVal Lines As Lines, ByVal Undo As Boolean)

        'If undo then at start the exit
        If Undo Then

            ' The current point is reversed, then the pointer steps back past it.
            If mintUndoPointer < 0 Then Return

        Else

            'If redo then at end then exit
            If mintUndoPointer = MyBase.Count - 1 Then Return
            ' Redo advances first, so the point read below is the one just past the last applied
            ' change.
            mintUndoPointer += 1

        End If

        ' Suspending here turns any Add triggered during the replay into a no-op, so the history
        ' and pointer are not changed mid-step; the flag is cleared at the end whatever its state
        ' was before the call.
        mblnSuspendUndo = True

        'Get the undo item
        Dim undoAt As UndoPoint = CType(MyBase.Item(mintUndoPointer), UndoPoint)
        Dim enmAction As UndoPoint.UndoActionEnum = undoAt.Action
        Dim strXML As String = undoAt.XML

        If Undo Then
            ' A point holds the item as it was after the change, so an edit goes back to the
            ' snapshot recorded before it for the same item.
            strXML = PreviousXML(undoAt, mintUndoPointer - 1)
            ' For example, with [Add K as A, Edit K as B] and the pointer at 1, an undo finds A at
            ' index 0, restores it and leaves the pointer at 0; a later redo steps to 1 and
            ' reapplies B.
            mintUndoPointer -= 1
        ElseIf enmAction = UndoPoint.UndoActionEnum.Add Then
            ' Redo makes the change again: an add adds the snapshot back, a remove removes it,
            ' and an edit takes its own snapshot.
            enmAction = UndoPoint.UndoActionEnum.Remove
        ElseIf enmAction = UndoPoint.UndoActionEnum.Remove Then
            enmAction = UndoPoint.UndoActionEnum.Add
        End If

        With undoAt

            If .UndoType = UndoPoint.UndoTypeEnum.UndoShape Then

                ' The cases are written for undo: Add takes the item out, Remove puts it back from
                ' the point's own XML, and Edit deserializes strXML; redo reaches them with Add
                ' and Remove swapped above.
                Select Case enmAction

                    Case UndoPoint.UndoActionEnum.Add
                        Shapes.Remove(.Key)

                    Case UndoPoint.UndoActionEnum.Edit
                        ' If there is no earlier snapshot of this item, there is nothing to go
                        ' back to, so the edit is skipped.
                        If strXML Is Nothing Then Exit Select
                        Shapes(.Key).Deserialize(strXML)
                        ' Lines whose pivots attach to this shape are told to Update once it has
                        ' changed.
                        UpdateConnectedLines(.Key, Lines, Shapes(.Key))

                    Case UndoPoint.UndoActionEnum.Remove
                        ' Rebuilt as the type that was recorded, such as a FlowShape.
                        Dim shpAt As Shape = CType(Activator.CreateInstance(.mObjectType, New Object() {.XML}), Shape)
                        UpdateConnectedLines(.Key, Lines, shpAt)
                        Shapes.Add(.Key, shpAt)

                End Select

            ElseIf .UndoType = UndoPoint.UndoTypeEnum.UndoLine Then

                Select Case enmAction

                    Case UndoPoint.UndoActionEnum.Add
                        Lines.Remove(.Key)

                    Case UndoPoint.UndoActionEnum.Edit
                        If strXML Is Nothing Then Exit Select
                        Lines(.Key).Deserialize(strXML, Shapes)

                    Case UndoPoint.UndoActionEnum.Remove
                        Dim linAt As New Line(.XML, Shapes)
                        Lines.Add(.Key, linAt)

                End Select

            End If

        End With

        If Undo Then

            OnUndone(undoAt)

        Else

            OnRedone(undoAt)

        End If

        mblnSuspendUndo = False

    End Sub

    ''' <summary>
    ''' The snapshot of the newest point at or before Index for the same item as Point, or
    ''' Nothing when there is none.
    ''' </summary>
    Private Function PreviousXML(ByVal Point As UndoPoint, ByVal Index As Integer) As String

        Dim undoAt As UndoPoint

        ' Walks backwards from Index, so the closest earlier point wins; an Index of -1 runs no
        ' iterations and yields Nothing.
        For Index = Index To 0 Step -1
            undoAt = CType(MyBase.Item(Index), UndoPoint)
            ' Keys are compared with Equals, so equal boxed values match even when they are
            ' different objects.
            If undoAt.UndoType = Point.UndoType AndAlso undoAt.Key.Equals(Point.Key) Then Return undoAt.XML
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Scans every line and calls Update once on each line that has at least one pivot attached to
    ''' a shape whose key is Key.
    ''' </summary>
    Private Sub UpdateConnectedLines(ByVal Key As Object, ByVal Lines As Lines, ByVal Shape As Shape)

        Dim blnUpdate As Boolean
        Dim entry As DictionaryEntry
        Dim pivAt As Pivot
        Dim linAt As Line

        ' Lines is enumerated as DictionaryEntry pairs, with the Line as the value.
        For Each entry In Lines

            linAt = CType(entry.Value, Line)

            For Each pivAt In linAt.Pivots

                If Not pivAt.Shape Is Nothing Then

                    ' Is matches only when the pivot's shape key is the very object passed in,
                    ' unlike the Equals test in PreviousXML.
                    If pivAt.Shape.Key Is Key Then

                        blnUpdate = True

                    End If

                End If

            Next

            If blnUpdate Then

                ' Resetting before the next line keeps one match from updating every line that
                ' follows it.
                blnUpdate = False
                linAt.Update()

            End If

        Next

    End Sub

End Class

End Namespace
