' Computes positions for graph nodes that wrap diagram shapes, writes them back to the shapes, and
' reroutes connecting lines around obstacles. A caller builds the working node set with
' NodesFromShapes and links parents to children with ChildNodesFromLines. It then runs one layout
' (radial, flow, grid or alignment), which stores each result in a node's Location and sets its
' Assigned flag. ApplyLayout then copies the Assigned locations, rounded and offset, onto the
' shapes. All layouts share the one _Nodes collection and the per-node scratch fields Level,
' Depth, Traverse, Angle and Assigned, which the private reset helpers clear before each pass.
' Line routing is independent of the node set: for each line it gathers nearby shapes and inserts
' pivots wherever a segment crosses one, using a slope-and-intercept segment intersection test.
Imports System.ComponentModel
Imports System.Drawing

Namespace Layouts

#Region "Class: Layout"

    ''' <summary>
    ''' Ties the class to the LicenseProvider type that the constructor's LicenseManager.IsValid
    ''' call consults.
    ''' </summary>
    <LicenseProviderAttribute(GetType(LicenseProvider))> _
    Public Class Layout

#Region "Members"

        ''' <summary>
        ''' Working set that every layout reads and writes and that ApplyLayout copies to shapes;
        ''' NodesFromShapes and the Nodes property replace it wholesale, so node state from an
        ''' earlier set is not carried over.
        ''' </summary>
        Private _Nodes As New Nodes
        ''' <summary>
        ''' Horizontal and vertical margins that CentreNodes applies after radial and flow layouts;
        ''' with the defaults the smallest placed X and Y end up at 50.
        ''' </summary>
        Private _padding As Single = 50
        Private _paddingHeight As Single = 50

        ''' <summary>
        ''' Orders the nodes of one flow level by their shape's current position along the row axis,
        ''' X for vertical flow and Y for horizontal, so re-flowing keeps siblings in the order they
        ''' are already drawn.
        ''' </summary>
        Friend Class NodeComparer : Implements IComparer

            Private _Orientation As OrientationEnum = OrientationEnum.Vertical

            Public Sub New(ByVal Orientation As OrientationEnum)

                _Orientation = Orientation

            End Sub

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

                Dim A As Node = CType(x, Node)
                Dim B As Node = CType(y, Node)

                ' Nodes with no recorded parent compare as equal, which leaves their relative
                ' order to the sort.
                If A.Parent Is Nothing OrElse B.Parent Is Nothing Then Return 0

                ' A node sitting more than one level below its recorded parent also compares as
                ' equal, so only direct-tier children are ordered by position.
                If A.Level - A.Parent.Level > 1 Then Return 0
                If B.Level - B.Parent.Level > 1 Then Return 0

                If _Orientation = OrientationEnum.Vertical Then
                    ' The coordinate difference gives the sign: a shape at X 120 against one at X
                    ' 40 returns 80, so the first sorts after the second.
                    Return CInt((A.Shape.Location.X - B.Shape.Location.X))
                Else
                    Return CInt((A.Shape.Location.Y - B.Shape.Location.Y))
                End If

            End Function

        End Class

#End Region

#Region "Enumerations"

        ''' <summary>
        ''' Vertical flow stacks levels down the Y axis and spreads siblings along X; Horizontal
        ''' swaps the two axes (see FlowLayoutLevels).
        ''' </summary>
        Public Enum OrientationEnum
            Vertical = 0
            Horizontal = 1
        End Enum

        ''' <summary>
        ''' The first three modes move nodes along X and keep each node's Y; the last three move
        ''' along Y and keep X (see ArrangeNodes).
        ''' </summary>
        Public Enum AlignModeEnum
            AlignLeft = 1
            AlignCentre = 2
            AlignRight = 3
            AlignTop = 4
            AlignMiddle = 5
            AlignBottom = 6
        End Enum

#End Region

#Region "Methods: Initialization"

        Public Sub New()

            MyBase.New()
            ' Runs the license check for the Layout type on every construction.
            LicenseManager.IsValid(GetType(Layout))

        End Sub

        <Description("Sets the collection of nodes from a collection of shapes.")> _
        Public Function NodesFromShapes(ByVal Shapes As Shapes) As Nodes

            ' The new set holds no child links, so ChildNodesFromLines has to be called after
            ' this, with lines joining these same shapes.
            _Nodes = New Nodes(Shapes)

            Return _Nodes

        End Function

        ''' <summary>
        ''' The shape at a line's first pivot becomes the parent and the shape at its last pivot the
        ''' child.
        ''' </summary>
        <Description("Sets the child nodes for each node from a Lines collection.")> _
        Public Sub ChildNodesFromLines(ByVal Lines As Lines)

            SetChildNodes(Lines, False)

        End Sub

        ''' <summary>
        ''' With Invert True the link is stored the other way round, the child holding the parent in
        ''' its ChildNodes; Child.Parent is still set to the first-pivot node either way.
        ''' </summary>
        <Description("Sets the child nodes for each node from a Lines collection.")> _
        Public Sub ChildNodesFromLines(ByVal Lines As Lines, ByVal Invert As Boolean)

            SetChildNodes(Lines, Invert)

        End Sub

#End Region

