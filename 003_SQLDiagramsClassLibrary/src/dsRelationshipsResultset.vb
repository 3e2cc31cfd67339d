' Defines a typed DataSet of three tables: Relationship rows, each with child rows in ObjectA and
' ObjectB describing the two related objects. The constructor links each child table to
' Relationship through the hidden Relationship_Id key. It does so with a nested relation named
' Relationship_ plus the child table's name, and both adding a child row and reading its parent
' look the relation up by that name. A Relationship row must exist before its children, which take
' it as their parent. The row getters read through TypedDataTable.GetValue and throw on null
' columns.
Option Strict On

''' <summary>
''' Typed DataSet of the relationships an IRelationshipsDiagramProvider reports: one Relationship
''' row per relationship with one ObjectA row (the provider's object) and one ObjectB row (the
''' related object) hanging off it.
''' </summary>
Public Class dsRelationshipsResultset
    Inherits DataSet

    ''' <summary>
    ''' Same values as RelationshipsLine.DIRECTION_TYPE: from ObjectA to ObjectB, or back.
    ''' </summary>
    Public Enum RELATIONSHIP_DIRECTION_TYPES
        RELATIONSHIP_DIRECTION_TO_OBJECT_B = 2
        RELATIONSHIP_DIRECTION_FROM_OBJECT_B = 3
    End Enum

    ''' <summary>
    ''' Same values as RelationshipsLine.MULTIPLICITY_TYPE.
    ''' </summary>
    Public Enum RELATIONSHIP_MULTIPLICITY_TYPES
        RELATIONSHIP_MULTIPLICITY_ONE_TO_ONE = 1
    End Enum

    ''' <summary>
    ''' Created once in the constructor; the properties below hand out these same instances.
    ''' </summary>
    Private m_tblRelationship As RelationshipDataTable
    Private m_tblObjectA As ObjectDataTable(Of ObjectARow)
    Private m_tblObjectB As ObjectDataTable(Of ObjectBRow)

    Public Sub New()
        MyBase.New("dsRelationshipsResultset")
        m_tblRelationship = New RelationshipDataTable
        m_tblObjectA = New ObjectDataTable(Of ObjectARow)("ObjectA")
        m_tblObjectB = New ObjectDataTable(Of ObjectBRow)("ObjectB")
        ' The tables join the DataSet before the relations are added, because a relation's columns
        ' must already belong to its tables.
        Me.Tables.AddRange(New DataTable() {m_tblRelationship, m_tblObjectA, m_tblObjectB})
        ' Nested makes WriteXml put each child element inside its Relationship element, while the
        ' hidden key itself is not written.
        Me.Relations.Add("Relationship_ObjectA", m_tblRelationship.Columns("Relationship_Id"), m_tblObjectA.Columns("Relationship_Id")).Nested = True
        Me.Relations.Add("Relationship_ObjectB", m_tblRelationship.Columns("Relationship_Id"), m_tblObjectB.Columns("Relationship_Id")).Nested = True
    End Sub

    Public ReadOnly Property Relationship() As RelationshipDataTable
        Get
            Return m_tblRelationship
        End Get
    End Property

    Public ReadOnly Property ObjectA() As ObjectDataTable(Of ObjectARow)
        Get
            Return m_tblObjectA
        End Get
    End Property

    Public ReadOnly Property ObjectB() As ObjectDataTable(Of ObjectBRow)
        Get
            Return m_tblObjectB
        End Get
    End Property

