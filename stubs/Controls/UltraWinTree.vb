' Stand-in for Infragistics.Win (Appearance) and Infragistics.Win.UltraWinTree (the UltraTree control,
' its nodes and node collections), built on the Windows Forms TreeView.

Imports System.ComponentModel

Namespace Infragistics.Win

    ''' <summary>
    ''' Look of a control. Only the border colour is kept.
    ''' </summary>
    Public Class Appearance
        Private m_objBorderColor As Color = Color.Empty

        Public Property BorderColor() As Color
            Get
                Return m_objBorderColor
            End Get
            Set(ByVal Value As Color)
                m_objBorderColor = Value
            End Set
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTree

    ''' <summary>
    ''' How nodes are selected: one at a time with dragging, or several.
    ''' </summary>
    Public Enum SelectType
        SingleAutoDrag
        Extended
    End Enum

    ''' <summary>
    ''' Settings that apply to every node of a tree.
    ''' </summary>
    Public Class Override
        Private m_enmSelectionType As SelectType = SelectType.SingleAutoDrag

        Public Property SelectionType() As SelectType
            Get
                Return m_enmSelectionType
            End Get
            Set(ByVal Value As SelectType)
                m_enmSelectionType = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Event data for BeforeExpand; setting Cancel keeps the node collapsed.
    ''' </summary>
    Public Class CancelableNodeEventArgs
        Inherits CancelEventArgs

        Private m_objNode As UltraTreeNode

        Friend Sub New(ByVal objNode As UltraTreeNode)
            m_objNode = objNode
        End Sub

        Public ReadOnly Property TreeNode() As UltraTreeNode
            Get
                Return m_objNode
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Walks a fixed list of nodes taken when the enumerator was made, so nodes may be removed
    ''' while walking.
    ''' </summary>
    Public Class NodeEnumerator
        Private m_arrNodes As UltraTreeNode()
        Private m_intIndex As Integer = -1

        Friend Sub New(ByVal arrNodes As UltraTreeNode())
            m_arrNodes = arrNodes
        End Sub

        Public Function MoveNext() As Boolean
            m_intIndex += 1
            Return m_intIndex < m_arrNodes.Length
        End Function

        Public ReadOnly Property Current() As UltraTreeNode
            Get
                Return m_arrNodes(m_intIndex)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The child nodes of a tree or of a node. Keys need not be unique and may be empty.
    ''' Enumerating walks the nodes present when it started.
    ''' </summary>
    Public Class TreeNodesCollection
        Implements IEnumerable

        Private m_colNodes As TreeNodeCollection

        Friend Sub New(ByVal colNodes As TreeNodeCollection)
            m_colNodes = colNodes
        End Sub

        Public Function Add(ByVal key As String, ByVal text As String) As UltraTreeNode
            Dim objNode As New UltraTreeNode(key, text)
            m_colNodes.Add(objNode)
            Return objNode
        End Function

        Public Function Add(ByVal node As UltraTreeNode) As Integer
            Return m_colNodes.Add(node)
        End Function

        Public Function Insert(ByVal index As Integer, ByVal key As String, ByVal text As String) As UltraTreeNode
            Dim objNode As New UltraTreeNode(key, text)
            m_colNodes.Insert(index, objNode)
            Return objNode
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            Return IndexOf(key) >= 0
        End Function

        ''' <summary>
        ''' Index of the first node with this key (compared exactly), or -1.
        ''' </summary>
        Public Function IndexOf(ByVal key As String) As Integer
            For intIndex As Integer = 0 To m_colNodes.Count - 1
                If CType(m_colNodes(intIndex), UltraTreeNode).Key = key Then Return intIndex
            Next
            Return -1
        End Function

        Public Sub Clear()
            m_colNodes.Clear()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_colNodes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraTreeNode
            Get
                Return CType(m_colNodes(index), UltraTreeNode)
            End Get
        End Property

        Public Function GetEnumerator() As NodeEnumerator
            Return New NodeEnumerator(ToArray())
        End Function

        Private Function GetObjectEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ToArray().GetEnumerator()
        End Function

        Private Function ToArray() As UltraTreeNode()
            Dim arrNodes(m_colNodes.Count - 1) As UltraTreeNode
            m_colNodes.CopyTo(arrNodes, 0)
            Return arrNodes
        End Function
    End Class

    ''' <summary>
    ''' The nodes selected in a tree when it was read; also the data of a selection drag.
    ''' </summary>
    Public Class SelectedNodesCollection
        Private m_colNodes As New List(Of UltraTreeNode)

        Friend Sub New(ByVal objNode As UltraTreeNode)
            If objNode IsNot Nothing Then m_colNodes.Add(objNode)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_colNodes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraTreeNode
            Get
                Return m_colNodes(index)
            End Get
        End Property

        Public Function GetEnumerator() As NodeEnumerator
            Return New NodeEnumerator(m_colNodes.ToArray())
        End Function
    End Class

    ''' <summary>
    ''' Images shown on one side of a node. The first image index on the left is the node's icon;
    ''' images on the right are drawn after its text.
    ''' </summary>
    Public Class NodeImages
        Private m_objNode As UltraTreeNode
        Private m_bLeft As Boolean
        Friend m_colImages As New ArrayList

        Friend Sub New(ByVal objNode As UltraTreeNode, ByVal bLeft As Boolean)
            m_objNode = objNode
            m_bLeft = bLeft
        End Sub

        Public Function Add(ByVal image As Object) As Integer
            m_colImages.Add(image)
            Changed()
            Return m_colImages.Count - 1
        End Function

        Public Sub Clear()
            m_colImages.Clear()
            Changed()
        End Sub

        Private Sub Changed()
            If m_bLeft Then
                Dim intIndex As Integer = -1
                If m_colImages.Count > 0 AndAlso Not TypeOf m_colImages(0) Is Image Then intIndex = Convert.ToInt32(m_colImages(0))
                m_objNode.ImageIndex = intIndex
                m_objNode.SelectedImageIndex = intIndex
            ElseIf m_objNode.TreeView IsNot Nothing Then
                m_objNode.TreeView.Invalidate()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A node of an UltraTree: a TreeNode with a key, left and right images and typed children.
    ''' </summary>
    Public Class UltraTreeNode
        Inherits TreeNode

        Private m_colNodes As TreeNodesCollection
        Private m_colLeftImages As NodeImages
        Private m_colRightImages As NodeImages

        Friend Sub New(ByVal key As String, ByVal text As String)
            MyBase.New(text)
            MyBase.Name = key
            m_colNodes = New TreeNodesCollection(MyBase.Nodes)
            m_colLeftImages = New NodeImages(Me, True)
            m_colRightImages = New NodeImages(Me, False)
        End Sub

        Public ReadOnly Property Key() As String
            Get
                Return MyBase.Name
            End Get
        End Property

        Public Shadows ReadOnly Property Nodes() As TreeNodesCollection
            Get
                Return m_colNodes
            End Get
        End Property

        Public Shadows ReadOnly Property Parent() As UltraTreeNode
            Get
                Return TryCast(MyBase.Parent, UltraTreeNode)
            End Get
        End Property

        ''' <summary>
        ''' The top-level node above this one (itself when it has no parent).
        ''' </summary>
        Public ReadOnly Property RootNode() As UltraTreeNode
            Get
                Dim objNode As UltraTreeNode = Me
                While objNode.Parent IsNot Nothing
                    objNode = objNode.Parent
                End While
                Return objNode
            End Get
        End Property

        ''' <summary>
        ''' The node after this one in the expanded outline (first child when expanded, else the
        ''' next sibling of this node or of an ancestor), or Nothing.
        ''' </summary>
        Public Shadows ReadOnly Property NextVisibleNode() As UltraTreeNode
            Get
                If MyBase.IsExpanded AndAlso MyBase.Nodes.Count > 0 Then Return CType(MyBase.Nodes(0), UltraTreeNode)
                Dim objNode As TreeNode = Me
                While objNode IsNot Nothing
                    If objNode.NextNode IsNot Nothing Then Return CType(objNode.NextNode, UltraTreeNode)
                    objNode = objNode.Parent
                End While
                Return Nothing
            End Get
        End Property

        Public Property Expanded() As Boolean
            Get
                Return MyBase.IsExpanded
            End Get
            Set(ByVal Value As Boolean)
                If Value Then MyBase.Expand() Else MyBase.Collapse()
            End Set
        End Property

        Public Property Selected() As Boolean
            Get
                Return MyBase.TreeView IsNot Nothing AndAlso MyBase.TreeView.SelectedNode Is Me
            End Get
            Set(ByVal Value As Boolean)
                If MyBase.TreeView Is Nothing Then Return
                If Value Then
                    MyBase.TreeView.SelectedNode = Me
                ElseIf MyBase.TreeView.SelectedNode Is Me Then
                    MyBase.TreeView.SelectedNode = Nothing
                End If
            End Set
        End Property

        Public ReadOnly Property LeftImages() As NodeImages
            Get
                Return m_colLeftImages
            End Get
        End Property

        Public ReadOnly Property RightImages() As NodeImages
            Get
                Return m_colRightImages
            End Get
        End Property

        ''' <summary>
        ''' A copy of this node and its children, with the same key, text, tag and images, in no tree.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim objNode As New UltraTreeNode(Me.Key, Me.Text)
            objNode.Tag = Me.Tag
            For Each objImage As Object In m_colLeftImages.m_colImages
                objNode.LeftImages.Add(objImage)
            Next
            For Each objImage As Object In m_colRightImages.m_colImages
                objNode.RightImages.Add(objImage)
            Next
            For Each objChild As TreeNode In MyBase.Nodes
                objNode.Nodes.Add(CType(objChild.Clone(), UltraTreeNode))
            Next
            Return objNode
        End Function
    End Class

    ''' <summary>
    ''' A tree of UltraTreeNodes. BeforeExpand lets nodes fill in their children when first opened;
    ''' dragging a node selects it and raises SelectionDragStart.
    ''' </summary>
    Public Class UltraTree
        Inherits TreeView
        Implements ISupportInitialize

        Private m_colNodes As TreeNodesCollection
        Private m_objAppearance As New Appearance
        Private m_bFlatMode As Boolean
        Private m_objOverride As New Override

        Public Event SelectionDragStart As EventHandler
        Public Shadows Event BeforeExpand(ByVal sender As Object, ByVal e As CancelableNodeEventArgs)

        Public Sub New()
            MyBase.New()
            m_colNodes = New TreeNodesCollection(MyBase.Nodes)
            MyBase.HideSelection = False
            MyBase.DrawMode = TreeViewDrawMode.OwnerDrawText
        End Sub

        Public Shadows ReadOnly Property Nodes() As TreeNodesCollection
            Get
                Return m_colNodes
            End Get
        End Property

        Public Property Appearance() As Appearance
            Get
                Return m_objAppearance
            End Get
            Set(ByVal Value As Appearance)
                m_objAppearance = Value
            End Set
        End Property

        ''' <summary>
        ''' A flat tree has a single-line border.
        ''' </summary>
        Public Property FlatMode() As Boolean
            Get
                Return m_bFlatMode
            End Get
            Set(ByVal Value As Boolean)
                m_bFlatMode = Value
                MyBase.BorderStyle = If(Value, BorderStyle.FixedSingle, BorderStyle.Fixed3D)
            End Set
        End Property

        Public Property Override() As Override
            Get
                Return m_objOverride
            End Get
            Set(ByVal Value As Override)
                m_objOverride = Value
            End Set
        End Property

        Public ReadOnly Property SelectedNodes() As SelectedNodesCollection
            Get
                Return New SelectedNodesCollection(TryCast(MyBase.SelectedNode, UltraTreeNode))
            End Get
        End Property

        Public Shadows Property TopNode() As UltraTreeNode
            Get
                Return TryCast(MyBase.TopNode, UltraTreeNode)
            End Get
            Set(ByVal Value As UltraTreeNode)
                If Value IsNot Nothing Then MyBase.TopNode = Value
            End Set
        End Property

        Public Function GetNodeFromPoint(ByVal x As Integer, ByVal y As Integer) As UltraTreeNode
            Return TryCast(MyBase.GetNodeAt(x, y), UltraTreeNode)
        End Function

        Protected Overrides Sub OnBeforeExpand(ByVal e As TreeViewCancelEventArgs)
            MyBase.OnBeforeExpand(e)
            Dim objArgs As New CancelableNodeEventArgs(TryCast(e.Node, UltraTreeNode))
            RaiseEvent BeforeExpand(Me, objArgs)
            If objArgs.Cancel Then e.Cancel = True
        End Sub

        Protected Overrides Sub OnItemDrag(ByVal e As ItemDragEventArgs)
            MyBase.OnItemDrag(e)
            If e.Button = MouseButtons.Left Then
                MyBase.SelectedNode = TryCast(e.Item, TreeNode)
                RaiseEvent SelectionDragStart(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Nodes with right images get their text and those images drawn here; others are drawn
        ''' the usual way.
        ''' </summary>
        Protected Overrides Sub OnDrawNode(ByVal e As DrawTreeNodeEventArgs)
            Dim objNode As UltraTreeNode = TryCast(e.Node, UltraTreeNode)
            If objNode Is Nothing OrElse (objNode.RightImages.m_colImages.Count = 0 AndAlso (e.State And TreeNodeStates.Selected) = 0) OrElse e.Bounds.IsEmpty Then
                e.DrawDefault = True
                MyBase.OnDrawNode(e)
                Return
            End If
            Dim objColor As Color = MyBase.ForeColor
            If (e.State And TreeNodeStates.Selected) <> 0 Then
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                objColor = SystemColors.HighlightText
            End If
            TextRenderer.DrawText(e.Graphics, objNode.Text, MyBase.Font, e.Bounds, objColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPrefix)
            Dim intX As Integer = e.Bounds.Right + 2
            For Each objImage As Object In objNode.RightImages.m_colImages
                If TypeOf objImage Is Image Then
                    Dim objBitmap As Image = CType(objImage, Image)
                    e.Graphics.DrawImage(objBitmap, intX, e.Bounds.Top + (e.Bounds.Height - objBitmap.Height) \ 2, objBitmap.Width, objBitmap.Height)
                    intX += objBitmap.Width + 2
                End If
            Next
            MyBase.OnDrawNode(e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
