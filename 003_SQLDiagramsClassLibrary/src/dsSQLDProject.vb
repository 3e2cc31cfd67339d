' Builds the project's typed DataSet. The constructor creates the eight tables and adds them to
' the set, and only then links each parent to its child with AddNestedRelation, which needs both
' tables already in the set. Each table class declares its columns in its constructor and adds
' rows through its AddXxxRow method, which hands AddTypedRow the parent row and the name of the
' relation to that parent. The row classes read their columns through GetValue and reach children
' or parent by the same relation names. Those names are built as Parent_Child in
' AddNestedRelation, so the string literals in the table and row classes must change with any
' table name.
Option Strict On

''' <summary>
''' Typed DataSet of a project; its XML (WriteXml / ReadXml) is the .sdg project file. Tables nest
''' as SQLDProject > ProjectManifest > Version and SQLDProject > ProjectData > ServerGroup > Server >
''' SQL2k (login) and DatabaseDiagram (saved diagrams). The *_Id relation keys are hidden, so the
''' file holds only the nesting and the values.
''' </summary>
Public Class dsSQLDProject
    Inherits DataSet

    ''' <summary>
    ''' Each field holds the one instance of its table, created in New and handed out unchanged by
    ''' the matching read-only property.
    ''' </summary>
    Private m_tblSQLDProject As SQLDProjectDataTable
    Private m_tblProjectManifest As ProjectManifestDataTable
    Private m_tblVersion As VersionDataTable
    Private m_tblProjectData As ProjectDataDataTable
    Private m_tblServerGroup As ServerGroupDataTable
    Private m_tblServer As ServerDataTable
    Private m_tblSQL2k As SQL2kDataTable
    Private m_tblDatabaseDiagram As DatabaseDiagramDataTable

    Public Sub New()
        ' The name given to the base is the DataSetName, which WriteXml writes as the root element
        ' of the project file.
        MyBase.New("dsSQLDProject")
        m_tblSQLDProject = New SQLDProjectDataTable
        m_tblProjectManifest = New ProjectManifestDataTable
        m_tblVersion = New VersionDataTable
        m_tblProjectData = New ProjectDataDataTable
        m_tblServerGroup = New ServerGroupDataTable
        m_tblServer = New ServerDataTable
        m_tblSQL2k = New SQL2kDataTable
        m_tblDatabaseDiagram = New DatabaseDiagramDataTable
        ' The tables must be in Tables before any relation is added, since a relation can only
        ' join columns of tables in this DataSet.
        Me.Tables.AddRange(New DataTable() {m_tblSQLDProject, m_tblProjectManifest, m_tblVersion, m_tblProjectData, _
                                            m_tblServerGroup, m_tblServer, m_tblSQL2k, m_tblDatabaseDiagram})
        ' Each call looks up the key column named after the parent; for example, the ServerGroup
        ' and Server call joins ServerGroup.ServerGroup_Id to Server.ServerGroup_Id and names the
        ' relation ServerGroup_Server, the name that GetServerRows and AddServerRow use.
        AddNestedRelation(m_tblSQLDProject, m_tblProjectManifest)
        AddNestedRelation(m_tblProjectManifest, m_tblVersion)
        AddNestedRelation(m_tblSQLDProject, m_tblProjectData)
        AddNestedRelation(m_tblProjectData, m_tblServerGroup)
        AddNestedRelation(m_tblServerGroup, m_tblServer)
        AddNestedRelation(m_tblServer, m_tblSQL2k)
        ' Server is a parent twice, so a server's login rows and its diagram rows both nest inside
        ' its element.
        AddNestedRelation(m_tblServer, m_tblDatabaseDiagram)
    End Sub

    ''' <summary>
    ''' The relation is named Parent_Child and joins the parent's Parent_Id to the child's column
    ''' of the same name; deleting a parent deletes its children.
    ''' </summary>
    Private Sub AddNestedRelation(ByVal tblParent As DataTable, ByVal tblChild As DataTable)
        ' The key is looked up by name on both tables, so any table used as a parent needs a
        ' column called TableName_Id; Version, SQL2k and DatabaseDiagram have none because they
        ' are only ever children.
        Dim szKey As String = tblParent.TableName & "_Id"
        ' Nested = True makes WriteXml write each child row inside its parent's element and lets
        ' ReadXml rebuild the links from that nesting.
        Me.Relations.Add(tblParent.TableName & "_" & tblChild.TableName, tblParent.Columns(szKey), tblChild.Columns(szKey)).Nested = True
    End Sub

    Public ReadOnly Property SQLDProject() As SQLDProjectDataTable
        Get
            Return m_tblSQLDProject
        End Get
    End Property

    Public ReadOnly Property ProjectManifest() As ProjectManifestDataTable
        Get
            Return m_tblProjectManifest
        End Get
    End Property

    Public ReadOnly Property Version() As VersionDataTable
        Get
            Return m_tblVersion
        End Get
    End Property

    Public ReadOnly Property ProjectData() As ProjectDataDataTable
        Get
            Return m_tblProjectData
        End Get
    End Property

    Public ReadOnly Property ServerGroup() As ServerGroupDataTable
        Get
            Return m_tblServerGroup
        End Get
    End Property

    Public ReadOnly Property Server() As ServerDataTable
        Get
            Return m_tblServer
        End Get
    End Property

    Public ReadOnly Property SQL2k() As SQL2kDataTable
        Get
            Return m_tblSQL2k
        End Get
    End Property

    Public ReadOnly Property DatabaseDiagram() As DatabaseDiagramDataTable
        Get
            Return m_tblDatabaseDiagram
        End Get
    End Property

