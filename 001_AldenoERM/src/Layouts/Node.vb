Imports System.Drawing
Imports System.Collections
Imports System.ComponentModel

Namespace Layouts
#Region "Nodes"

    ''' <summary>The Nodes collection is used by the layout clases to  temporarily store
    ''' shape information that is used when performing layouts. Shape nodes are 
    ''' stored in a hierarchy based on inbound relationships.</summary>
Public Class Nodes
        Inherits Hashtable

#Region "Constructors"

        ''' <summary>Creates a new collection of Nodes.</summary>
        Public sub new()
            ' Keys follow Hashtable rules: a duplicate or Nothing key makes Add throw, and
            ' enumeration order is unspecified.
            MyBase.new()
        End Sub
        
        ''' <summary>Creates a new collection of nodes from an existing collection of shapes.</summary>
        <Description("Creates a new collection of nodes from a collection of shapes.")>Public sub new(shapes as Shapes)
            MyBase.new()
            
            Dim e as DictionaryEntry
            Dim shape as Shape
            Dim count as Integer = 1
            
            ' Each node keeps the key the shape has in the shapes collection. Add(Shapes) keys by
            ' Shape.Key instead, so the two can differ.
            For Each e In Shapes
                shape = e.Value
                Add(e.Key,shape)
                count = count + 1
            Next
            
        End Sub
        
#End Region

#Region "Methods"

        ''' <summary>Returns the hashtable key associated with a value in this collection.</summary>
        <Description("Returns the key associated with a value in this collection.")>Public Function KeyFromValue(value As object) As Object

            ' This is a linear scan by reference identity, not Equals. If one node sits under
            ' several keys, which key is returned depends on hashtable order.
            Dim Enumerator As IDictionaryEnumerator = Me.GetEnumerator()
                        
            ' If no entry matches, the function ends without a Return and yields Nothing.
            While Enumerator.MoveNext()
                If Enumerator.Value is value Then
                    Return Enumerator.Key
                End If
            End While
            
        End Function
        
        ''' <summary>Gets a node from the collection based on it's key in the hashtable.</summary>
        <Description("Returns a node from this collection based on it's key.")>Default Public Overloads ReadOnly Property Item(ByVal key as object) As Node
            Get
                ' A missing key returns Nothing. A non-Node value stored through the base
                ' Hashtable makes this cast throw.
                Return Ctype(MyBase.Item(key), Node)
            End Get
        End Property
        
        ''' <summary>Adds a New node to the node collection.</summary>
        <Description("Adds a new node to this collection.")>Public Overloads Function Add(ByVal key As Object) As Node
            
            ' This node has no shape until one is assigned.
            Dim node As New Node()
            node._key = key
            MyBase.Add(key, node)
            
            Return node
            
        End Function
        
        ''' <summary>Adds a New node to the node collection.</summary>
        <Description("Adds a new node to this collection.")>Public Overloads Function Add(ByVal key As Object, ByVal shape As Shape) As Node
            
            Dim node As New Node(shape)
            node.Shape = shape
            node._key = key
            ' The node's Key is the one passed here, so Node.Key and its hashtable key always
            ' agree for nodes added this way.
            MyBase.Add(key, node)
            
            Return node
            
        End Function
        
        ''' <summary>Adds an existing node to the node collection.</summary>
        <Description("Adds an existing node to this collection.")>Public Overloads Function Add(ByVal node As Node) As Node
            
            ' The node's own Key is used. A node built directly with New has Nothing as its key,
            ' which makes this call throw.
            MyBase.Add(node.Key, node)            
            Return node
            
        End Function
        
        ''' <summary>Replaces the contents of the node collection with nodes for a collection of shapes.</summary>
        <Description("Creates a new nodes collection from an existing shapes collection.")>Public Overloads Sub Add(ByVal shapes As Shapes)
            
            Dim e As DictionaryEntry
            Dim shape as Shape
            
            ' Existing nodes are discarded first. If a later Add throws, the collection keeps only
            ' the shapes added before the failure.
            MyBase.Clear()
            For Each e In Shapes

                shape = e.Value
                Me.Add(shape.Key, shape)
                
            Next
            
        End Sub
        
        ''' <summary>Returns a clone of this collection.</summary>
        Public Overrides Function Clone() As Object
            
            ' This is a shallow copy: the clone holds the same Node instances, so changes to a
            ' node's Location, Parent or ChildNodes are seen through both collections.
            Dim copy as Nodes = New Nodes
            
            Dim e As DictionaryEntry
            Dim shape As Node
            
            For Each e In Me
                shape = e.Value
                ' Entries are re-keyed by each node's Key. This differs from the source only where
                ' a node was stored under another key.
                copy.Add(shape)
            Next

            Return copy
            
        End Function
        