#Region "Methods: Layouts"

        ''' <summary>
        ''' The same reference as _Nodes, so setting it changes what every later layout and
        ''' ApplyLayout work on.
        ''' </summary>
        <Description("Sets or gets the collection of parent nodes for this node.")> _
        Public Property Nodes() As Nodes
            Get
                Return _Nodes
            End Get
            Set(ByVal Value As Nodes)
                _Nodes = Value
            End Set
        End Property

        ''' <summary>
        ''' Width and Height map to the two margins CentreNodes uses; grid and alignment layouts
        ''' ignore them.
        ''' </summary>
        <Description("Sets or gets the padding used for flow and radial layouts.")> _
        Public Overridable Property Padding() As SizeF
            Get
                Return New SizeF(_padding, _paddingHeight)
            End Get
            Set(ByVal Value As SizeF)
                _padding = Value.Width
                _paddingHeight = Value.Height
            End Set
        End Property

        ''' <summary>
        ''' GetDepths ends by clearing every Assigned flag, so this also discards any layout not yet
        ''' applied.
        ''' </summary>
        <Description("Calculates the child node depth for each node.")> _
        Public Overridable Sub SetDepth()

            '//get all the base nodes and walk the tree
            GetDepths()

        End Sub

        ''' <summary>
        ''' Counts levels from the root chosen by BaseNode, the node with the smallest Depth among
        ''' those no other node lists as a child.
        ''' </summary>
        <Description("Calculates the node level in relation to other nodes, for each node.")> _
        Public Overridable Sub SetLevels()

            GetLevels(Nothing)

        End Sub

        ''' <summary>
        ''' The given node becomes level 1; nodes that cannot be reached from it are left at level 0
        ''' after the reset.
        ''' </summary>
        <Description("Calculates the node level in relation to other nodes, for each node.")> _
        Public Overridable Sub SetLevels(ByVal StartNode As Node)

            GetLevels(StartNode)

        End Sub

        ''' <summary>
        ''' Places the point Radius units from the parent in the direction Angle degrees; for
        ''' example angle 90 and radius 100 from (10, 10) gives about (10, 110).
        ''' </summary>
        <Description("Locates a child node by a given angle and distance from a parent node.")> _
        Public Overridable Function LocateByAngle(ByVal ParentNode As Node, ByVal ChildNode As Node, ByVal Angle As Single, ByVal Radius As Single) As PointF

            Return CalcRadial(ParentNode.Location, Angle, Radius)

        End Function

        ''' <summary>
        ''' Uses angle 0, a step of 80 units per depth capped at 120, and starts from the deepest
        ''' root; returns how many start nodes the radial pass went through.
        ''' </summary>
        <Description("Determines the layout for all nodes using a radial calculation.")> _
        Public Overridable Function LayoutRadial() As Integer

            ' Must run first: it clears Assigned and sets Angle to -1 on every child entry, which
            ' GetTreeLayout reads as having no angle yet.
            ResetAngles()

            '//Make sure the child node depths are calculated
            GetDepths()

            '//Perform the layout
            Return RadialLayout(0, 80, 120, Nothing)

        End Function

        ''' <summary>
        ''' MinimumTension is the distance per unit of a child's Depth and MaximumTension caps it;
        ''' MaximumTension is also the gap RadialLayout leaves between one tree's anchor and the
        ''' next start node.
        ''' </summary>
        <Description("Determines the layout for all nodes using a radial calculation.")> _
        Public Overridable Function LayoutRadial(ByVal MinimumTension As Single, ByVal MaximumTension As Single) As Integer

            ResetAngles()

            '//Make sure the child node depths are calculated
            GetDepths()

            '//Perform the layout
            Return RadialLayout(0, MinimumTension, MaximumTension, Nothing)

        End Function

        ''' <summary>
        ''' StartNode replaces the deepest root as the first centre; its current Location is kept.
        ''' </summary>
        <Description("Determines the layout for all nodes using a radial calculation.")> _
        Public Overridable Function LayoutRadial(ByVal MinimumTension As Single, ByVal MaximumTension As Single, ByVal StartNode As Node) As Integer

            ResetAngles()

            '//Make sure the child node depths are calculated
            GetDepths()

            '//Perform the layout
            Return RadialLayout(0, MinimumTension, MaximumTension, StartNode)

        End Function

        ''' <summary>
        ''' StartAngle sets the direction of the start node's first child; later children fan out on
        ''' alternate sides of it.
        ''' </summary>
        <Description("Determines the layout for all nodes using a radial calculation.")> _
        Public Overridable Function LayoutRadial(ByVal MinimumTension As Single, ByVal MaximumTension As Single, ByVal StartAngle As Single) As Integer

            ResetAngles()

            '//Make sure the child node depths are calculated
            GetDepths()

            '//Perform the layout
            Return RadialLayout(StartAngle, MinimumTension, MaximumTension, Nothing)

        End Function

        <Description("Determines the layout for all nodes using a radial calculation.")> _
        Public Overridable Function LayoutRadial(ByVal MinimumTension As Single, ByVal MaximumTension As Single, ByVal StartNode As Node, ByVal StartAngle As Single) As Integer

            ResetAngles()

            '//Make sure the child node depths are calculated
            GetDepths()

            '//Perform the layout
            Return RadialLayout(StartAngle, MinimumTension, MaximumTension, StartNode)

        End Function

        ''' <summary>
        ''' dx and dy are the sibling step and the level step; in vertical flow siblings sit dx
        ''' apart along X and each occupied level moves dy further down.
        ''' </summary>
        <Description("Determines the layout for all nodes using a vertical flow calculation.")> _
        Public Overridable Sub LayoutFlow(ByVal dx As Single, ByVal dy As Single)

            '//Get the levels
            GetLevels(Nothing)

            '//Flow the layout
            FlowLayout(dx, dy, OrientationEnum.Vertical)

        End Sub

        ''' <summary>
        ''' Levels are counted from StartNode, so only nodes reachable from it get a level of 1 or
        ''' more and a place in the flow.
        ''' </summary>
        <Description("Determines the layout for all nodes using a vertical flow calculation.")> _
        Public Overridable Sub LayoutFlow(ByVal dx As Single, ByVal dy As Single, ByVal StartNode As Node)

            '//Get the levels
            GetLevels(StartNode)

            '//Flow the layout
            FlowLayout(dx, dy, OrientationEnum.Vertical)

        End Sub

        ''' <summary>
        ''' Horizontal orientation steps levels across by dx and spaces siblings down by dy.
        ''' </summary>
        <Description("Determines the layout for all nodes using a vertical flow calculation.")> _
        Public Overridable Sub LayoutFlow(ByVal dx As Single, ByVal dy As Single, ByVal Orientation As OrientationEnum)

            '//Get the levels
            GetLevels(Nothing)

            '//Flow the layout
            FlowLayout(dx, dy, Orientation)

        End Sub

        <Description("Determines the layout for all nodes using a vertical flow calculation.")> _
        Public Overridable Sub LayoutFlow(ByVal dx As Single, ByVal dy As Single, ByVal StartNode As Node, ByVal Orientation As OrientationEnum)

            '//Get the levels
            GetLevels(StartNode)

            '//Flow the layout
            FlowLayout(dx, dy, Orientation)

        End Sub

        ''' <summary>
        ''' Moves only nodes that the last layout marked Assigned and that have a shape.
        ''' </summary>
        <Description("Applies the calculated layout to the shapes.")> _
        Public Overridable Sub ApplyLayout()

            ApplyLocations(New Size(0, 0))

        End Sub

        ''' <summary>
        ''' The offset is added after rounding: a node at (10.6, 3.2) with offset (5, 5) puts its
        ''' shape at (16, 8).
        ''' </summary>
        <Description("Applies the calculated layout to the shapes.")> _
        Public Overridable Sub ApplyLayout(ByVal Offset As Size)

            ApplyLocations(Offset)

        End Sub

        ''' <summary>
        ''' The target stays put; each node's new Location is derived from its own shape's current
        ''' position and size, and ApplyLayout writes it only if the node is in the working set.
        ''' </summary>
        <Description("Determines an alignment layout for collection of nodes to a target node.")> _
        Public Overridable Sub AlignTo(ByVal Nodes As Nodes, ByVal Target As Node, ByVal Mode As AlignModeEnum)

            ArrangeNodes(Nodes, Target.Shape, Mode)

        End Sub

        <Description("Determines an alignment layout for a collection of nodes to a target shape.")> _
        Public Overridable Sub AlignTo(ByVal Nodes As Nodes, ByVal Target As Shape, ByVal Mode As AlignModeEnum)

            ArrangeNodes(Nodes, Target, Mode)

        End Sub

        ''' <summary>
        ''' Zero spacing and zero padding let GridArrange derive both from the largest shapes.
        ''' </summary>
        <Description("Arranges a collection of nodes into rows and columns.")> _
        Public Overridable Sub Arrange(ByVal TotalWidth As Integer)

            GridArrange(TotalWidth, 0, 0, 0, 0, _Nodes)

        End Sub

        ''' <summary>
        ''' Lays out the given collection; ApplyLayout still writes from the working set, so these
        ''' nodes must belong to it to move.
        ''' </summary>
        <Description("Arranges a collection of nodes into rows and columns.")> _
        Public Overridable Sub Arrange(ByVal TotalWidth As Integer, ByVal Nodes As Nodes)

            GridArrange(TotalWidth, 0, 0, 0, 0, Nodes)

        End Sub

        ''' <summary>
        ''' When both spacings are nonzero the padding stays at zero, so the first cell sits at the
        ''' origin.
        ''' </summary>
        <Description("Arranges a collection of nodes into rows and columns.")> _
        Public Overridable Sub Arrange(ByVal TotalWidth As Integer, ByVal HorizontalSpacing As Integer, ByVal VerticalSpacing As Integer)

            GridArrange(TotalWidth, HorizontalSpacing, VerticalSpacing, 0, 0, _Nodes)

        End Sub

        <Description("Arranges a collection of nodes into rows and columns.")> _
        Public Overridable Sub Arrange(ByVal TotalWidth As Integer, ByVal HorizontalSpacing As Integer, ByVal VerticalSpacing As Integer, ByVal Nodes As Nodes)

            GridArrange(TotalWidth, HorizontalSpacing, VerticalSpacing, 0, 0, Nodes)

        End Sub

        ''' <summary>
        ''' Padding sets where the first cell sits and the X each new row restarts at.
        ''' </summary>
        <Description("Arranges a collection of nodes into rows and columns.")> _
        Public Overridable Sub Arrange(ByVal TotalWidth As Integer, ByVal HorizontalSpacing As Integer, ByVal VerticalSpacing As Integer, ByVal HorizontalPadding As Integer, ByVal VerticalPadding As Integer)

            '//Arrange the layout
            GridArrange(TotalWidth, HorizontalSpacing, VerticalSpacing, HorizontalPadding, VerticalPadding, _Nodes)

        End Sub

        <Description("Arranges a collection of nodes into rows and columns.")> _
        Public Overridable Sub Arrange(ByVal TotalWidth As Integer, ByVal HorizontalSpacing As Integer, ByVal VerticalSpacing As Integer, ByVal HorizontalPadding As Integer, ByVal VerticalPadding As Integer, ByVal Nodes As Nodes)

            '//Arrange the layout
            GridArrange(TotalWidth, HorizontalSpacing, VerticalSpacing, HorizontalPadding, VerticalPadding, Nodes)

        End Sub

        ''' <summary>
        ''' Defaults: a pivot index limit of 16, a search square reaching 1000 units from each
        ''' line's midpoint, and a grain and padding of 5.
        ''' </summary>
        <Description("Routes a collection of lines around a collection of shapes.")> _
        Public Overridable Sub RouteLines(ByVal Lines As Lines, ByVal Shapes As Shapes)

            DynamicRouteLines(Lines, Shapes, 16, 1000, 5, 5)

        End Sub

        <Description("Routes a collection of lines around a collection of shapes.")> _
        Public Overridable Sub RouteLines(ByVal Lines As Lines, ByVal Shapes As Shapes, ByVal MaximumPivots As Integer)

            DynamicRouteLines(Lines, Shapes, MaximumPivots, 1000, 5, 5)

        End Sub

        <Description("Routes a collection of lines around a collection of shapes.")> _
        Public Overridable Sub RouteLines(ByVal Lines As Lines, ByVal Shapes As Shapes, ByVal MaximumPivots As Integer, ByVal MaximumSize As Integer)

            DynamicRouteLines(Lines, Shapes, MaximumPivots, MaximumSize, 5, 5)

        End Sub

        <Description("Routes a collection of lines around a collection of shapes.")> _
        Public Overridable Sub RouteLines(ByVal Lines As Lines, ByVal Shapes As Shapes, ByVal MaximumPivots As Integer, ByVal MaximumSize As Integer, ByVal Grain As Integer, ByVal Padding As Integer)

            ' Grain is the step by which CheckPath2 widens its sideways search; with 0 the offset
            ' would never grow and the search would not end while a shape is in the way.
            If Grain < 1 Then Throw New Exception("The grain cannot be less than 1.")
            DynamicRouteLines(Lines, Shapes, MaximumPivots, MaximumSize, Grain, Padding)

        End Sub

