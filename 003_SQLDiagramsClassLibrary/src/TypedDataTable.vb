Option Strict On

''' <summary>
''' Common part of the hand-written typed tables of dsRelationshipsResultset and dsSQLDProject:
''' rows by index, Count and For Each over the typed rows.
''' </summary>
Public MustInherit Class TypedDataTable(Of TRow As DataRow)
    Inherits DataTable
    Implements IEnumerable

    Protected Sub New(ByVal szTableName As String)
        MyBase.New(szTableName)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return Me.Rows.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As TRow
        Get
            Return CType(Me.Rows(iIndex), TRow)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.Rows.GetEnumerator()
    End Function

    Protected Overrides Function GetRowType() As Type
        Return GetType(TRow)
    End Function

    ''' <summary>
    ''' Makes each new row a TRow, through its (builder) constructor.
    ''' </summary>
    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
        Return CType(Activator.CreateInstance(GetType(TRow), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic, Nothing, New Object() {builder}, Nothing), DataRow)
    End Function

    ''' <summary>
    ''' Adds a column; a hidden one carries a relation key and is not written to XML.
    ''' </summary>
    Protected Function AddColumn(ByVal szName As String, ByVal objType As Type, Optional ByVal bHidden As Boolean = False) As DataColumn
        AddColumn = Me.Columns.Add(szName, objType)
        If bHidden Then AddColumn.ColumnMapping = MappingType.Hidden
    End Function

    ''' <summary>
    ''' Adds the auto-numbered key that child tables point to.
    ''' </summary>
    Protected Function AddKeyColumn(ByVal szName As String) As DataColumn
        AddKeyColumn = AddColumn(szName, GetType(Integer), True)
        AddKeyColumn.AutoIncrement = True
        AddKeyColumn.AllowDBNull = False
        AddKeyColumn.Unique = True
    End Function

    ''' <summary>
    ''' Adds a row from its column values and, when given, its parent row.
    ''' </summary>
    Protected Function AddTypedRow(ByVal objParent As DataRow, ByVal szRelation As String, ByVal ParamArray objValues() As Object) As TRow
        Dim objRow As TRow = CType(Me.NewRow(), TRow)
        Dim i As Integer
        For i = 0 To objValues.Length - 1
            objRow(i) = objValues(i)
        Next
        If Not IsNothing(objParent) Then objRow.SetParentRow(objParent, Me.DataSet.Relations(szRelation))
        Me.Rows.Add(objRow)
        Return objRow
    End Function

    ''' <summary>
    ''' Reads a typed column; a null value throws StrongTypingException as generated DataSets do.
    ''' </summary>
    Friend Shared Function GetValue(Of T)(ByVal objRow As DataRow, ByVal szColumn As String) As T
        If objRow.IsNull(szColumn) Then Throw New StrongTypingException("The value for column '" & szColumn & "' is DBNull.", Nothing)
        Return CType(objRow(szColumn), T)
    End Function

End Class