#Region "Tables"
    Public Class SQLDProjectDataTable
        Inherits TypedDataTable(Of DataRow)

        Public Sub New()
            MyBase.New("SQLDProject")
            ' The root table has only its key, so a project row carries no values of its own; it
            ' exists so ProjectManifest and ProjectData have a parent.
            AddKeyColumn("SQLDProject_Id")
        End Sub

        Public Function AddSQLDProjectRow() As DataRow
            ' Nothing for both the parent and the relation name marks the root row, which has no
            ' parent to link to.
            Return AddTypedRow(Nothing, Nothing)
        End Function
    End Class

    Public Class ProjectManifestDataTable
        Inherits TypedDataTable(Of DataRow)

        Public Sub New()
            MyBase.New("ProjectManifest")
            AddKeyColumn("ProjectManifest_Id")
            ' The link column to the parent has the same name as the parent's key column, as
            ' AddNestedRelation requires; the third argument is given only for these link columns.
            AddColumn("SQLDProject_Id", GetType(Integer), True)
        End Sub

        Public Function AddProjectManifestRow(ByVal parentSQLDProjectRow As DataRow) As DataRow
            Return AddTypedRow(parentSQLDProjectRow, "SQLDProject_ProjectManifest")
        End Function
    End Class

    Public Class VersionDataTable
        Inherits TypedDataTable(Of DataRow)

        Public Sub New()
            MyBase.New("Version")
            AddColumn("Major", GetType(Integer))
            AddColumn("Minor", GetType(Integer))
            AddColumn("Build", GetType(Integer))
            AddColumn("Revision", GetType(Integer))
            ' Version has no key column of its own: it is a leaf, and no relation uses it as a
            ' parent.
            AddColumn("ProjectManifest_Id", GetType(Integer), True)
        End Sub

        Public Function AddVersionRow(ByVal Major As Integer, ByVal Minor As Integer, ByVal Build As Integer, ByVal Revision As Integer, ByVal parentProjectManifestRow As DataRow) As DataRow
            ' Values go in the order the columns are declared in New (Major, Minor, Build,
            ' Revision); keep the two in step when a column is added.
            Return AddTypedRow(parentProjectManifestRow, "ProjectManifest_Version", Major, Minor, Build, Revision)
        End Function
    End Class

    Public Class ProjectDataDataTable
        Inherits TypedDataTable(Of DataRow)

        Public Sub New()
            MyBase.New("ProjectData")
            AddKeyColumn("ProjectData_Id")
            AddColumn("SQLDProject_Id", GetType(Integer), True)
        End Sub

        Public Function AddProjectDataRow(ByVal parentSQLDProjectRow As DataRow) As DataRow
            Return AddTypedRow(parentSQLDProjectRow, "SQLDProject_ProjectData")
        End Function
    End Class

    Public Class ServerGroupDataTable
        Inherits TypedDataTable(Of ServerGroupRow)

        Public Sub New()
            MyBase.New("ServerGroup")
            AddColumn("Name", GetType(String))
            ' Callers pass only Name; the key and link column values are left to AddTypedRow.
            AddKeyColumn("ServerGroup_Id")
            AddColumn("ProjectData_Id", GetType(Integer), True)
        End Sub

        Public Function AddServerGroupRow(ByVal Name As String, ByVal parentProjectDataRow As DataRow) As ServerGroupRow
            ' The parent is typed as plain DataRow here because ProjectDataDataTable produces
            ' plain DataRow rows.
            Return AddTypedRow(parentProjectDataRow, "ProjectData_ServerGroup", Name)
        End Function
    End Class

    Public Class ServerDataTable
        Inherits TypedDataTable(Of ServerRow)

        Public Sub New()
            MyBase.New("Server")
            AddColumn("DisplayName", GetType(String))
            AddColumn("Type", GetType(Integer))
            AddKeyColumn("Server_Id")
            AddColumn("ServerGroup_Id", GetType(Integer), True)
        End Sub

        Public Function AddServerRow(ByVal DisplayName As String, ByVal Type As Integer, ByVal parentServerGroupRow As ServerGroupRow) As ServerRow
            Return AddTypedRow(parentServerGroupRow, "ServerGroup_Server", DisplayName, Type)
        End Function
    End Class

    Public Class SQL2kDataTable
        Inherits TypedDataTable(Of SQL2kRow)

        Public Sub New()
            MyBase.New("SQL2k")
            AddColumn("ServerName", GetType(String))
            AddColumn("UserName", GetType(String))
            AddColumn("Password", GetType(String))
            ' SQL2k is a leaf: it links to Server through Server_Id but has no key of its own.
            AddColumn("Server_Id", GetType(Integer), True)
        End Sub

        Public Function AddSQL2kRow(ByVal ServerName As String, ByVal UserName As String, ByVal Password As String, ByVal parentServerRow As ServerRow) As SQL2kRow
            Return AddTypedRow(parentServerRow, "Server_SQL2k", ServerName, UserName, Password)
        End Function
    End Class

    Public Class DatabaseDiagramDataTable
        Inherits TypedDataTable(Of DatabaseDiagramRow)

        Public Sub New()
            MyBase.New("DatabaseDiagram")
            AddColumn("Name", GetType(String))
            AddColumn("SerializedXML", GetType(String))
            AddColumn("Database", GetType(String))
            AddColumn("Type", GetType(Integer))
            ' Diagrams hang off Server directly, beside its SQL2k login rows, so each server keeps
            ' its own saved diagrams.
            AddColumn("Server_Id", GetType(Integer), True)
        End Sub

        Public Function AddDatabaseDiagramRow(ByVal Name As String, ByVal SerializedXML As String, ByVal Database As String, ByVal Type As Integer, ByVal parentServerRow As ServerRow) As DatabaseDiagramRow
            Return AddTypedRow(parentServerRow, "Server_DatabaseDiagram", Name, SerializedXML, Database, Type)
        End Function
    End Class
