' Stands in for the SQLDMO COM library (SQL-DMO of SQL Server 2000): the classes, members and enum values
' that the class library uses, shaped like the COM ones (1-based rows, columns and lists; errors thrown as
' COMException). The answers come from the stand-in server in Catalogue.vb.
Imports System.Runtime.InteropServices

Namespace SQLDMO

#Region " Enums "
    Public Enum SQLDMO_OBJECT_TYPE
        SQLDMOObj_UserDefinedFunction = 1
        SQLDMOObj_SystemTable = 2
        SQLDMOObj_View = 4
        SQLDMOObj_UserTable = 8
        SQLDMOObj_StoredProcedure = 16
        SQLDMOObj_Default = 64
        SQLDMOObj_Rule = 128
        SQLDMOObj_Trigger = 256
        SQLDMOObj_UserDefinedDatatype = 4096
    End Enum

    Public Enum SQLDMO_DEPENDENCY_TYPE
        SQLDMODep_Parents = 0
        SQLDMODep_Children = 262144
        SQLDMODep_FirstLevelOnly = 1048576
    End Enum

    Public Enum SQLDMO_SCRIPT_TYPE
        SQLDMOScript_None = 0
        SQLDMOScript_Drops = 1
        SQLDMOScript_Default = 4
        SQLDMOScript_Indexes = 73736
        SQLDMOScript_DRI_ForeignKeys = 134217728
        SQLDMOScript_DRI_AllConstraints = 520093696
    End Enum

    Public Enum SQLDMO_KEY_TYPE
        SQLDMOKey_Primary = 1
        SQLDMOKey_Unique = 2
        SQLDMOKey_Foreign = 3
    End Enum
#End Region