#Region "Relationship"
    ''' <summary>
    ''' AddTypedRow assigns values by position, so AddRelationshipRow's arguments follow the column
    ''' order. The auto-numbered key, added last, is filled in by the table.
    ''' </summary>
    Public Class RelationshipDataTable
        Inherits TypedDataTable(Of RelationshipRow)

        Public Sub New()
            MyBase.New("Relationship")
            AddColumn("Name", GetType(String))
            AddColumn("Type", GetType(Integer))
            AddColumn("StereotypeType", GetType(Integer))
            AddColumn("Direction", GetType(Integer))
            AddColumn("Multiplicity", GetType(Integer))
            AddKeyColumn("Relationship_Id")
        End Sub

        Public Function AddRelationshipRow(ByVal Name As String, ByVal Type As Integer, ByVal StereotypeType As Integer, ByVal Direction As Integer, ByVal Multiplicity As Integer) As RelationshipRow
            ' With no parent and no relation name, a Relationship row is a root row.
            Return AddTypedRow(Nothing, Nothing, Name, Type, StereotypeType, Direction, Multiplicity)
        End Function
    End Class

    Public Class RelationshipRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, yet reachable by TypedDataTable.NewRowFromBuilder, whose reflection call also
        ''' searches non-public constructors.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property Name() As String
            Get
                ' The type argument only names the class holding the shared GetValue. A DBNull
                ' Name throws StrongTypingException rather than returning Nothing.
                Return TypedDataTable(Of RelationshipRow).GetValue(Of String)(Me, "Name")
            End Get
        End Property

        Public ReadOnly Property Type() As Integer
            Get
                Return TypedDataTable(Of RelationshipRow).GetValue(Of Integer)(Me, "Type")
            End Get
        End Property

        Public ReadOnly Property StereotypeType() As Integer
            Get
                Return TypedDataTable(Of RelationshipRow).GetValue(Of Integer)(Me, "StereotypeType")
            End Get
        End Property

        Public ReadOnly Property Direction() As Integer
            Get
                Return TypedDataTable(Of RelationshipRow).GetValue(Of Integer)(Me, "Direction")
            End Get
        End Property

        Public ReadOnly Property Multiplicity() As Integer
            Get
                Return TypedDataTable(Of RelationshipRow).GetValue(Of Integer)(Me, "Multiplicity")
            End Get
        End Property
    End Class
#End Region

#Region "ObjectA / ObjectB"
    ''' <summary>
    ''' ObjectA and ObjectB have the same columns; only the row class differs.
    ''' </summary>
    Public Class ObjectDataTable(Of TRow As ObjectRow)
        Inherits TypedDataTable(Of TRow)

        Public Sub New()
            ' Derives the table name from the row class, so ObjectBRow gives ObjectB. Replace
            ' removes every occurrence of Row, not just the suffix.
            Me.New(GetType(TRow).Name.Replace("Row", ""))
        End Sub

        Friend Sub New(ByVal szTableName As String)
            MyBase.New(szTableName)
            AddColumn("ObjectName", GetType(String))
            AddColumn("ObjectOwner", GetType(String))
            AddColumn("ObjectType", GetType(Integer))
            AddColumn("ServerName", GetType(String))
            AddColumn("ServerType", GetType(Integer))
            AddColumn("DatabaseName", GetType(String))
            ' This hidden foreign key is not auto-numbered; SetParentRow in AddTypedRow copies the
            ' parent's Relationship_Id into it.
            AddColumn("Relationship_Id", GetType(Integer), True)
        End Sub

        ''' <summary>
        ''' The six values fill the first six columns in order. The relation comes from this table's
        ''' name, so both Add methods behave alike on either table, and a parentRelationshipRow of
        ''' Nothing leaves the row without a parent.
        ''' </summary>
        Public Function AddObjectARow(ByVal ObjectName As String, ByVal ObjectOwner As String, ByVal ObjectType As Integer, ByVal ServerName As String, ByVal ServerType As Integer, ByVal DatabaseName As String, ByVal parentRelationshipRow As RelationshipRow) As TRow
            Return AddTypedRow(parentRelationshipRow, "Relationship_" & Me.TableName, ObjectName, ObjectOwner, ObjectType, ServerName, ServerType, DatabaseName)
        End Function

        Public Function AddObjectBRow(ByVal ObjectName As String, ByVal ObjectOwner As String, ByVal ObjectType As Integer, ByVal ServerName As String, ByVal ServerType As Integer, ByVal DatabaseName As String, ByVal parentRelationshipRow As RelationshipRow) As TRow
            Return AddTypedRow(parentRelationshipRow, "Relationship_" & Me.TableName, ObjectName, ObjectOwner, ObjectType, ServerName, ServerType, DatabaseName)
        End Function
    End Class

    Public MustInherit Class ObjectRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property ObjectName() As String
            Get
                Return TypedDataTable(Of ObjectRow).GetValue(Of String)(Me, "ObjectName")
            End Get
        End Property

        Public ReadOnly Property ObjectOwner() As String
            Get
                Return TypedDataTable(Of ObjectRow).GetValue(Of String)(Me, "ObjectOwner")
            End Get
        End Property

        Public ReadOnly Property ObjectType() As Integer
            Get
                Return TypedDataTable(Of ObjectRow).GetValue(Of Integer)(Me, "ObjectType")
            End Get
        End Property

        Public ReadOnly Property ServerName() As String
            Get
                Return TypedDataTable(Of ObjectRow).GetValue(Of String)(Me, "ServerName")
            End Get
        End Property

        Public ReadOnly Property ServerType() As Integer
            Get
                Return TypedDataTable(Of ObjectRow).GetValue(Of Integer)(Me, "ServerType")
            End Get
        End Property

        Public ReadOnly Property DatabaseName() As String
            Get
                Return TypedDataTable(Of ObjectRow).GetValue(Of String)(Me, "DatabaseName")
            End Get
        End Property

        Public ReadOnly Property RelationshipRow() As RelationshipRow
            Get
                ' GetParentRow returns Nothing for a row added without a parent.
                Return CType(Me.GetParentRow("Relationship_" & Me.Table.TableName), RelationshipRow)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Separate row classes let each table create its own row type through GetRowType and
    ''' NewRowFromBuilder while sharing all columns and getters.
    ''' </summary>
    Public Class ObjectARow
        Inherits ObjectRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub
    End Class

    Public Class ObjectBRow
        Inherits ObjectRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub
    End Class
#End Region

End Class
