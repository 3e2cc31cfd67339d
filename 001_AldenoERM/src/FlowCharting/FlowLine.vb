' Builds the flowchart's connector lines, each ending in an arrowhead, between shapes, between
' points, or from a shape to the middle of another line. Every constructor except the XML one
' first lets the base Line set up the endpoints and then calls Init. Init sets the caps and
' docking and inserts the extra pivots that give the Line, Curve or Bezier form. The Prototype
' overloads take their style from the prototype. The line's text and its edit flag live on the
' annotation of whichever pivot LineText picks from the current pivot count.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace FlowCharting

''' <exclude/>
Public Class FlowLine
    Inherits Aldeno.ERM.Line

    ''' <exclude/>
    <Description("Creates a new flow line between two flow shapes.")> _
    Public Sub New(ByVal StartShape As FlowShape, ByVal EndShape As FlowShape, ByVal Linestyle As LineStyleEnum)

        ' StartShape and EndShape must not be Nothing, because their Location is read for Init.
        MyBase.New(StartShape, EndShape)
        Init(StartShape, StartShape.Location, EndShape.Location, Linestyle)

    End Sub

    ''' <exclude/>
    <Description("Creates a new flow line between two flow shapes.")> _
    Public Sub New(ByVal StartShape As FlowShape, ByVal EndShape As FlowShape, ByVal Prototype As FlowLine)

        MyBase.New(StartShape, EndShape, Prototype)
        Init(StartShape, StartShape.Location, EndShape.Location, Prototype.Style)

        ' Only this overload and the docked shape-to-shape one copy the prototype's text edit
        ' flag.
        LineText.Annotation.AllowEdit = Prototype.LineText.Annotation.AllowEdit

    End Sub

    ''' <exclude/>
    <Description("Creates a new flow line between two points.")> _
    Public Sub New(ByVal StartLocation As Point, ByVal EndLocation As Point, ByVal Linestyle As LineStyleEnum)

        MyBase.New(StartLocation, EndLocation)
        ' No shape is passed in, so Bezier control pivots are not tied to any shape and keep their
        ' default anchor and move settings.
        Init(Nothing, StartLocation, EndLocation, Linestyle)

    End Sub

    ''' <exclude/>
    <Description("Creates a new flow line between two points.")> _
    Public Sub New(ByVal StartLocation As Point, ByVal EndLocation As Point, ByVal Prototype As FlowLine)

        MyBase.New(StartLocation, EndLocation, Prototype)
        Init(Nothing, StartLocation, EndLocation, Prototype.Style)

    End Sub

    ''' <exclude/>
    <Description("Creates a new flow line between a shape and a point.")> _
    Public Sub New(ByVal StartShape As FlowShape, ByVal EndLocation As Point, ByVal Linestyle As LineStyleEnum)

        MyBase.New(StartShape, EndLocation)
        Init(StartShape, StartShape.Location, EndLocation, Linestyle)

    End Sub

    ''' <exclude/>
    <Description("Creates a new flow line between a shape and a point.")> _
    Public Sub New(ByVal StartShape As FlowShape, ByVal EndLocation As Point, ByVal Prototype As FlowLine)

        MyBase.New(StartShape, EndLocation, Prototype)
        Init(StartShape, StartShape.Location, EndLocation, Prototype.Style)

    End Sub

    ''' <exclude/>
    <Description("Creates a new flow line between two shapes.")> _
    Public Sub New(ByVal StartShape As FlowShape, ByVal EndShape As FlowShape, ByVal StartDock As Pivot.DockEnum, ByVal EndDock As Pivot.DockEnum, ByVal Linestyle As LineStyleEnum)

        MyBase.New(StartShape, EndShape, StartDock, EndDock)
        Init(StartShape, StartShape.Location, EndShape.Location, Linestyle)

    End Sub

    ''' <exclude/>
    <Description("Creates a new flow line between two shapes.")> _
    Public Sub New(ByVal StartShape As FlowShape, ByVal EndShape As FlowShape, ByVal StartDock As Pivot.DockEnum, ByVal EndDock As Pivot.DockEnum, ByVal Prototype As FlowLine)

        MyBase.New(StartShape, EndShape, StartDock, EndDock, Prototype)
        Init(StartShape, StartShape.Location, EndShape.Location, Prototype.Style)

        LineText.Annotation.AllowEdit = Prototype.LineText.Annotation.AllowEdit

    End Sub

    ''' <exclude/>
    <Description("Creates a new flow line between a shape and a line.")> _
    Public Sub New(ByVal StartShape As FlowShape, ByVal EndLine As FlowLine, ByVal Linestyle As LineStyleEnum)

        ' The base line first ends at the target line's middle location. Its last pivot is then
        ' replaced by that line's actual middle pivot, so the two lines share one pivot object.
        MyBase.New(StartShape, EndLine.MiddlePivot.Location)
        Init(StartShape, StartShape.Location, EndLine.MiddlePivot.Location, Linestyle)
        Pivots.Remove(LastPivot)
        ' The shared pivot is marked as owned by EndLine, not by this line that now also holds it.
        EndLine.MiddlePivot.Owner = EndLine
        AddPivot(2, EndLine.MiddlePivot)

    End Sub

    ''' <exclude/>
    <Description("Creates a new flow line between a shape and a point.")> _
    Public Sub New(ByVal StartShape As FlowShape, ByVal EndLine As FlowLine, ByVal Prototype As FlowLine)

        ' Attaches to EndLine the same way as the Linestyle overload, with the style taken from
        ' the prototype.
        MyBase.New(StartShape, EndLine.MiddlePivot.Location)
        Init(StartShape, StartShape.Location, EndLine.MiddlePivot.Location, Prototype.Style)
        Pivots.Remove(LastPivot)
        EndLine.MiddlePivot.Owner = EndLine
        AddPivot(2, EndLine.MiddlePivot)

    End Sub

    ''' <exclude/>
    <Description("Creates a new flow line from XML.")> _
    Public Sub New(ByVal XML As String, ByVal Shapes As Shapes)

        ' Init is not called here, so caps, pivots and style come only from what the base
        ' constructor reads from the XML.
        MyBase.New(XML, Shapes)

    End Sub

    ''' <exclude/>
    <Description("Sets the text for the line at the middle pivot.")> _
    Public Property Text() As String
        Get

            Return LineText.Annotation.Text

        End Get
        Set(ByVal Value As String)

            LineText.Annotation.Text = Value

        End Set
    End Property

    ''' <exclude/>
    <Description("Sets or gets whether the text is editable.")> _
    Public Property TextEdit() As Boolean
        Get

            Return LineText.Annotation.AllowEdit

        End Get
        Set(ByVal Value As Boolean)

            LineText.Annotation.AllowEdit = Value

        End Set
    End Property

    ''' <summary>
    ''' Picks the pivot that carries the line's text. With at most three pivots it is index 1, the
    ''' pivot Init adds at position 1; otherwise it is Count \ 2, so 4 or 5 pivots give index 2 and
    ''' 6 give index 3. Text and TextEdit both go through this, so adding or removing pivots can
    ''' switch them to a different annotation.
    ''' </summary>
    Private Function LineText() As Pivot

        If Me.Pivots.Count <= 3 Then

            Return CType(Me.Pivots.Item(1), Pivot)

        Else

            Return CType(Me.Pivots.Item(Me.Pivots.Count \ 2), Pivot)

        End If
    End Function

    ''' <summary>
    ''' Called from each non-XML constructor after the base has made the endpoints. A style other
    ''' than the three handled adds no pivot but is still stored in Style.
    ''' </summary>
    Private Sub Init(ByVal objShape As FlowShape, ByVal objStart As Point, ByVal objEnd As Point, ByVal enumStyle As LineStyleEnum)

        '------------------------------------------------------------------------------------------
        'Init the pivot-line
        StartCap = LineCap.Flat
        EndCap = LineCap.Custom
        ' A filled 4 by 4 arrowhead marks the flow direction at the end of the line.
        CustomEndCap = New AdjustableArrowCap(4, 4, True)
        AutoDocks = False
        Sharing = False
        Dim objPivot As Pivot
        '------------------------------------------------------------------------------------------

        Select Case enumStyle

            Case LineStyleEnum.Line

                ' A single fixed pivot on the start point; its new annotation holds the line's
                ' text.
                objPivot = AddPivot(1, New Point(objStart.X, objStart.Y))
                objPivot.Anchor = Pivot.AnchorEnum.PivotCentre
                objPivot.AllowMove = False
                objPivot.Annotation = New Annotation

            Case LineStyleEnum.Curve

                ' The fixed pivot goes on the corner at (end X, start Y); a line from (0,0) to
                ' (200,80) turns at (200,0).
                objPivot = AddPivot(1, New Point(objEnd.X, objStart.Y))
                objPivot.Anchor = Pivot.AnchorEnum.PivotCentre
                objPivot.AllowMove = False
                objPivot.Annotation = New Annotation

            Case LineStyleEnum.Bezier

                ' Two control pivots begin at opposite corners, and only this first one is given
                ' an annotation.
                objPivot = AddPivot(1, New Point(objEnd.X, objStart.Y))
                ' When a start shape is given, the control pivots are tied to it and can be moved;
                ' the overloads that start from a point leave them at their defaults.
                If Not objShape Is Nothing Then
                    objPivot.Anchor = Pivot.AnchorEnum.Both
                    objPivot.Shape = objShape
                    objPivot.AllowMove = True
                End If
                objPivot.Annotation = New Annotation

                objPivot = AddPivot(2, New Point(objStart.X, objEnd.Y))
                If Not objShape Is Nothing Then
                    objPivot.Anchor = Pivot.AnchorEnum.Both
                    objPivot.Shape = objShape
                    objPivot.AllowMove = True
                End If

                ' Update runs before FirstPivot and LastPivot are read to find the centre.
                Update()

                ' Integer division truncates the midpoint: endpoints (0,0) and (201,51) give a
                ' centre of (100,25).
                Dim objCentre As Point = New Point((FirstPivot.Location.X + LastPivot.Location.X) \ 2, (LastPivot.Location.Y + FirstPivot.Location.Y) \ 2)
                Dim objFirst As Point
                Dim objSecond As Point

                ' The control points are placed 20 either side of the centre, across the longer
                ' direction of the line: from (0,0) to (200,50) the line is wider than it is tall,
                ' so they go to (100,5) and (100,45).
                If Math.Abs(LastPivot.Location.X - FirstPivot.Location.X) > Math.Abs(LastPivot.Location.Y - FirstPivot.Location.Y) Then

                    objFirst = New Point(objCentre.X, objCentre.Y - 20)
                    objSecond = New Point(objCentre.X, objCentre.Y + 20)

                Else

                    objFirst = New Point(objCentre.X - 20, objCentre.Y)
                    objSecond = New Point(objCentre.X + 20, objCentre.Y)

                End If

                ' Indexes 1 and 2 are the two pivots just added, so their starting corner
                ' positions are replaced here.
                CType(Pivots.Item(1), Pivot).Location = objFirst
                CType(Pivots.Item(2), Pivot).Location = objSecond

        End Select

        Style = enumStyle

    End Sub

End Class
End Namespace