#Region " Application and server "
    Public Class Application
        ''' <summary>The server folders under the stand-in's root folder.</summary>
        Public Function ListAvailableSQLServers() As NameList
            Return New NameList(ServerNames())
        End Function
    End Class

    Public Class NameList
        Implements IEnumerable(Of String)
        Private ReadOnly m_colNames As List(Of String)
        Friend Sub New(ByVal colNames As List(Of String))
            m_colNames = colNames
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of String) Implements IEnumerable(Of String).GetEnumerator
            Return m_colNames.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class SQLServer2
        Private m_szFolder As String
        Private m_objDatabases As Databases

        Public Property AutoReConnect As Boolean
        Public Property AnsiNulls As Boolean
        Public Property QuotedIdentifier As Boolean
        Public Property LoginSecure As Boolean

        ''' <summary>Fails (COMException) for an unknown server or a wrong SQL login or password; with
        ''' LoginSecure any login is accepted. Connecting again to the same server keeps the databases.</summary>
        Public Sub Connect(Optional ByVal ServerName As String = "", Optional ByVal Login As String = "", Optional ByVal Password As String = "")
            Dim szFolder As String = CatServers.Connect(ServerName, LoginSecure, Login, Password)
            If Not Same(szFolder, m_szFolder) Then m_objDatabases = Nothing
            m_szFolder = szFolder
        End Sub

        Public Sub DisConnect()
            m_szFolder = Nothing
            m_objDatabases = Nothing
        End Sub

        Public ReadOnly Property Databases As Databases
            Get
                If m_szFolder Is Nothing Then Throw NotConnected()
                If m_objDatabases Is Nothing Then
                    Dim szFolder As String = m_szFolder
                    m_objDatabases = New Databases(Function() LoadDatabases(szFolder).Select(Function(d) New Database2(d, Path.Combine(szFolder, d.Name & ".sql"))).ToList())
                End If
                Return m_objDatabases
            End Get
        End Property

        Public ReadOnly Property VersionMajor As Integer
            Get
                If m_szFolder Is Nothing Then Throw NotConnected()
                ' VersionMajor is always 8 in this stub, whatever the folder, while SQL-DMO
                ' reports the major version of the server it is actually connected to.
                Return 8
            End Get
        End Property

        Private Shared Function NotConnected() As COMException
            Return New COMException("[SQL-DMO]This property or method requires a connection to SQL Server.", -2147199467)
        End Function
    End Class

    Public Class SQLServer2Class
        Inherits SQLServer2
    End Class
#End Region

#Region " Collections "
    Public MustInherit Class DMOObject
        Friend m_szName As String = ""
        Friend m_szOwner As String = ""
        Public ReadOnly Property Name As String
            Get
                Return m_szName
            End Get
        End Property
    End Class

    Public MustInherit Class DMOOwnedObject
        Inherits DMOObject
        Public ReadOnly Property Owner As String
            Get
                Return m_szOwner
            End Get
        End Property
    End Class

    ''' <summary>A COM collection: For Each, Item by name (and owner; "[owner].[name]" also works), Refresh.</summary>
    Public MustInherit Class DMOCollection(Of T As DMOObject)
        Implements IEnumerable(Of T)
        Private ReadOnly m_fnLoad As Func(Of List(Of T))
        Private ReadOnly m_actReload As Action
        Private m_colItems As List(Of T)

        Friend Sub New(ByVal fnLoad As Func(Of List(Of T)), Optional ByVal actReload As Action = Nothing)
            m_fnLoad = fnLoad
            m_actReload = actReload
        End Sub

        Private ReadOnly Property Items As List(Of T)
            Get
                If m_colItems Is Nothing Then m_colItems = m_fnLoad()
                Return m_colItems
            End Get
        End Property

        ''' <summary>Re-reads the catalogue (the database script) and the collection.</summary>
        Public Sub Refresh()
            If m_actReload IsNot Nothing Then m_actReload()
            m_colItems = Nothing
        End Sub

        Public Function Item(ByVal Index As String, Optional ByVal Owner As String = "") As T
            Dim parts As List(Of String) = If(Index.StartsWith("["), CatDatabase.NameParts(Index), New List(Of String) From {Index})
            Dim szOwner As String = If(Owner <> "", Owner, If(parts.Count > 1, parts(parts.Count - 2), ""))
            Dim found As T = Items.FirstOrDefault(Function(x) Same(x.m_szName, parts.Last()) AndAlso (szOwner = "" OrElse Same(x.m_szOwner, szOwner)))
            If found Is Nothing Then Throw New COMException("[SQL-DMO]The name '" & Index & "' was not found in the " & Me.GetType().Name & " collection. If the name is a qualified name, use [] to separate various parts of the name, and try again.", -2147199728)
            Return found
        End Function

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Databases
        Inherits DMOCollection(Of Database2)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of Database2)))
            MyBase.New(fnLoad)
        End Sub
    End Class

    Public Class Tables
        Inherits DMOCollection(Of Table2)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of Table2)), ByVal actReload As Action)
            MyBase.New(fnLoad, actReload)
        End Sub
    End Class

    Public Class Views
        Inherits DMOCollection(Of View2)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of View2)), ByVal actReload As Action)
            MyBase.New(fnLoad, actReload)
        End Sub
    End Class

    Public Class StoredProcedures
        Inherits DMOCollection(Of StoredProcedure2)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of StoredProcedure2)), ByVal actReload As Action)
            MyBase.New(fnLoad, actReload)
        End Sub
    End Class

    Public Class UserDefinedFunctions
        Inherits DMOCollection(Of UserDefinedFunction)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of UserDefinedFunction)), ByVal actReload As Action)
            MyBase.New(fnLoad, actReload)
        End Sub
    End Class

    Public Class UserDefinedDatatypes
        Inherits DMOCollection(Of UserDefinedDatatype2)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of UserDefinedDatatype2)), ByVal actReload As Action)
            MyBase.New(fnLoad, actReload)
        End Sub
    End Class

    Public Class Rules
        Inherits DMOCollection(Of Rule2)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of Rule2)), ByVal actReload As Action)
            MyBase.New(fnLoad, actReload)
        End Sub
    End Class

    Public Class Defaults
        Inherits DMOCollection(Of Default2)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of Default2)), ByVal actReload As Action)
            MyBase.New(fnLoad, actReload)
        End Sub
    End Class

    Public Class Triggers
        Inherits DMOCollection(Of Trigger2)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of Trigger2)))
            MyBase.New(fnLoad)
        End Sub
    End Class

    Public Class Keys
        Inherits DMOCollection(Of Key)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of Key)))
            MyBase.New(fnLoad)
        End Sub
    End Class

    Public Class Columns
        Inherits DMOCollection(Of Column2)
        Friend Sub New(ByVal fnLoad As Func(Of List(Of Column2)))
            MyBase.New(fnLoad)
        End Sub
    End Class

    ''' <summary>A 1-based list of names (key columns, referenced columns).</summary>
    Public Class Names
        Private ReadOnly m_colNames As List(Of String)
        Friend Sub New(ByVal colNames As List(Of String))
            m_colNames = colNames
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_colNames.Count
            End Get
        End Property
        Public Function Item(ByVal Index As Integer) As String
            Return m_colNames(Index - 1)
        End Function
    End Class

    Public Class SQLObjectList
        Implements IEnumerable
        Private ReadOnly m_colItems As IEnumerable
        Friend Sub New(ByVal colItems As IEnumerable)
            m_colItems = colItems
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_colItems.GetEnumerator()
        End Function
    End Class

    ''' <summary>A result set; rows and columns are 1-based.</summary>
    Public Class QueryResults
        Private ReadOnly m_colRows As List(Of Object())
        Friend Sub New(ByVal colRows As List(Of Object()))
            m_colRows = colRows
        End Sub
        Public ReadOnly Property Rows As Integer
            Get
                Return m_colRows.Count
            End Get
        End Property
        Private Function Cell(ByVal Row As Integer, ByVal Column As Integer) As Object
            If Row < 1 OrElse Row > m_colRows.Count OrElse Column < 1 OrElse Column > m_colRows(Row - 1).Length Then Throw New COMException("[SQL-DMO]Row or column out of range.", -2147199742)
            Return m_colRows(Row - 1)(Column - 1)
        End Function
        Public Function GetColumnString(ByVal Row As Integer, ByVal Column As Integer) As String
            Return Convert.ToString(Cell(Row, Column), CultureInfo.InvariantCulture)
        End Function
        Public Function GetColumnBool(ByVal Row As Integer, ByVal Column As Integer) As Boolean
            Dim v As Object = Cell(Row, Column)
            Return v IsNot Nothing AndAlso Convert.ToInt64(v, CultureInfo.InvariantCulture) <> 0
        End Function
        Public Function GetColumnBigInt(ByVal Row As Integer, ByVal Column As Integer) As Long
            Dim v As Object = Cell(Row, Column)
            Return If(v Is Nothing, 0L, Convert.ToInt64(v, CultureInfo.InvariantCulture))
        End Function
    End Class

    Public Class QueryResults2
        Inherits QueryResults
        Friend Sub New(ByVal colRows As List(Of Object()))
            MyBase.New(colRows)
        End Sub
    End Class
#End Region

#Region " Database "
    Public Class Database2
        Inherits DMOOwnedObject
        Private ReadOnly m_szFile As String
        Private m_objCat As CatDatabase
        Private m_objTables As Tables
        Private m_objViews As Views
        Private m_objProcedures As StoredProcedures
        Private m_objFunctions As UserDefinedFunctions
        Private m_objDatatypes As UserDefinedDatatypes
        Private m_objRules As Rules
        Private m_objDefaults As Defaults

        Friend Sub New(ByVal objCat As CatDatabase, ByVal szFile As String)
            m_objCat = objCat
            m_szFile = szFile
            m_szName = objCat.Name
            ' Databases made by a script belong to the system administrator login.
            m_szOwner = "sa"
        End Sub

        Private Sub Reload()
            m_objCat = CatDatabase.Load(m_szFile)
        End Sub

        Private Function Load(Of T)(ByVal kind As Integer, ByVal fnNew As Func(Of CatDatabase, CatObject, T)) As List(Of T)
            Dim cat As CatDatabase = m_objCat
            Return cat.OfKind(kind).Select(Function(o) fnNew(cat, o)).ToList()
        End Function

        Public ReadOnly Property Tables As Tables
            Get
                If m_objTables Is Nothing Then m_objTables = New Tables(Function() Load(8, Function(c, o) New Table2(c, o)), AddressOf Reload)
                Return m_objTables
            End Get
        End Property
        Public ReadOnly Property Views As Views
            Get
                If m_objViews Is Nothing Then m_objViews = New Views(Function() Load(4, Function(c, o) New View2(c, o)), AddressOf Reload)
                Return m_objViews
            End Get
        End Property
        Public ReadOnly Property StoredProcedures As StoredProcedures
            Get
                If m_objProcedures Is Nothing Then m_objProcedures = New StoredProcedures(Function() Load(16, Function(c, o) New StoredProcedure2(c, o)), AddressOf Reload)
                Return m_objProcedures
            End Get
        End Property
        Public ReadOnly Property UserDefinedFunctions As UserDefinedFunctions
            Get
                If m_objFunctions Is Nothing Then m_objFunctions = New UserDefinedFunctions(Function() Load(1, Function(c, o) New UserDefinedFunction(c, o)), AddressOf Reload)
                Return m_objFunctions
            End Get
        End Property
        Public ReadOnly Property UserDefinedDatatypes As UserDefinedDatatypes
            Get
                If m_objDatatypes Is Nothing Then m_objDatatypes = New UserDefinedDatatypes(Function() Load(4096, Function(c, o) New UserDefinedDatatype2(c, o)), AddressOf Reload)
                Return m_objDatatypes
            End Get
        End Property
        Public ReadOnly Property Rules As Rules
            Get
                If m_objRules Is Nothing Then m_objRules = New Rules(Function() Load(128, Function(c, o) New Rule2(c, o)), AddressOf Reload)
                Return m_objRules
            End Get
        End Property
        Public ReadOnly Property Defaults As Defaults
            Get
                If m_objDefaults Is Nothing Then m_objDefaults = New Defaults(Function() Load(64, Function(c, o) New Default2(c, o)), AddressOf Reload)
                Return m_objDefaults
            End Get
        End Property

        ''' <summary>Answers DBManager's fixed queries from the catalogue; any other text fails.</summary>
        Public Function ExecuteWithResults(ByVal Command As String) As QueryResults2
            Return New QueryResults2(m_objCat.Execute(Command))
        End Function
    End Class