#End Region

#Region "Rows"
    Public Class ServerGroupRow
        Inherits DataRow

        ''' <summary>
        ''' Rows are created by the DataTable through a DataRowBuilder; Friend keeps other
        ''' assemblies from building one directly.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Name() As String
            Get
                Return TypedDataTable(Of ServerGroupRow).GetValue(Of String)(Me, "Name")
            End Get
            Set(ByVal Value As String)
                Me("Name") = Value
            End Set
        End Property

        Public Function GetServerRows() As ServerRow()
            ' Children come from the ServerGroup_Server relation made in New; a group with no
            ' servers gives an empty array.
            Return CType(Me.GetChildRows("ServerGroup_Server"), ServerRow())
        End Function
    End Class

    Public Class ServerRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property DisplayName() As String
            Get
                Return TypedDataTable(Of ServerRow).GetValue(Of String)(Me, "DisplayName")
            End Get
        End Property

        Public ReadOnly Property Type() As Integer
            Get
                Return TypedDataTable(Of ServerRow).GetValue(Of Integer)(Me, "Type")
            End Get
        End Property

        Public Function GetSQL2kRows() As SQL2kRow()
            Return CType(Me.GetChildRows("Server_SQL2k"), SQL2kRow())
        End Function

        Public Function GetDatabaseDiagramRows() As DatabaseDiagramRow()
            Return CType(Me.GetChildRows("Server_DatabaseDiagram"), DatabaseDiagramRow())
        End Function
    End Class

    Public Class SQL2kRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property ServerName() As String
            Get
                Return TypedDataTable(Of SQL2kRow).GetValue(Of String)(Me, "ServerName")
            End Get
        End Property

        Public Property UserName() As String
            Get
                Return TypedDataTable(Of SQL2kRow).GetValue(Of String)(Me, "UserName")
            End Get
            Set(ByVal Value As String)
                Me("UserName") = Value
            End Set
        End Property

        Public Property Password() As String
            Get
                Return TypedDataTable(Of SQL2kRow).GetValue(Of String)(Me, "Password")
            End Get
            Set(ByVal Value As String)
                Me("Password") = Value
            End Set
        End Property

        ''' <summary>
        ''' Checks the column for DBNull directly instead of reading it through GetValue, so callers
        ''' can tell an unset password from a stored one.
        ''' </summary>
        Public Function IsPasswordNull() As Boolean
            Return Me.IsNull("Password")
        End Function
    End Class

    Public Class DatabaseDiagramRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return TypedDataTable(Of DatabaseDiagramRow).GetValue(Of String)(Me, "Name")
            End Get
        End Property

        Public ReadOnly Property SerializedXML() As String
            Get
                Return TypedDataTable(Of DatabaseDiagramRow).GetValue(Of String)(Me, "SerializedXML")
            End Get
        End Property

        Public ReadOnly Property Database() As String
            Get
                Return TypedDataTable(Of DatabaseDiagramRow).GetValue(Of String)(Me, "Database")
            End Get
        End Property

        Public ReadOnly Property Type() As Integer
            Get
                Return TypedDataTable(Of DatabaseDiagramRow).GetValue(Of Integer)(Me, "Type")
            End Get
        End Property

        Public ReadOnly Property ServerRow() As ServerRow
            Get
                ' GetParentRow returns Nothing for a diagram row that is not linked to a server.
                Return CType(Me.GetParentRow("Server_DatabaseDiagram"), ServerRow)
            End Get
        End Property
    End Class
#End Region

End Class