#End Region

#Region "Methods: Private"

        ''' <summary>
        ''' For each node, walks everything reachable through ChildNodes and adds one to the node's
        ''' Depth for every reached node that has children, plus one for the node itself. A chain A
        ''' to B to C gives C a Depth of 1, B 2 and A 3, so roots with taller trees get larger
        ''' depths.
        ''' </summary>
        Private Sub GetDepths()

            Dim Node As Node
            Dim NodesEnumerator As IDictionaryEnumerator

            NodesEnumerator = _Nodes.GetEnumerator
            Do While NodesEnumerator.MoveNext
                Node = CType((NodesEnumerator.Value), Node)

                '//Increment the parents
                GetDepths(Node, Node)

                Node.Depth += 1

                ' Clearing every flag after each walk lets later nodes revisit nodes an earlier
                ' walk reached, and leaves the whole set unassigned when the loop ends.
                SetComplete(False)

            Loop

        End Sub

        Private Sub GetDepths(ByRef Child As Node, ByRef Base As Node)

            Dim Parent As Node
            Dim ChildrenEnumerator As IDictionaryEnumerator

            ' Visited marks are kept on the working-set entry with the same key, so a node reached
            ' twice within one walk is expanded only once and cyclic links do not recurse forever.
            _Nodes.Item(Child.Key).Assigned = True

            '//Get the next tier children, return for the parent
            ChildrenEnumerator = Child.ChildNodes.GetEnumerator
            Do While ChildrenEnumerator.MoveNext
                Parent = CType(ChildrenEnumerator.Value, Node)

                If Not _Nodes.Item(Parent.Key).Assigned Then

                    '//Recalurse the layout from the bottom up
                    _Nodes.Item(Parent.Key).Assigned = True
                    GetDepths(Parent, Base)

                End If

            Loop

            ' Each reached node that has children adds one to the walk's start node, however far
            ' down it sits.
            If Child.ChildNodes.Count > 0 Then Base.Depth += 1

        End Sub


        ''' <summary>
        ''' Sets Level to the longest parent-to-child distance from the start node, which is level
        ''' 1, and uses Traverse to count how often each node was reached.
        ''' </summary>
        Private Sub GetLevels(ByVal StartNode As Node)

            ' Zeroes Level, Assigned and Traverse on every node and on each node's direct children
            ' before counting again.
            ClearNodes()

            Dim n As Node

            '//Get the start node
            If StartNode Is Nothing Then

                n = BaseNode(_Nodes)

            Else

                '//Use a specified start node
                n = StartNode

            End If

            ' An empty working set, or no node without a parent, leaves every level at 0.
            If n Is Nothing Then Exit Sub

            n.Level = 1
            n.Traverse = 1

            ' A start node with no children ends up as the only node at level 1.
            If n.ChildNodes.Count = 0 Then Exit Sub

            GetChildLevels(n)

        End Sub

        ''' <summary>
        ''' Pushes each child to at least one level below its parent, so the longest path wins: with
        ''' links A to B, A to C and B to C, C gets 2 as A's child and then 3 when B is expanded.
        ''' </summary>
        Private Sub GetChildLevels(ByVal Parent As Node)

            Dim MaximumLevels As Integer
            Dim ParentsEnumerator As IDictionaryEnumerator
            Dim Child As Node

            '//Get the level
            ParentsEnumerator = Parent.ChildNodes.GetEnumerator
            Do While ParentsEnumerator.MoveNext
                Child = CType(ParentsEnumerator.Value, Node)

                ' Traverse grows every time a node is reached from any parent and limits how often
                ' it is expanded below.
                Child.Traverse += 1
                If Child.Level <= Parent.Level Then Child.Level = Parent.Level + 1

            Loop

            '//Recalurse the layout if the node has children and hasn't been expanded too far
            MaximumLevels = _Nodes.Count
            ParentsEnumerator = Parent.ChildNodes.GetEnumerator
            Do While ParentsEnumerator.MoveNext
                Child = CType(ParentsEnumerator.Value, Node)
                If Child.ChildNodes.Count > 0 AndAlso Child.Traverse < MaximumLevels Then GetChildLevels(Child)

            Loop


        End Sub

        ''' <summary>
        ''' Lays out one tree at a time. It places the children around the current start node, marks
        ''' that node, picks the deepest still-unassigned node as the next start, and positions it
        ''' MaximumTension units from an already placed anchor. It stops when no unassigned node is
        ''' left, then shifts all placed nodes with CentreNodes.
        ''' </summary>
        Private Function RadialLayout(ByVal Angle As Single, ByVal MinimumTension As Single, ByVal MaximumTension As Single, ByVal Root As Node) As Integer

            Dim Count As Integer
            Dim Current As Node

            '//Get the start node
            If Root Is Nothing Then

                '//Use the deepest node
                Current = DeepestNode(_Nodes, _Nodes.Count)

            Else

                '//Use a specified start node
                Current = Root

            End If

            Do While Not Current Is Nothing

                Count += 1

                ' The first start node's existing Location is the centre; only later start nodes
                ' are moved, below.
                GetTreeLayout(Current, Angle, MinimumTension, MaximumTension, Current.Depth, Current.Depth)

                '//Increment
                Current.Assigned = True

                '//Select the next node
                Current = DeepestNode(_Nodes, _Nodes.Count)

                If Not Current Is Nothing Then

                    '//Get the first complete node
                    Dim Parent As Node = Nothing
                    Dim NodesEnumerator As IDictionaryEnumerator

                    '//Try and select a parent node position as the new angle
                    Dim ChildNodesEnumerator As IDictionaryEnumerator
                    ' The preferred anchor is an already placed node in the new start's own
                    ' ChildNodes.
                    ChildNodesEnumerator = Current.ChildNodes.GetEnumerator
                    Do While ChildNodesEnumerator.MoveNext
                        Dim Node As Node = CType(ChildNodesEnumerator.Value, Node)
                        If Node.Assigned Then
                            Parent = Node
                            Exit Do
                        End If
                    Loop

                    '//Alternatively look for any complete node
                    '//with the highest point
                    If Parent Is Nothing Then

                        NodesEnumerator = _Nodes.GetEnumerator
                        Do While NodesEnumerator.MoveNext
                            Dim Node As Node = CType(NodesEnumerator.Value, Node)
                            If Node.Assigned Then
                                If Parent Is Nothing Then
                                    Parent = Node
                                Else
                                    If Node.Location.Y > Parent.Location.Y Then
                                        Parent = Node
                                    End If

                                End If
                            End If
                        Loop

                    End If

                    ' The new start goes MaximumTension units from the anchor along the anchor's
                    ' angle, and that angle becomes the fan direction for its own children.
                    Current.Location = CalcRadial(Parent.Location, Parent.Angle, MaximumTension)

                    '//Straighten these points out a bit so it does nots squash the map
                    Angle = Parent.Angle

                End If

            Loop

            CentreNodes()

            Return Count

        End Function

        ''' <summary>
        ''' Fans out the children of Child that are not yet placed. The first child takes Angle and
        ''' the rest alternate on either side of it in IncrementAngle steps, each Tension times its
        ''' own Depth away, capped at MaxTension. It then recurses into each child whose Depth is
        ''' below MaxLines, using that child's stored angle.
        ''' </summary>
        Private Sub GetTreeLayout(ByVal Child As Node, ByVal Angle As Single, ByVal Tension As Single, ByVal MaxTension As Single, ByVal Line As Integer, ByVal MaxLines As Integer)

            Dim Parent As Node
            Dim Node As Node
            Dim ChildrenEnumerator As IDictionaryEnumerator
            Dim ChildCount As Integer = CountChildren(Child.ChildNodes, Child.Depth)
            ' Raising a zero count to 1 keeps the angle division below from dividing by zero.
            If ChildCount = 0 Then ChildCount = 1
            Dim ChildAngle As Single
            Dim ChildDelta As Single
            Dim AdjustedTension As Single

            '//Set the parent point
            Dim ParentStartAngle As Single = Angle
            ' Integer division shares 270 degrees among the children: 4 children give steps of 67,
            ' and a single child gives 270.
            Dim IncrementAngle As Single = 270 \ ChildCount

            '//Get the next tier children, return for the parent
            Dim n As Integer

            ' Children are taken deepest first and must have a Depth at most one less than
            ' Child's; marking each one Assigned drops it from the next call, so the loop ends
            ' once none qualify.
            Node = DeepestNode(Child.ChildNodes, Child.Depth - 1)

            Do While Not Node Is Nothing

                ' -1 from ResetAngles means no angle yet; a child that already carries an angle
                ' keeps it.
                If Node.Angle = -1 Then

                    If n = 0 Then

                        ChildAngle = ParentStartAngle

                    Else

                        ' With a start angle of 0 and a step of 67, children 1 to 4 get +67, -67,
                        ' +134 and -134.
                        ChildDelta = (IncrementAngle * ((n + 1) \ 2))

                        If n Mod 2 = 1 Then
                            ChildAngle = ParentStartAngle + ChildDelta
                        Else
                            ChildAngle = ParentStartAngle - ChildDelta
                        End If

                    End If

                    Node.Angle = ChildAngle

                Else

                    ChildAngle = Node.Angle

                End If

                '//Calculate node location
                AdjustedTension = Tension * Node.Depth

                ' Deeper subtrees sit farther out: with tension 80, a child of Depth 1 is 80 units
                ' away and one of Depth 3 is capped at 120 with the defaults.
                If AdjustedTension > MaxTension Then AdjustedTension = MaxTension

                '//Get the new location
                Node.Location = CalcRadial(Child.Location, ChildAngle, AdjustedTension)

                '//Increment the complete status
                Node.Assigned = True
                n += 1

                Node = DeepestNode(Child.ChildNodes, Child.Depth - 1)

            Loop

            '//Recalurse the layout from the bottom up
            ChildrenEnumerator = Child.ChildNodes.GetEnumerator
            Do While ChildrenEnumerator.MoveNext
                Parent = CType(ChildrenEnumerator.Value, Node)
                ' MaxLines drops by one per level, which bounds how deep the recursion goes; nodes
                ' already placed are skipped inside the nested call through DeepestNode.
                If Parent.Depth < MaxLines Then GetTreeLayout(Parent, Parent.Angle, Tension, MaxTension, Line, MaxLines - 1)
            Loop

        End Sub


        Private Sub FlowLayout(ByVal dx As Single, ByVal dy As Single, ByVal Orientation As OrientationEnum)

            ' Each occupied level becomes one row, or one column in horizontal flow.
            FlowLayoutLevels(dx, dy, Orientation)

            '//Centre the nodes
            CentreNodes()

        End Sub

        ''' <summary>
        ''' Buckets the nodes by Level. It walks levels 1 and up, sorts each by current position,
        ''' and centres the row around zero on the sibling axis. Each non-empty level sits one step
        ''' further along the level axis.
        ''' </summary>
        Private Sub FlowLayoutLevels(ByVal dx As Single, ByVal dy As Single, ByVal Orientation As OrientationEnum)

            Dim n As Integer
            Dim x As Integer
            Dim Levels As Integer
            Dim NodeCount As Integer
            Dim Base As Node
            Dim Node As Node
            Dim Size As Size
            Dim LevelSize As Size
            Dim LevelNodes As ArrayList
            Dim Start As Single
            Dim AllLevels As New ArrayList

            '//Find the base node
            Base = FindBase(_Nodes)
            If Base Is Nothing Then Exit Sub

            '//Create the arrays
            For n = 0 To Base.Level
                AllLevels.Add(New ArrayList)
            Next

            '//Populate the arrays
            Dim NodesEnumerator As IDictionaryEnumerator
            NodesEnumerator = _Nodes.GetEnumerator
            Do While NodesEnumerator.MoveNext
                Node = CType(NodesEnumerator.Value, Node)
                LevelNodes = CType(AllLevels.Item(Node.Level), ArrayList)
                LevelNodes.Add(Node)
            Loop

            '//Set the child node positions
            n = 0
            For x = 1 To Base.Level

                LevelNodes = CType(AllLevels.Item(x), ArrayList)
                NodeCount = LevelNodes.Count

                ' Only non-empty levels advance the count, so a gap in level numbers leaves no
                ' empty band.
                If NodeCount > 0 Then Levels += 1

                ' The row starts half its total span before zero: 4 nodes at dx 100 start at -200,
                ' and each shape is centred on its step at -200, -100, 0 and 100.
                If Orientation = OrientationEnum.Horizontal Then Start = -(NodeCount * dy / 2) Else Start = -(NodeCount * dx / 2)

                ' The largest size in the row is used to centre smaller shapes in the level band:
                ' a 40-high shape in a level whose tallest shape is 100 is moved 30 down.
                LevelSize = GetLevelSize(LevelNodes)
                ' Sorting by current position keeps the visual order siblings already have.
                LevelNodes.Sort(New NodeComparer(Orientation))
                For Each Node In LevelNodes

                    n += 1

                    If Not Node.Shape Is Nothing Then
                        Size = Node.Shape.Rectangle.Size
                    Else
                        Size = New Size(0, 0)
                    End If

                    If Orientation = OrientationEnum.Horizontal Then

                        ' In horizontal flow X grows by dx per occupied level and Y walks down the
                        ' row.
                        Node.Location = New PointF(dx * Levels + (LevelSize.Width - Size.Width) \ 2, Start - Size.Height \ 2)
                        Start += dy

                    Else

                        ' In vertical flow the first occupied level lands at Y = dy, the second at
                        ' 2 × dy, and so on.
                        Node.Location = New PointF(Start - Size.Width \ 2, dy * Levels + (LevelSize.Height - Size.Height) \ 2)
                        Start += dx

                    End If

                    '//Increment
                    Node.Assigned = True

                Next

            Next

        End Sub

        ''' <summary>
        ''' Takes the largest width and the largest height separately, possibly from different
        ''' shapes; nodes without a shape are ignored and an empty list gives 0 by 0.
        ''' </summary>
        Private Function GetLevelSize(ByVal Nodes As ArrayList) As Size

            Dim Size As New Size
            Dim Node As Node
            Dim NodeSize As Rectangle

            For Each Node In Nodes
                If Not Node.Shape Is Nothing Then
                    NodeSize = Node.Shape.Rectangle
                    If NodeSize.Width > Size.Width Then Size.Width = NodeSize.Width
                    If NodeSize.Height > Size.Height Then Size.Height = NodeSize.Height
                End If
            Next

            Return Size

        End Function

        ''' <summary>
        ''' Translates rather than centres: it finds the smallest X and Y among Assigned nodes, kept
        ''' in BottomRight, and shifts every Assigned node so that corner lands at the padding. With
        ''' a minimum of (-200, 50) and the default padding, a node at (-200, 50) moves to (50, 50).
        ''' TopLeft collects the largest X and Y before the shift.
        ''' </summary>
        Private Function CentreNodes() As PointF

            Dim Node As Node
            Dim TopLeft As New PointF
            Dim BottomRight As New PointF
            Dim NewLocation As PointF
            Dim NodesEnumerator As IDictionaryEnumerator

            '//Find the total boundaries
            NodesEnumerator = _Nodes.GetEnumerator
            Do While NodesEnumerator.MoveNext
                Node = CType(NodesEnumerator.Value, Node)
                ' Both bounds start from the first enumerated node's location.
                If TopLeft.IsEmpty AndAlso BottomRight.IsEmpty Then
                    BottomRight = Node.Location
                    TopLeft = BottomRight
                End If

                If Node.Assigned Then
                    Dim b As Node = Node
                    If b.Location.X > TopLeft.X Then TopLeft.X = b.Location.X
                    If b.Location.Y > TopLeft.Y Then TopLeft.Y = b.Location.Y
                    If b.Location.X < BottomRight.X Then BottomRight.X = b.Location.X
                    If b.Location.Y < BottomRight.Y Then BottomRight.Y = b.Location.Y
                End If
            Loop

            '//Add the padding
            BottomRight.X = BottomRight.X - _padding
            BottomRight.Y = BottomRight.Y - _paddingHeight

            '//Centre the values
            NodesEnumerator = _Nodes.GetEnumerator
            Do While NodesEnumerator.MoveNext
                Node = CType(NodesEnumerator.Value, Node)
                If Node.Assigned Then

                    NewLocation = New PointF

                    NewLocation.X = Node.Location.X - BottomRight.X
                    NewLocation.Y = Node.Location.Y - BottomRight.Y

                    Node.Location = NewLocation

                End If
            Loop

            Return TopLeft

        End Function

        ''' <summary>
        ''' Counts children not yet placed whose Depth does not exceed ParentDepth.
        ''' </summary>
        Private Function CountChildren(ByVal ChildNodes As Nodes, ByVal ParentDepth As Integer) As Integer

            Dim Count As Integer
            Dim ChildrenEnumerator As IDictionaryEnumerator
            Dim Child As Node

            ChildrenEnumerator = ChildNodes.GetEnumerator
            Do While ChildrenEnumerator.MoveNext

                Child = CType(ChildrenEnumerator.Value, Node)
                If Not Child.Assigned AndAlso Child.Depth <= ParentDepth Then Count += 1

            Loop

            Return Count

        End Function

        ''' <summary>
        ''' Returns the unplaced entry with the greatest Depth not above ParentDepth, the first
        ''' enumerated on ties, or Nothing when none qualify, which ends the loops in RadialLayout
        ''' and GetTreeLayout.
        ''' </summary>
        Private Function DeepestNode(ByVal ChildNodes As Nodes, ByVal ParentDepth As Integer) As Node

            Dim Result As Node
            Dim ChildrenEnumerator As IDictionaryEnumerator
            Dim Child As Node

            ChildrenEnumerator = ChildNodes.GetEnumerator
            Do While ChildrenEnumerator.MoveNext

                Child = CType(ChildrenEnumerator.Value, Node)
                If Not Child.Assigned AndAlso Child.Depth <= ParentDepth Then
                    If Result Is Nothing Then
                        Result = Child
                    Else
                        If Child.Depth > Result.Depth Then Result = Child
                    End If
                End If

            Loop

            Return Result

        End Function

        ''' <summary>
        ''' Returns the unassigned node with the greatest Level, the first enumerated on ties, or
        ''' Nothing for an empty collection.
        ''' </summary>
        Private Function FindBase(ByVal ChildNodes As Nodes) As Node

            Dim NodesEnumerator As IDictionaryEnumerator
            Dim Node As Node
            Dim Parent As Node

            NodesEnumerator = ChildNodes.GetEnumerator
            Do While NodesEnumerator.MoveNext

                Node = CType(NodesEnumerator.Value, Node)
                If Not Node.Assigned Then

                    If Parent Is Nothing Then

                        Parent = Node

                    ElseIf Node.Level > Parent.Level Then

                        Parent = Node

                    End If

                End If

            Loop

            Return Parent

        End Function

        ''' <summary>
        ''' Among nodes that no working-set node lists as a child, returns the one with the smallest
        ''' Depth, or Nothing if every node has a parent.
        ''' </summary>
        Private Function BaseNode(ByVal ChildNodes As Nodes) As Node

            Dim NodesEnumerator As IDictionaryEnumerator
            Dim Node As Node
            Dim Base As Node

            NodesEnumerator = ChildNodes.GetEnumerator
            Do While NodesEnumerator.MoveNext

                Node = CType(NodesEnumerator.Value, Node)
                ' ExistsParent scans the whole working set for each candidate, so this costs the
                ' square of the node count.
                If Not ExistsParent(_Nodes, NodesEnumerator.Key) Then

                    If Base Is Nothing Then

                        Base = Node

                    ElseIf Node.Depth < Base.Depth Then

                        Base = Node

                    End If

                End If

            Loop

            Return Base

        End Function

        ''' <summary>
        ''' Rounds each location to whole pixels with Point.Round before adding the offset.
        ''' </summary>
        Private Sub ApplyLocations(ByVal Offset As Size)

            Dim Node As Node
            Dim Location As Point
            Dim Shape As Shape
            Dim NodesEnumerator As IDictionaryEnumerator

            '//Apply the layout
            NodesEnumerator = Me.Nodes.GetEnumerator
            Do While NodesEnumerator.MoveNext

                Node = CType(NodesEnumerator.Value, Node)
                If Node.Assigned AndAlso Not Node.Shape Is Nothing Then
                    Shape = Node.Shape
                    Location = Point.Round(Node.Location)
                    Location.Offset(Offset.Width, Offset.Height)
                    Shape.Location = Location
                    Shape = Nothing
                End If

            Loop

        End Sub

        ''' <summary>
        ''' Counts working-set nodes whose Level equals the argument.
        ''' </summary>
        Private Function DeepestNodes(ByVal Level As Integer) As Integer

            Dim nodesAtTier As Integer
            Dim NodeEnumerator As IDictionaryEnumerator
            Dim Node As Node

            NodeEnumerator = Me.Nodes.GetEnumerator
            Do While NodeEnumerator.MoveNext

                Node = CType(NodeEnumerator.Value, Node)
                If Node.Level = Level Then nodesAtTier += 1

            Loop

            Return nodesAtTier

        End Function

        ''' <summary>
        ''' Child entries are reset as well, through ClearChildren, so children reached through
        ''' ChildNodes start each level count from zero.
        ''' </summary>
        Private Sub ClearNodes()

            Dim NodesEnumerator As IDictionaryEnumerator
            Dim Node As Node

            NodesEnumerator = _Nodes.GetEnumerator
            Do While NodesEnumerator.MoveNext
                Node = CType((NodesEnumerator.Value), Node)
                Node.Level = 0
                Node.Assigned = False
                Node.Traverse = 0
                ClearChildren(Node)
            Loop

        End Sub

        Private Sub ClearChildren(ByVal Base As Node)

            Dim ChildrenEnumerator As IDictionaryEnumerator
            Dim Child As Node

            ChildrenEnumerator = Base.ChildNodes.GetEnumerator
            Do While ChildrenEnumerator.MoveNext
                Child = CType(ChildrenEnumerator.Value, Node)
                Child.Level = 0
                Child.Assigned = False
                Child.Traverse = 0
            Loop

        End Sub

        ''' <summary>
        ''' Clears Assigned on every node; Angle is set to -1 only on entries listed as some node's
        ''' child, so a node that is nobody's child keeps its old angle.
        ''' </summary>
        Private Sub ResetAngles()

            Dim NodesEnumerator As IDictionaryEnumerator
            Dim Node As Node

            NodesEnumerator = _Nodes.GetEnumerator
            Do While NodesEnumerator.MoveNext
                Node = CType((NodesEnumerator.Value), Node)
                Node.Assigned = False
                ResetChildrenAngles(Node)
            Loop

        End Sub

        Private Sub ResetChildrenAngles(ByVal Base As Node)

            Dim ChildrenEnumerator As IDictionaryEnumerator
            Dim Child As Node

            ChildrenEnumerator = Base.ChildNodes.GetEnumerator
            Do While ChildrenEnumerator.MoveNext
                Child = CType(ChildrenEnumerator.Value, Node)
                Child.Assigned = False
                Child.Angle = -1
            Loop

        End Sub

        ''' <summary>
        ''' Sets the same flag on every node in the working set, without touching child entries.
        ''' </summary>
        Private Sub SetComplete(ByVal Value As Boolean)

            Dim NodesEnumerator As IDictionaryEnumerator
            Dim Node As Node

            NodesEnumerator = _Nodes.GetEnumerator
            Do While NodesEnumerator.MoveNext
                Node = CType(NodesEnumerator.Value, Node)
                Node.Assigned = Value
            Loop

        End Sub

        ''' <summary>
        ''' Reaching the end without a match returns the Boolean default, False.
        ''' </summary>
        Private Function ExistsParent(ByVal Nodes As Nodes, ByVal NodeKey As Object) As Boolean

            '//Check for any parents of the node to be layed out
            Dim NodesEnumerator As IDictionaryEnumerator
            Dim Node As Node
            NodesEnumerator = Nodes.GetEnumerator
            Do While NodesEnumerator.MoveNext
                Node = CType(NodesEnumerator.Value, Node)
                If Node.ChildNodes.Contains(NodeKey) Then Return True
            Loop

        End Function

        ''' <summary>
        ''' Angles are in degrees from the +X axis toward +Y: radius 80 at 0 degrees from (100, 100)
        ''' gives (180, 100).
        ''' </summary>
        Private Function CalcRadial(ByVal Location As PointF, ByVal Angle As Single, ByVal Radius As Single) As PointF

            Dim Radian As Double = CalcRadian(Angle)
            Dim Result As New PointF

            '//x = (radius * cos(radians)) + centre.x
            '//y = (radius * sin(radians)) + centre.y
            Result.X = Location.X + (Radius * Math.Cos(Radian))
            Result.Y = Location.Y + (Radius * Math.Sin(Radian))

            Return Result

        End Function

        ''' <summary>
        ''' Moves from p1 toward p2 by half the gap times Scale / dx: Scale 1 and dx 2 give a point
        ''' a quarter of the way, and Scale equal to dx gives the midpoint.
        ''' </summary>
        Private Function Midpoint(ByVal p1 As PointF, ByVal p2 As PointF, ByVal dx As Integer, ByVal Scale As Integer) As PointF

            Dim Ratio As Single = Scale / dx
            Dim DeltaX As Single = ((p2.X - p1.X) / 2) * Ratio
            Dim DeltaY As Single = ((p2.Y - p1.Y) / 2) * Ratio
            Dim Result As New PointF

            Result = New PointF(p1.X + DeltaX, p1.Y + DeltaY)

            Return Result

        End Function

        ''' <summary>
        ''' Every node must have a Shape, since each case reads its position or size; halves use
        ''' integer division, so a target at X 100 and width 80 centres a 30-wide node at X 125.
        ''' </summary>
        Private Sub ArrangeNodes(ByRef Nodes As Nodes, ByVal Target As Shape, ByVal Mode As AlignModeEnum)

            Dim Node As Node
            Dim d As Shape = Target
            Dim NodesEnumerator As IDictionaryEnumerator

            '//Set the child node positions
            NodesEnumerator = Nodes.GetEnumerator
            Do While NodesEnumerator.MoveNext
                Node = CType(NodesEnumerator.Value, Node)

                Select Case Mode

                    Case AlignModeEnum.AlignLeft

                        Node.Location = New PointF((d.Location.X), Node.Shape.Location.Y)

                    Case AlignModeEnum.AlignCentre

                        Node.Location = New PointF((d.Location.X + Target.Rectangle.Width \ 2 - Node.Shape.Rectangle.Width \ 2), Node.Shape.Location.Y)

                    Case AlignModeEnum.AlignRight

                        Node.Location = New PointF((d.Location.X + Target.Rectangle.Width - Node.Shape.Rectangle.Width), Node.Shape.Location.Y)

                    Case AlignModeEnum.AlignTop

                        Node.Location = New PointF(Node.Shape.Location.X, d.Location.Y)

                    Case AlignModeEnum.AlignMiddle

                        Node.Location = New PointF(Node.Shape.Location.X, d.Location.Y + Target.Rectangle.Height \ 2 - Node.Shape.Rectangle.Height \ 2)

                    Case AlignModeEnum.AlignBottom

                        Node.Location = New PointF(Node.Shape.Location.X, d.Location.Y + Target.Rectangle.Height - Node.Shape.Rectangle.Height)

                End Select

                ' Marking the node lets ApplyLayout write it; a mode outside the enum leaves
                ' Location unchanged but still marks it.
                Node.Assigned = True

            Loop

            d = Nothing

        End Sub

#End Region

#Region "Methods: Arrangement"

        ''' <summary>
        ''' Places shapes left to right in key order and wraps to a new row when the next cell would
        ''' pass TotalWidth.
        ''' </summary>
        Private Sub GridArrange(ByVal TotalWidth As Integer, ByVal HorizontalSpacing As Integer, ByVal VerticalSpacing As Integer, ByVal HorizontalPadding As Integer, ByVal VerticalPadding As Integer, ByVal Nodes As Nodes)

            Dim x As Integer = HorizontalPadding
            Dim y As Integer = VerticalPadding
            Dim Shape As Shape
            Dim Node As Node
            Dim NodesEnumerator As IDictionaryEnumerator
            ' Copies the collection into a SortedList, which orders cells by key; the keys must be
            ' comparable with one another.
            Dim SortedList As New SortedList(Nodes)

            '//Just set the sizes to the largest for any set to zero
            If HorizontalSpacing = 0 And VerticalSpacing = 0 Then

                '//Loop through the shapes
                NodesEnumerator = SortedList.GetEnumerator
                Do While NodesEnumerator.MoveNext

                    '//Get the next shape
                    Node = CType(NodesEnumerator.Value, Node)
                    If Not Node.Shape Is Nothing Then

                        Shape = Node.Shape
                        ' Each shape wider than the current spacing raises it to that width plus
                        ' 10: widths 60 then 80 give 70 and then 90.
                        If HorizontalSpacing < Shape.Width Then HorizontalSpacing = Shape.Width + 10
                        If VerticalSpacing < Shape.Height Then VerticalSpacing = Shape.Height + 10

                    End If

                Loop

                '//Set the padding (there must be no padding or spacing to get here)
                If HorizontalPadding = 0 And VerticalPadding = 0 Then

                    ' Padding becomes half the derived spacing, so spacing 90 puts the first cell
                    ' at 45.
                    HorizontalPadding = HorizontalSpacing \ 2
                    VerticalPadding = VerticalSpacing \ 2
                    x = HorizontalPadding
                    y = VerticalPadding

                End If

            End If

            '//Loop through the shapes
            NodesEnumerator = SortedList.GetEnumerator
            Do While NodesEnumerator.MoveNext

                '//Get the next shape
                Node = CType(NodesEnumerator.Value, Node)
                If Not Node.Shape Is Nothing Then

                    Shape = Node.Shape
                    ' With TotalWidth 300, spacing 90 and padding 45, cells go at X 45 and 135;
                    ' the third would end at 315, so it wraps to X 45 on the next row.
                    If x + HorizontalSpacing > TotalWidth Then
                        x = HorizontalPadding
                        y += VerticalSpacing
                    End If

                    Node.Location = New PointF(x, y)

                    x = x + HorizontalSpacing

                End If

                ' A node without a shape uses no cell and keeps its location, but is still marked
                ' for ApplyLayout.
                Node.Assigned = True

            Loop

        End Sub

#End Region

#Region "Methods: Math"

        Private Function NormalizeAngle(ByVal Angle As Single) As Single

            ' VB Mod keeps the sign of the dividend, so 450 gives 90 and -90 stays -90.
            Return Angle Mod 360

        End Function

        Private Function OppositeAngle(ByVal Angle As Single) As Single

            ' 270 gives 90 and 90 gives 270.
            Return (Angle + 180) Mod 360

        End Function

        Private Function CalcRadian(ByVal Angle As Single) As Double

            ' 180 degrees gives pi and 90 gives pi / 2.
            Return Angle * Math.PI / 180

        End Function

#End Region

#Region "Methods: lines"

        ''' <summary>
        ''' Looks up nodes by shape key, so NodesFromShapes must already have run over the shapes
        ''' these lines join; each line needs at least one pivot.
        ''' </summary>
        Private Sub SetChildNodes(ByVal Lines As Lines, ByVal Invert As Boolean)

            Dim Child As Node
            Dim Parent As Node
            Dim Line As Line
            Dim LinesEnumerator As IDictionaryEnumerator

            LinesEnumerator = Lines.GetEnumerator
            Do While LinesEnumerator.MoveNext

                Line = CType(LinesEnumerator.Value, Line)

                '//Get the connected shapes
                Dim FirstPivot As Pivot = CType(Line.Pivots.Item(0), Pivot)
                If Not FirstPivot.Shape Is Nothing Then

                    Parent = _Nodes.Item(FirstPivot.Shape.Key)

                    Dim LastPivot As Pivot = CType(Line.Pivots.Item(Line.Pivots.Count - 1), Pivot)
                    If Not LastPivot.Shape Is Nothing Then

                        Child = _Nodes.Item(LastPivot.Shape.Key)
                        ' Parent is recorded here even when Invert stores the link reversed;
                        ' NodeComparer reads it.
                        Child.Parent = Parent

                    End If

                End If

                ' A line with a free end on either side adds no link, and the key checks stop
                ' duplicate links from parallel lines.
                If Not Parent Is Nothing And Not Child Is Nothing Then

                    If Invert Then
                        If Not Child.ChildNodes.ContainsKey(Parent.Key) Then Child.ChildNodes.Add(Parent)
                    Else
                        If Not Parent.ChildNodes.ContainsKey(Child.Key) Then Parent.ChildNodes.Add(Child)
                    End If

                End If

                ' Both are declared outside the loop, so clearing them keeps a line with a free
                ' first end from reusing the previous line's pair.
                Parent = Nothing
                Child = Nothing

            Loop

        End Sub

        ''' <summary>
        ''' For each line, collects the shapes whose rectangles meet a square around the midpoint of
        ''' its end pivots, leaving out the two end shapes, and reroutes only when any were found.
        ''' </summary>
        Private Sub DynamicRouteLines(ByVal Lines As Lines, ByVal Shapes As Shapes, ByVal maximumPivots As Integer, ByVal maximumSize As Integer, ByVal Grain As Integer, ByVal Padding As Integer)

            Dim Shape As Shape
            Dim Line As Line
            Dim Rect As Rectangle
            Dim p1 As Pivot
            Dim p2 As Pivot
            Dim ShapesArray As New ArrayList
            Dim ShapesEnumerator As IDictionaryEnumerator
            Dim LinesEnumerator As IDictionaryEnumerator
            Dim CentrePoint As Point
            Dim CentreRect As Rectangle

            LinesEnumerator = Lines.GetEnumerator
            Do While LinesEnumerator.MoveNext

                Line = CType(LinesEnumerator.Value, Line)
                p1 = CType(Line.FirstPivot, Pivot)
                p2 = CType(Line.LastPivot, Pivot)

                CentrePoint = New Point((p1.Location.X + p2.Location.X) \ 2, (p1.Location.Y + p2.Location.Y) \ 2)
                CentreRect = New Rectangle(CentrePoint.X, CentrePoint.Y, 1, 1)
                Rect = CentreRect
                ' Inflating the 1 by 1 rectangle by maximumSize gives a square of side 2 ×
                ' maximumSize + 1: ends at (0, 0) and (100, 40) with 1000 give a square from
                ' (-950, -980) with side 2001.
                Rect.Inflate(maximumSize, maximumSize)

                ' One list is reused and cleared for every line.
                ShapesArray.Clear()

                '//Get a list of the shapes in this area
                ShapesEnumerator = Shapes.GetEnumerator
                Do While ShapesEnumerator.MoveNext

                    Shape = CType(ShapesEnumerator.Value, Shape)

                    '//Include the shape if it intersects with the bounds and if it is not
                    '//the shape at the end of the line
                    If Not p1.Shape Is Shape AndAlso Not p2.Shape Is Shape Then

                        If Rect.IntersectsWith(Shape.Rectangle) Then ShapesArray.Add(Shape)

                    End If

                Loop

                If ShapesArray.Count > 0 Then RouteLines(Line, ShapesArray, maximumPivots, maximumSize, Grain, Padding)

            Loop

        End Sub

        ''' <summary>
        ''' Works on the collection Pivots.Clone returns. It walks the segments and inserts pivots
        ''' into any segment that crosses a shape, then drops middle pivots on straight runs. The
        ''' result replaces the line's pivots only if it ends up with more pivots than the original.
        ''' </summary>
        Private Sub RouteLines(ByVal Line As Line, ByVal Shapes As ArrayList, ByVal maximumPivots As Integer, ByVal maximumSize As Integer, ByVal Grain As Integer, ByVal Padding As Integer)

            Dim LineRoute As Pivots = CType(Line.Pivots.Clone, Pivots)
            Dim Gradient1 As Double
            Dim Gradient2 As Double
            Dim Count As Integer = 1
            Dim p1 As Pivot
            Dim p2 As Pivot
            Dim p3 As Pivot

            '//Simply check the points and move from one end to the other
            Do Until Count = LineRoute.Count

                p3 = CType(LineRoute.Item(Count), Pivot)
                p1 = CType(LineRoute.Item(Count - 1), Pivot)

                '//Move the pivot if it intersects
                If Intersects(p1.Location, p3.Location, Shapes) Then
                    ' New pivots are inserted at Count, ahead of p3, and CheckPathPivots returns 1
                    ' on every path, so the next check starts at the first new pivot and the
                    ' segments it creates are tested in turn.
                    Count += CheckPathPivots(LineRoute, Shapes, Count, p1, p3, Grain, maximumSize, Padding, Line.AutoDocks)
                Else
                    Count += 1
                End If

                ' Passing the limit leaves without the tidy pass or the final assignment, so the
                ' line keeps its original pivots.
                If Count > maximumPivots Then Exit Sub

            Loop

            '//Now cycle through the pivots removing any redundant ones for a neater path
            Count = 1
            ' A middle pivot is removed when it and both neighbours share an X, or when the slopes
            ' into and out of it match: (0, 0), (10, 5), (20, 10) loses (10, 5).
            Do Until Count = LineRoute.Count - 1

                p3 = CType(LineRoute.Item(Count), Pivot)
                p1 = CType(LineRoute.Item(Count - 1), Pivot)
                p2 = CType(LineRoute.Item(Count + 1), Pivot)

                If p3.Location.X = p1.Location.X Or p3.Location.X = p2.Location.X Then

                    '//The pivot is perfectly horizontal or vertical and doesn't need tweaking
                    If p3.Location.X = p1.Location.X And p3.Location.X = p2.Location.X Then
                        LineRoute.RemoveAt(Count)
                    Else
                        Count += 1
                    End If

                Else

                    '//Determine whether the gradients are the same. If they are then tweaking will likely make no
                    '//difference so hitting is not an issue and the line segments are redundant
                    Gradient1 = (p3.Location.Y - p1.Location.Y) / (p3.Location.X - p1.Location.X)

                    Gradient2 = (p2.Location.Y - p3.Location.Y) / (p2.Location.X - p3.Location.X)

                    '//Remove the middle pivot if the gradiant is the same
                    If Gradient1 = Gradient2 Then
                        LineRoute.RemoveAt(Count)
                    Else
                        Count += 1
                    End If

                End If

            Loop

            '//Assign the line route back to the shape if there are more pivots
            If LineRoute.Count > Line.Pivots.Count Then Line.Pivots = LineRoute

        End Sub

        ''' <summary>
        ''' First tries one corner for an L-shaped route from CheckPathReversed; otherwise it asks
        ''' CheckPath2 for a two-pivot detour beside the midpoint. With Dock set, each new pivot is
        ''' snapped toward the centre of the end shape it lines up with.
        ''' </summary>
        Private Function CheckPathPivots(ByVal Route As ArrayList, ByVal Shapes As ArrayList, ByVal PivotIndex As Integer, ByVal p1 As Pivot, ByVal p2 As Pivot, ByVal Grain As Integer, ByVal Scale As Integer, ByVal Padding As Integer, ByVal Dock As Boolean) As Integer

            Dim deltaPX As Integer
            Dim deltaPY As Integer
            Dim EndPoint As Point
            Dim NewPivot As Pivot
            Dim Result() As Point
            Dim StartPoint As Point = p1.Location

            EndPoint = p2.Location
            deltaPX = EndPoint.X - StartPoint.X
            deltaPY = EndPoint.Y - StartPoint.Y

            '//try both options
            Result = CheckPathReversed(StartPoint, EndPoint, deltaPX, deltaPY, Shapes)

            If Result.GetLength(0) > 0 Then

                '//Add a pivot missing one out
                If StartPoint.Equals(Result(0)) Then

                    NewPivot = New Pivot(Result(1))
                    If Dock Then NewPivot.Location = DockPivot(NewPivot, p2)
                    Route.Insert(PivotIndex, NewPivot)

                Else

                    NewPivot = New Pivot(Result(0))
                    If Dock Then NewPivot.Location = DockPivot(NewPivot, p1)
                    Route.Insert(PivotIndex, NewPivot)

                End If

                Return 1

            End If

            ' Result(0) lies level with the start and Result(1) level with the end, which is why
            ' each is docked to that side's pivot.
            Result = CheckPath2(StartPoint, EndPoint, deltaPX, deltaPY, Grain, Scale, Shapes)

            '//No fix available
            If Result.GetLength(0) = 0 Then Return 1

            NewPivot = New Pivot(Result(0))
            If Dock Then NewPivot.Location = DockPivot(NewPivot, p1)
            Route.Insert(PivotIndex, NewPivot)

            NewPivot = New Pivot(Result(1))
            If Dock Then NewPivot.Location = DockPivot(NewPivot, p2)
            Route.Insert(PivotIndex + 1, NewPivot)

            Return 1

        End Function

        ''' <summary>
        ''' When the pivot shares Y with ToPivot, its Y moves to the vertical centre of ToPivot's
        ''' shape (a shape at Y 100 and 40 high gives 120); when it shares X, its X moves to the
        ''' horizontal centre.
        ''' </summary>
        Private Function DockPivot(ByVal Pivot As Pivot, ByVal ToPivot As Pivot) As Point

            Dim Location As Point = Pivot.Location
            If Location.Y = ToPivot.Location.Y Then
                If Not ToPivot.Shape Is Nothing Then
                    Location = New Point(Location.X, ToPivot.Shape.Location.Y + ToPivot.Shape.Rectangle.Height \ 2)
                End If
            End If
            If Location.X = ToPivot.Location.X Then
                If Not ToPivot.Shape Is Nothing Then
                    Location = New Point(ToPivot.Shape.Location.X + ToPivot.Shape.Rectangle.Width \ 2, Location.Y)
                End If
            End If

            Return Location

        End Function

        ''' <summary>
        ''' Tries the two corners of the rectangle spanned by the points. From (0, 0) to (100, 40)
        ''' the first corner is (100, 0), tested on (0, 0) to (100, 0); the second is (0, 40),
        ''' tested on (0, 40) to (100, 40). Only the returned leg is tested here; RouteLines checks
        ''' the other leg on its next step. An empty array means both legs hit a shape.
        ''' </summary>
        Private Function CheckPathReversed(ByVal LostPoint As Point, ByVal FoundPoint As Point, ByVal deltaPX As Integer, ByVal deltaPY As Integer, ByVal Shapes As ArrayList) As Point()

            Dim p3(1) As Point

            '//Move the pivot perpendicular to the mean angle of the current line segment
            '//Clockwise
            p3(0) = LostPoint
            p3(1) = FoundPoint
            If deltaPX <= deltaPY Then
                p3(1).X = p3(0).X
            Else
                p3(1).Y = p3(0).Y
            End If

            '//Check if the segment intersects with any shapes
            If Intersects(p3(0), p3(1), Shapes) Then

                '//Anti-clockwise
                p3(0) = LostPoint
                p3(1) = FoundPoint
                If deltaPX <= deltaPY Then
                    p3(0).X = p3(1).X
                Else
                    p3(0).Y = p3(1).Y
                End If

                If Intersects(p3(0), p3(1), Shapes) Then Return New Point() {}

            End If

            Return p3

        End Function

        ''' <summary>
        ''' Slides a segment sideways across the midpoint until it clears every shape. In the X case
        ''' the pair is (mid.X + offset, start Y) and (mid.X + offset, end Y); in the Y case the
        ''' offset is applied to Y instead.
        ''' </summary>
        Private Function CheckPath2(ByVal LostPoint As Point, ByVal FoundPoint As Point, ByVal deltaPX As Integer, ByVal deltaPY As Integer, ByVal Grain As Integer, ByVal Scale As Integer, ByVal Shapes As ArrayList) As Point()

            Dim Success As Boolean
            Dim Counter As Integer
            Dim PointMidPoint As Point
            Dim p3(1) As Point

            p3(0) = LostPoint
            p3(1) = FoundPoint

            '//Move the midpoint of both points away from eachother perpendicular to the mean angle of the line
            '//GET THE MIDPOINT
            PointMidPoint = New Point(CInt(LostPoint.X + deltaPX / 2), CInt(LostPoint.Y + deltaPY / 2))

            Success = True
            Do While Success

                '//Move the pivots away from the midpoint enough to avoid the shape
                '//IF PLANE HORIZONTAL
                If deltaPX <= deltaPY Then
                    p3(0).X = PointMidPoint.X + Counter
                    p3(1).X = p3(0).X
                Else
                    '//IF PLANE VERTICAL
                    p3(0).Y = PointMidPoint.Y + Counter
                    p3(1).Y = p3(0).Y
                End If

                '//Check if they are intersecting
                Success = Intersects(p3(0), p3(1), Shapes)

                '//invert and increment the counter
                Counter = Counter * -1
                Grain = Grain * -1
                ' Flipping both the counter and the grain makes the offsets alternate sides while
                ' growing: with grain 5 they run 0, -5, 10, -15, 20 until the magnitude passes
                ' Scale and an empty array is returned.
                Counter += Grain

                '//Range check
                If Math.Abs(Counter) > Scale Then Return New Point() {}

            Loop

            Return p3

        End Function

        ''' <summary>
        ''' True when the slopes of p1 to p2 and p2 to p3 differ in magnitude, so 1 and -1 count as
        ''' the same; a vertical first leg returns whether p3 keeps the same X.
        ''' </summary>
        Private Function CheckGradient(ByVal p1 As Point, ByVal p2 As Point, ByVal p3 As Point) As Boolean

            If p2.X = p1.X Then Return p3.X = p1.X

            Dim Gradient1 As Double = (p2.Y - p1.Y) / (p2.X - p1.X)
            Dim Gradient2 As Double = (p3.Y - p2.Y) / (p3.X - p2.X)

            Return Not (Math.Abs(Gradient1) = Math.Abs(Gradient2))

        End Function

        ''' <summary>
        ''' Reports a shape whose rectangle overlaps the given one without lying wholly inside it;
        ''' with no such shape the Boolean default, False, is returned.
        ''' </summary>
        Private Function Intersects(ByVal Rectangle As Rectangle, ByVal Shapes As ArrayList) As Boolean

            Dim Shape As Shape
            Dim Enumerator As IEnumerator

            '//Check for interceptions with shapes
            Enumerator = Shapes.GetEnumerator
            Do While Enumerator.MoveNext

                Dim ShapeRectangle As Rectangle
                Shape = CType(Enumerator.Current, Shape)

                '//Check if the rectangle intersects any shape rectangles it does not contain
                ShapeRectangle = Shape.Rectangle
                If Rectangle.IntersectsWith(ShapeRectangle) AndAlso Not Rectangle.Contains(ShapeRectangle) Then Return True

            Loop

        End Function

        ''' <summary>
        ''' True as soon as the segment meets any edge of any shape's rectangle, as
        ''' CheckIntersections tests it; otherwise the Boolean default, False.
        ''' </summary>
        Private Function Intersects(ByVal LostPoint As Point, ByVal FoundPoint As Point, ByVal Shapes As ArrayList) As Boolean

            Dim Shape As Shape
            Dim Enumerator As IEnumerator

            '//Check for interceptions with shapes
            Enumerator = Shapes.GetEnumerator
            Do While Enumerator.MoveNext

                Shape = CType(Enumerator.Current, Shape)

                '//Check if the new point line intersect any rectangles
                If CheckIntersections(LostPoint, FoundPoint, Shape.Rectangle) Then Return True

            Loop

        End Function

        Private Function CheckIntersections(ByVal FoundPoint As Point, ByVal LostPoint As Point, ByVal ShapeRect As Rectangle) As Boolean

            ' Tests the segment against the top, right, bottom and left edges in turn.
            If LinesIntersect(FoundPoint.X, FoundPoint.Y, LostPoint.X, LostPoint.Y, ShapeRect.X, ShapeRect.Y, ShapeRect.Right, ShapeRect.Y) Then Return True
            If LinesIntersect(FoundPoint.X, FoundPoint.Y, LostPoint.X, LostPoint.Y, ShapeRect.Right, ShapeRect.Y, ShapeRect.Right, ShapeRect.Bottom) Then Return True
            If LinesIntersect(FoundPoint.X, FoundPoint.Y, LostPoint.X, LostPoint.Y, ShapeRect.Right, ShapeRect.Bottom, ShapeRect.X, ShapeRect.Bottom) Then Return True
            If LinesIntersect(FoundPoint.X, FoundPoint.Y, LostPoint.X, LostPoint.Y, ShapeRect.X, ShapeRect.Bottom, ShapeRect.X, ShapeRect.Y) Then Return True

            Return False

        End Function

        ''' <summary>
        ''' Treats both segments as lines y = m x + c, finds where they meet, and accepts the point
        ''' only if it lies within both segments' X and Y ranges: (0, 0) to (10, 10) against (0, 10)
        ''' to (10, 0) meet at (5, 5) and return True.
        ''' </summary>
        Public Function LinesIntersect(ByVal p1 As Point, ByVal p2 As Point, ByVal p3 As Point, ByVal p4 As Point) As Boolean

            Dim m As Double
            Dim m2 As Double
            Dim c As Double
            Dim c2 As Double
            Dim x As Double
            Dim y As Double

            '//Draw vertical
            If p1.X = p2.X AndAlso p2.X = p3.X Then Return True

            '//Parallel vertical
            If p2.X = p1.X AndAlso p3.X = p4.X Then Return False

            If p2.X <> p1.X Then

                '//Draw gradiant and y intercept
                m = (p2.Y - p1.Y) / (p2.X - p1.X)
                c = p1.Y - (m * p1.X)

            End If

            If p4.X <> p3.X Then

                '//Draw gradiant and y intercept
                m2 = (p4.Y - p3.Y) / (p4.X - p3.X)
                c2 = p3.Y - (m2 * p3.X)

            End If

            '//Calculate intersection
            If p2.X = p1.X OrElse p4.X = p3.X Then

                ' With one vertical segment, x is that segment's X and y comes from the other
                ' line: (5, 0) to (5, 10) against (0, 2) to (10, 4) gives y 3, so they meet at (5,
                ' 3).
                If p2.X = p1.X Then

                    y = (m2 * p1.X) + c2
                    x = p1.X

                Else

                    y = (m * p3.X) + c
                    x = p3.X

                End If

            Else
                '//Calculate intersection
                x = -(c - c2) / (m - m2)
                ' Equal slopes make the division by zero yield an infinite or undefined Double, so
                ' this check decides instead: parallel lines count as meeting only when their
                ' intercepts match.
                y = c + (m * x)

                '//Check if 2nd plane horizontal
                If m = m2 Then Return c = c2
            End If

            '//check if the lines intersect
            '//Check formulae
            If (p1.X - x) * (x - p2.X) >= 0 Then
                If (p3.X - x) * (x - p4.X) >= 0 Then
                    If (p1.Y - y) * (y - p2.Y) >= 0 Then
                        If (p3.Y - y) * (y - p4.Y) >= 0 Then
                            Return True
                        End If
                    End If
                End If
            End If

            Return False

        End Function

        ''' <summary>
        ''' Same calculation on separate integer coordinates, used by CheckIntersections; VB's / on
        ''' Integers yields a Double, so slopes keep their fractions.
        ''' </summary>
        Public Function LinesIntersect(ByVal p1x As Integer, ByVal p1y As Integer, ByVal p2x As Integer, ByVal p2y As Integer, ByVal p3x As Integer, ByVal p3y As Integer, ByVal p4x As Integer, ByVal p4y As Integer) As Boolean

            Dim m As Double
            Dim m2 As Double
            Dim c As Double
            Dim c2 As Double
            Dim x As Double
            Dim y As Double

            '//Draw vertical
            If p1x = p2x AndAlso p2x = p3x Then Return True

            '//Parallel vertical
            If p2x = p1x AndAlso p3x = p4x Then Return False

            If p2x <> p1x Then

                '//Draw gradiant and y intercept
                m = (p2y - p1y) / (p2x - p1x)
                c = p1y - (m * p1x)

            End If

            If p4x <> p3x Then

                '//Draw gradiant and y intercept
                m2 = (p4y - p3y) / (p4x - p3x)
                c2 = p3y - (m2 * p3x)

            End If

            '//Calculate intersection
            If p2x = p1x OrElse p4x = p3x Then

                If p2x = p1x Then

                    y = (m2 * p1x) + c2
                    x = p1x

                Else

                    y = (m * p3x) + c
                    x = p3x

                End If

            Else
                '//Calculate intersection
                x = -(c - c2) / (m - m2)
                y = c + (m * x)

                '//Check if 2nd plane horizontal
                If m = m2 Then Return c = c2
            End If

            '//check if the lines intersect
            '//Check formulae
            If (p1x - x) * (x - p2x) >= 0 Then
                If (p3x - x) * (x - p4x) >= 0 Then
                    If (p1y - y) * (y - p2y) >= 0 Then
                        If (p3y - y) * (y - p4y) >= 0 Then
                            Return True
                        End If
                    End If
                End If
            End If

            Return False

        End Function


#End Region

    End Class

#End Region

End Namespace