#End Region

#Region " Database objects "
    Public MustInherit Class DBObject
        Inherits DMOOwnedObject
        Friend ReadOnly Cat As CatDatabase
        Friend ReadOnly Obj As CatObject

        Friend Sub New(ByVal objCat As CatDatabase, ByVal objObj As CatObject)
            Cat = objCat
            Obj = objObj
            m_szName = objObj.Name
            m_szOwner = objObj.Owner
        End Sub

        ''' <summary>The object's CREATE statement (empty when created WITH ENCRYPTION); with
        ''' SQLDMOScript_Drops a drop of the object goes first.</summary>
        Public Overridable Function Script(Optional ByVal ScriptType As SQLDMO_SCRIPT_TYPE = SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default) As String
            Return DropText(ScriptType) & TextOf() & vbCrLf & "GO" & vbCrLf
        End Function

        Friend Function DropText(ByVal ScriptType As SQLDMO_SCRIPT_TYPE) As String
            If (ScriptType And SQLDMO_SCRIPT_TYPE.SQLDMOScript_Drops) = 0 Then Return ""
            Dim szKind As String = If(Obj.Kind = 8, "TABLE", If(Obj.Kind = 4, "VIEW", If(Obj.Kind = 16, "PROCEDURE", If(Obj.Kind = 1, "FUNCTION", If(Obj.Kind = 256, "TRIGGER", If(Obj.Kind = 128, "RULE", "DEFAULT"))))))
            Return "if exists (select * from dbo.sysobjects where id = object_id(N'" & Obj.Bracketed & "'))" & vbCrLf & "drop " & LCase(szKind) & " " & Obj.Bracketed & vbCrLf & "GO" & vbCrLf & vbCrLf
        End Function

        Friend Function TextOf() As String
            Return If(Obj.Encrypted, "", Obj.Text)
        End Function

        ''' <summary>First-level dependencies: 1 object type, 2 name, 3 owner, 4 sequence.</summary>
        Friend Function Dependencies(ByVal DependencyType As SQLDMO_DEPENDENCY_TYPE) As QueryResults
            Dim objs As List(Of CatObject) = If((DependencyType And SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children) <> 0, Cat.Children(Obj), Cat.Parents(Obj))
            Return New QueryResults2(objs.Select(Function(o) New Object() {o.Kind, o.Name, o.Owner, 1}).ToList())
        End Function

        ''' <summary>Parameters: 1 name, 2 type, 3 length, 4 colid, 5 output flag.</summary>
        Friend Function Parameters() As QueryResults
            Return New QueryResults2(Obj.Params.Select(Function(p, i) New Object() {p.Name, p.Datatype, p.Length, i + 1, If(p.Output, 1, 0)}).ToList())
        End Function
    End Class

    Public Class Table2
        Inherits DBObject
        Friend Sub New(ByVal objCat As CatDatabase, ByVal objObj As CatObject)
            MyBase.New(objCat, objObj)
        End Sub

        Public ReadOnly Property SystemObject As Boolean
            Get
                ' SystemObject is always False in this stub and on every object type below, while
                ' SQL-DMO returns True for system objects, so no object listed here is ever
                ' treated as a system object.
                Return False
            End Get
        End Property

        Public Function EnumDependencies(Optional ByVal DependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults
            Return Dependencies(DependencyType)
        End Function

        Public ReadOnly Property Keys As Keys
            Get
                Return New Keys(Function() Obj.Keys.Where(Function(k) k.Kind >= 1).Select(Function(k) New Key(k)).ToList())
            End Get
        End Property

        Public ReadOnly Property Columns As Columns
            Get
                Return New Columns(Function() Obj.Columns.Select(Function(c) New Column2(Obj, c)).ToList())
            End Get
        End Property

        Public ReadOnly Property Triggers As Triggers
            Get
                Return TriggersOf(Cat, Obj)
            End Get
        End Property

        Friend Shared Function TriggersOf(ByVal objCat As CatDatabase, ByVal objObj As CatObject) As Triggers
            Return New Triggers(Function() objCat.OfKind(256).Where(Function(t) t.Parent Is objObj).Select(Function(t) New Trigger2(objCat, t)).ToList())
        End Function

        ''' <summary>Foreign keys of other tables that reference this one: 1 "[owner].[table]" of the
        ''' referencing table, 2 its key name, 3 the name of the key referenced here.</summary>
        Public Function EnumReferencingKeys() As QueryResults
            Dim rows As New List(Of Object())
            For Each t As CatObject In Cat.OfKind(8)
                For Each k As CatKey In t.Keys.Where(Function(x) x.Kind = 3 AndAlso x.RefTable Is Obj)
                    Dim target As CatKey = Obj.Keys.FirstOrDefault(Function(x) (x.Kind = 1 OrElse x.Kind = 2) AndAlso x.Columns.SequenceEqual(k.RefColumns, StringComparer.OrdinalIgnoreCase))
                    rows.Add({t.Bracketed, k.Name, If(target Is Nothing, Nothing, target.Name)})
                Next
            Next
            Return New QueryResults2(rows)
        End Function

        ''' <summary>The tables this table's foreign keys reference, as "[owner].[table]".</summary>
        Public Function EnumReferencedTables(Optional ByVal IncludeAllDependents As Boolean = False) As QueryResults
            Return New QueryResults2(Cat.Parents(Obj).Select(Function(t) New Object() {t.Bracketed}).ToList())
        End Function

        ''' <summary>CREATE TABLE built from the catalogue; constraints follow when the DRI flags ask for them.</summary>
        Public Overrides Function Script(Optional ByVal ScriptType As SQLDMO_SCRIPT_TYPE = SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default) As String
            Dim sb As New System.Text.StringBuilder(DropText(ScriptType))
            sb.Append("CREATE TABLE " & Obj.Bracketed & " (" & vbCrLf)
            sb.Append(String.Join(" ," & vbCrLf, Obj.Columns.Select(Function(c) vbTab & "[" & c.Name & "] " & TypeText(c) & If(c.Identity Is Nothing, "", " IDENTITY " & c.Identity) & If(c.Nullable, " NULL", " NOT NULL"))))
            sb.Append(vbCrLf & ") ON [PRIMARY]" & vbCrLf & "GO" & vbCrLf)
            ' DRI bits: 0x10000000 primary key, 0x04000000 unique, 0x08000000 foreign key, 0x02000000 default, 0x01000000 check.
            For Each k As CatKey In Obj.Keys
                Dim bit As Integer = If(k.Kind = 1, &H10000000, If(k.Kind = 2, &H4000000, If(k.Kind = 3, &H8000000, If(k.Kind = 0, &H2000000, &H1000000))))
                If (ScriptType And bit) = 0 Then Continue For
                Dim cols As String = "(" & String.Join(", ", k.Columns.Select(Function(c) "[" & c & "]")) & ")"
                sb.Append(vbCrLf & "ALTER TABLE " & Obj.Bracketed & " ADD CONSTRAINT [" & k.Name & "] ")
                Select Case k.Kind
                    Case 1, 2 : sb.Append(If(k.Kind = 1, "PRIMARY KEY ", "UNIQUE ") & If(k.Clustered, "CLUSTERED ", "NONCLUSTERED ") & cols)
                    Case 3 : sb.Append("FOREIGN KEY " & cols & " REFERENCES " & If(k.RefTable Is Nothing, k.RefName, k.RefTable.Bracketed) & " (" & String.Join(", ", k.RefColumns.Select(Function(c) "[" & c & "]")) & ")" & If(k.DeleteCascade, " ON DELETE CASCADE", "") & If(k.UpdateCascade, " ON UPDATE CASCADE", "") & If(k.NotForReplication, " NOT FOR REPLICATION", ""))
                    Case 0 : sb.Append("DEFAULT " & k.Expression & " FOR [" & k.Columns.FirstOrDefault() & "]")
                    Case Else : sb.Append("CHECK " & k.Expression)
                End Select
                sb.Append(vbCrLf & "GO" & vbCrLf)
            Next
            Return sb.ToString()
        End Function

        Friend Shared Function TypeText(ByVal c As CatColumn) As String
            If c.Uddt IsNot Nothing Then Return "[" & c.Datatype & "]"
            Select Case c.Datatype
                Case "char", "varchar", "binary", "varbinary", "nchar", "nvarchar" : Return "[" & c.Datatype & "] (" & c.Length & ")"
                Case "decimal", "numeric" : Return "[" & c.Datatype & "](" & c.Precision & ", " & c.Scale & ")"
                Case Else : Return "[" & c.Datatype & "]"
            End Select
        End Function
    End Class

    Public Class View2
        Inherits DBObject
        Friend Sub New(ByVal objCat As CatDatabase, ByVal objObj As CatObject)
            MyBase.New(objCat, objObj)
        End Sub
        Public ReadOnly Property SystemObject As Boolean
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property Text As String
            Get
                Return TextOf()
            End Get
        End Property
        Public Function EnumDependencies(Optional ByVal DependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults
            Return Dependencies(DependencyType)
        End Function
        ''' <summary>The view's columns (Column: Name, Datatype, Length) from the columns its select list names.</summary>
        Public Function ListColumns() As SQLObjectList
            Return New SQLObjectList(Cat.ViewColumns(Obj).Select(Function(c) New Column(c)).ToList())
        End Function
        Public ReadOnly Property Triggers As Triggers
            Get
                Return Table2.TriggersOf(Cat, Obj)
            End Get
        End Property
    End Class

    Public Class StoredProcedure2
        Inherits DBObject
        Friend Sub New(ByVal objCat As CatDatabase, ByVal objObj As CatObject)
            MyBase.New(objCat, objObj)
        End Sub
        Public ReadOnly Property SystemObject As Boolean
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property Text As String
            Get
                Return TextOf()
            End Get
        End Property
        Public ReadOnly Property Encrypted As Boolean
            Get
                Return Obj.Encrypted
            End Get
        End Property
        Public Function EnumDependencies(Optional ByVal DependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults
            Return Dependencies(DependencyType)
        End Function
        Public Function EnumParameters() As QueryResults
            Return Parameters()
        End Function
    End Class

    Public Class UserDefinedFunction
        Inherits DBObject
        ''' <summary>A new, unsaved function (the library creates one to check the client components).</summary>
        Public Sub New()
            MyBase.New(Nothing, New CatObject With {.Kind = 1, .Name = ""})
        End Sub
        Friend Sub New(ByVal objCat As CatDatabase, ByVal objObj As CatObject)
            MyBase.New(objCat, objObj)
        End Sub
        Public ReadOnly Property SystemObject As Boolean
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property Text As String
            Get
                Return TextOf()
            End Get
        End Property
        Public Function EnumDependencies(Optional ByVal DependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults
            Return Dependencies(DependencyType)
        End Function
        Public Function EnumParameters() As QueryResults
            Return Parameters()
        End Function
    End Class

    Public Class Trigger2
        Inherits DBObject
        Friend Sub New(ByVal objCat As CatDatabase, ByVal objObj As CatObject)
            MyBase.New(objCat, objObj)
        End Sub
        Public ReadOnly Property Text As String
            Get
                Return TextOf()
            End Get
        End Property
        Public Function EnumDependencies(Optional ByVal DependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults
            Return Dependencies(DependencyType)
        End Function
    End Class

    Public Class UserDefinedDatatype2
        Inherits DBObject
        Friend Sub New(ByVal objCat As CatDatabase, ByVal objObj As CatObject)
            MyBase.New(objCat, objObj)
        End Sub
        ''' <summary>EXEC sp_addtype built from the catalogue.</summary>
        Public Overrides Function Script(Optional ByVal ScriptType As SQLDMO_SCRIPT_TYPE = SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default) As String
            Dim szDrop As String = If((ScriptType And SQLDMO_SCRIPT_TYPE.SQLDMOScript_Drops) = 0, "", "EXEC sp_droptype N'" & Obj.Name & "'" & vbCrLf & "GO" & vbCrLf & vbCrLf)
            Dim szType As String = Table2.TypeText(Obj.BaseType).Replace("[", "").Replace("]", "")
            Return szDrop & "EXEC sp_addtype N'" & Obj.Name & "', N'" & szType & "', N'" & If(Obj.BaseType.Nullable, "null", "not null") & "'" & vbCrLf & "GO" & vbCrLf
        End Function
    End Class

    Public Class Rule2
        Inherits DBObject
        Friend Sub New(ByVal objCat As CatDatabase, ByVal objObj As CatObject)
            MyBase.New(objCat, objObj)
        End Sub
        Public ReadOnly Property Text As String
            Get
                Return TextOf()
            End Get
        End Property
    End Class

    Public Class Default2
        Inherits DBObject
        Friend Sub New(ByVal objCat As CatDatabase, ByVal objObj As CatObject)
            MyBase.New(objCat, objObj)
        End Sub
        Public ReadOnly Property Text As String
            Get
                Return TextOf()
            End Get
        End Property
    End Class

    Public Class Key
        Inherits DMOObject
        Private ReadOnly m_objKey As CatKey
        Friend Sub New(ByVal objKey As CatKey)
            m_objKey = objKey
            m_szName = objKey.Name
        End Sub
        Public ReadOnly Property Type As SQLDMO_KEY_TYPE
            Get
                Return CType(m_objKey.Kind, SQLDMO_KEY_TYPE)
            End Get
        End Property
        Public ReadOnly Property KeyColumns As Names
            Get
                Return New Names(m_objKey.Columns)
            End Get
        End Property
        ''' <summary>"[owner].[table]" of the referenced table; empty for keys that are not foreign.</summary>
        Public ReadOnly Property ReferencedTable As String
            Get
                If m_objKey.Kind <> 3 Then Return ""
                Return If(m_objKey.RefTable Is Nothing, "[" & If(m_objKey.RefOwner = "", "dbo", m_objKey.RefOwner) & "].[" & m_objKey.RefName & "]", m_objKey.RefTable.Bracketed)
            End Get
        End Property
        Public ReadOnly Property ReferencedColumns As Names
            Get
                Return New Names(m_objKey.RefColumns)
            End Get
        End Property
    End Class

    Public Class Column
        Inherits DMOObject
        Friend ReadOnly m_objColumn As CatColumn
        Friend Sub New(ByVal objColumn As CatColumn)
            m_objColumn = objColumn
            m_szName = objColumn.Name
        End Sub
        Public ReadOnly Property Datatype As String
            Get
                Return m_objColumn.Datatype
            End Get
        End Property
        Public ReadOnly Property Length As Integer
            Get
                Return m_objColumn.Length
            End Get
        End Property
    End Class

    Public Class Column2
        Inherits Column
        Private ReadOnly m_objTable As CatObject
        Friend Sub New(ByVal objTable As CatObject, ByVal objColumn As CatColumn)
            MyBase.New(objColumn)
            m_objTable = objTable
        End Sub
        Public ReadOnly Property InPrimaryKey As Boolean
            Get
                Return m_objTable.Keys.Any(Function(k) k.Kind = 1 AndAlso k.Columns.Contains(Name, StringComparer.OrdinalIgnoreCase))
            End Get
        End Property
        ''' <summary>The keys (primary, unique, foreign) that include this column.</summary>
        Public Function ListKeys() As SQLObjectList
            Return New SQLObjectList(m_objTable.Keys.Where(Function(k) k.Kind >= 1 AndAlso k.Columns.Contains(Name, StringComparer.OrdinalIgnoreCase)).Select(Function(k) New Key(k)).ToList())
        End Function
    End Class
#End Region

End Namespace