#End Region
        
    End Class
    
#End Region

#Region "Node"

    ''' <summary>The Node class represents a single shape in the layout internal
    ''' format.</summary>
    Public class Node
                
#Region "Private Variables"
    
        ''' <summary>
        ''' Only set by Nodes.Add. ToString throws NullReferenceException while it is Nothing.
        ''' </summary>
        Friend _key As Object
        Friend _parent As Node
        Private mstrShape As Shape
        ''' <summary>
        ''' Each node starts with its own empty child collection.
        ''' </summary>
        Private _child As Nodes = New Nodes
        Friend _depth As Integer
        Friend _level As Integer
        ''' <summary>
        ''' Starts at -1, while the other numeric fields start at 0.
        ''' </summary>
        Friend _angle As Single = -1
        Friend _location As PointF
        Friend _assigned As Boolean
        Friend _traverse As Integer
        
#End Region
        
#Region "Constructors"

        ''' <summary>Creates a new node with no properties set.</summary>
        Public sub new()
            MyBase.New()
        End Sub

        ''' <summary>Creates a new node based on an existing shape.</summary>
        Public sub new(shape as Shape)
            MyBase.New()
            
            Me.Shape = shape
            
        End Sub
        
#End Region
    
#Region "Properties"
        
        ''' <summary>Returns the hashtable key for this object.</summary>
        <Description("Returns the key for this object when contained in a collection.")>Public ReadOnly Property Key() As Object
            Get
                Return _key
            End Get
        End Property

        ''' <summary>Sets or gets the shape associated with this node.</summary>
        <Description("Sets or gets the shape associated with this node.")>Public Property Shape() As Shape
            Get
                Return mstrShape
            End Get
           Set(ByVal Value As Shape)
                mstrShape = Value
            End Set
        End Property
        
        ''' <summary>Gets or sets the parent node.</summary>
        <Description("Gets or sets the parent node for this node.")>Public Property Parent() As node
            Get
                Return _parent
            End Get
            Set(Value As Node)
                ' Setting the parent does not add this node to the parent's ChildNodes; the two
                ' must be kept in step by the caller.
                _parent = value
            End Set
        End Property
        
         ''' <summary>Sets or gets the child shapes for this node.</summary>
         <Description("Sets or gets the collection of child nodes for this node.")>Public Property ChildNodes() As Nodes
            Get
                Return _child
            End Get
            Set(Value As Nodes)
                _child = Value
            End Set
        End Property
        
        ''' <summary>Sets or gets the depth measure of this node.</summary>
        <Description("Sets or gets the child node depth for this node.")>Public Overridable Property Depth() As Integer
            Get
                Return _depth
            End Get
            Set(Value As Integer)
                _depth = Value
            End Set
        End Property
        
        ''' <summary>Sets or gets the level measure of this node.</summary>
        <Description("Sets or gets the child node depth for this node.")>Public Overridable Property Level() As Integer
            Get
                Return _level
            End Get
            Set(Value As Integer)
                _level = Value
            End Set
        End Property
        
        ''' <summary>Sets or gets the angle of this node.</summary>
        <Description("Sets or gets the radial layout angle for this node.")>Public Overridable Property Angle() As Single
            Get
                Return _angle
            End Get
            Set(Value As Single)
                _angle = Value
            End Set
        End Property
        
        ''' <summary>Sets or gets the number of times this node is traversed.</summary>
        <Description("Determines how many times this node has been traversed.")>Public Overridable Property Traverse() As Integer
            Get
                Return _traverse
            End Get
            Set(Value As Integer)
                _traverse = Value
            End Set
        End Property
       
        ''' <summary>Sets or gets the proposed location of this node.</summary>
        <Description("Sets or gets the proposed location for this node.")>Public Overridable Property Location() As PointF
            Get
                ' PointF is a structure, so this returns a copy. Assign a whole new PointF to
                ' change the location; setting X or Y on the returned value does not change the
                ' node.
                Return _location
            End Get
            Set(Value As PointF)
                _location = Value
            End Set
        End Property
        
        ''' <summary>Determines whether a location has been assigned.</summary>
        <Description("Determines whether a location for the node has been assigned.")>Public Overridable Property Assigned() As Boolean
            Get
                Return _assigned
            End Get
            Set(Value As Boolean)
                _assigned = Value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>Returns the key value as a string.</summary>
        <Description("Returns a string that represents the current object.")>Public Overrides Function ToString() As String
            
            Return _key.ToString

        End Function
                
#End Region

    End Class
    
#End Region

End Namespace
