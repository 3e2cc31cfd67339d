' Stands in for the SQL Server 2000 instance that the SQLDMO COM library talks to. Each server is a folder
' under the root named by the environment variable SQLDMO_SERVERS (default: the folder "servers" beside
' this assembly); each database is a T-SQL creation script in it (database name = file name, *.sql), and
' logins.sql holds the EXEC sp_addlogin 'name', 'password' lines. The scripts are parsed into a catalogue,
' and every answer (collections, keys, dependencies, parameters, scripts and the fixed queries that
' DBManager sends through ExecuteWithResults) is computed from it.

Namespace SQLDMO

    ''' <summary>One token of a T-SQL text. Kind: I word, Q quoted name, S string, N number, V @variable, P punctuation.</summary>
    Friend Class Tok
        Public Kind As Char
        Public Text As String
        Public Pos As Integer
        Public EndPos As Integer
        Public Function IsWord(ByVal ParamArray words() As String) As Boolean
            If Kind <> "I"c Then Return False
            For Each w As String In words
                If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function
        Public ReadOnly Property IsName() As Boolean
            Get
                Return Kind = "I"c OrElse Kind = "Q"c
            End Get
        End Property
    End Class

    Friend Class CatColumn
        Public Name As String
        Public Datatype As String = ""
        Public Length As Integer
        Public Precision As Integer
        Public Scale As Integer
        Public Nullable As Boolean = True
        Public Identity As String
        Public Output As Boolean
        Public Uddt As CatObject
        Public Rule As CatObject
        Public BoundDefault As CatObject
    End Class

    ''' <summary>A table constraint. Kind: 1 primary key, 2 unique, 3 foreign key, 0 default, -1 check.</summary>
    Friend Class CatKey
        Public Name As String
        Public Kind As Integer
        Public Clustered As Boolean
        Public Columns As New List(Of String)
        Public RefOwner As String = ""
        Public RefName As String
        Public RefTable As CatObject
        Public RefColumns As New List(Of String)
        Public DeleteCascade As Boolean
        Public UpdateCascade As Boolean
        Public Enabled As Boolean = True
        Public NotForReplication As Boolean
        Public Expression As String
    End Class

    ''' <summary>One catalogue object; Kind is its SQLDMO_OBJECT_TYPE value (8 table, 4 view, 16 procedure,
    ''' 1 function, 256 trigger, 128 rule, 64 default, 4096 user data type).</summary>
    Friend Class CatObject
        Public Kind As Integer
        Public Id As Integer
        Public Name As String
        Public Owner As String = "dbo"
        Public Text As String = ""
        Public Encrypted As Boolean
        Public Columns As New List(Of CatColumn)
        Public Keys As New List(Of CatKey)
        Public Params As New List(Of CatColumn)
        Public ViewColumnNames As New List(Of String)
        Public ParentOwner As String = ""
        Public ParentName As String
        Public Parent As CatObject
        Public IsInsert, IsUpdate, IsDelete, IsAfter, IsInsteadOf As Boolean
        Public BaseType As CatColumn
        Public Function Column(ByVal szName As String) As CatColumn
            Return Columns.FirstOrDefault(Function(c) Same(c.Name, szName))
        End Function
        Public ReadOnly Property Bracketed() As String
            Get
                Return "[" & Owner & "].[" & Name & "]"
            End Get
        End Property
    End Class

    ''' <summary>One database: the objects read from its creation script.</summary>
    Friend Class CatDatabase
        Public Name As String
        Public Objects As New List(Of CatObject)
        Private m_intNextId As Integer = 1977058079

        Public Function Find(ByVal kinds As Integer(), ByVal szName As String, Optional ByVal szOwner As String = "") As CatObject
            Return Objects.Where(Function(o) kinds.Contains(o.Kind) AndAlso Same(o.Name, szName) AndAlso (szOwner = "" OrElse Same(o.Owner, szOwner))).OrderBy(Function(o) If(Same(o.Owner, "dbo"), 0, 1)).FirstOrDefault()
        End Function
        Public Function OfKind(ByVal kind As Integer) As List(Of CatObject)
            Return Objects.Where(Function(o) o.Kind = kind).ToList()
        End Function
        Private Function NewObject(ByVal kind As Integer, ByVal parts As List(Of String)) As CatObject
            Dim o As New CatObject With {.Kind = kind, .Id = NextId(), .Name = parts.Last()}
            If parts.Count > 1 AndAlso parts(parts.Count - 2) <> "" Then o.Owner = parts(parts.Count - 2)
            ' A second object with the same owner and name is added beside the first instead of
            ' failing as CREATE does on SQL Server, and Find then returns the one added earlier.
            Objects.Add(o)
            Return o
        End Function
        Private Function NextId() As Integer
            m_intNextId += 16004
            Return m_intNextId
        End Function

#Region " Parsing "
        Public Shared Function Load(ByVal szFile As String) As CatDatabase
            Dim db As New CatDatabase With {.Name = Path.GetFileNameWithoutExtension(szFile)}
            For Each szBatch As String In SplitBatches(File.ReadAllText(szFile))
                db.ParseBatch(szBatch)
            Next
            db.Resolve()
            Return db
        End Function

        Public Shared Function SplitBatches(ByVal szText As String) As String()
            Return Regex.Split(szText, "^[ \t]*GO[ \t]*(?:--[^\r\n]*)?\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        End Function

        Public Shared Function Tokenize(ByVal s As String) As List(Of Tok)
            Dim toks As New List(Of Tok)
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                Dim st As Integer = i
                If Char.IsWhiteSpace(c) Then
                    i += 1 : Continue While
                ElseIf c = "-"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "-"c Then
                    While i < s.Length AndAlso s(i) <> vbLf : i += 1 : End While
                    Continue While
                ElseIf c = "/"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "*"c Then
                    Dim e As Integer = s.IndexOf("*/", i + 2)
                    i = If(e < 0, s.Length, e + 2) : Continue While
                End If
                Dim t As New Tok With {.Pos = st}
                If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < s.Length AndAlso s(i + 1) = "'"c) Then
                    If c <> "'"c Then i += 1
                    Dim sb As New System.Text.StringBuilder
                    i += 1
                    While i < s.Length
                        If s(i) = "'"c Then
                            If i + 1 < s.Length AndAlso s(i + 1) = "'"c Then sb.Append("'"c) : i += 2 : Continue While
                            Exit While
                        End If
                        sb.Append(s(i)) : i += 1
                    End While
                    i += 1
                    t.Kind = "S"c : t.Text = sb.ToString()
                ElseIf c = "["c OrElse c = """"c Then
                    Dim close As Char = If(c = "["c, "]"c, """"c)
                    Dim e As Integer = s.IndexOf(close, i + 1)
                    If e < 0 Then e = s.Length - 1
                    t.Kind = "Q"c : t.Text = s.Substring(i + 1, e - i - 1) : i = e + 1
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "@"c Then
                    While i < s.Length AndAlso (Char.IsLetterOrDigit(s(i)) OrElse "_#@$".IndexOf(s(i)) >= 0) : i += 1 : End While
                    t.Kind = If(c = "@"c, "V"c, "I"c) : t.Text = s.Substring(st, i - st)
                ElseIf Char.IsDigit(c) Then
                    While i < s.Length AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "."c) : i += 1 : End While
                    t.Kind = "N"c : t.Text = s.Substring(st, i - st)
                Else
                    t.Kind = "P"c : t.Text = c : i += 1
                End If
                t.EndPos = i
                toks.Add(t)
            End While
            Return toks
        End Function

        ''' <summary>Reads a name of one or more dotted parts (db..owner.name allowed); returns its parts.</summary>
        Public Shared Function ReadName(ByVal toks As List(Of Tok), ByRef j As Integer) As List(Of String)
            Dim parts As New List(Of String)
            If j < toks.Count AndAlso toks(j).IsName Then parts.Add(toks(j).Text) : j += 1 Else parts.Add("")
            While j < toks.Count AndAlso toks(j).Text = "." AndAlso toks(j).Kind = "P"c
                j += 1
                If j < toks.Count AndAlso toks(j).IsName Then parts.Add(toks(j).Text) : j += 1 Else parts.Add("")
            End While
            Return parts
        End Function

        Public Shared Function NameParts(ByVal szName As String) As List(Of String)
            Return ReadName(Tokenize(szName), 0)
        End Function

        ''' <summary>Index just past the parenthesis that closes the one at j.</summary>
        Private Shared Function SkipParens(ByVal toks As List(Of Tok), ByVal j As Integer) As Integer
            Dim depth As Integer = 0
            Do While j < toks.Count
                If toks(j).Kind = "P"c AndAlso toks(j).Text = "(" Then depth += 1
                If toks(j).Kind = "P"c AndAlso toks(j).Text = ")" Then depth -= 1
                j += 1
                If depth <= 0 Then Exit Do
            Loop
            Return j
        End Function

        ''' <summary>Splits the tokens inside the parentheses at j at their top-level commas; j ends past the ")".</summary>
        Private Shared Function SplitList(ByVal toks As List(Of Tok), ByRef j As Integer) As List(Of List(Of Tok))
            Dim items As New List(Of List(Of Tok)) From {New List(Of Tok)}
            Dim depth As Integer = 0
            j += 1
            While j < toks.Count
                Dim t As Tok = toks(j)
                j += 1
                If t.Kind = "P"c AndAlso t.Text = ")" Then
                    If depth = 0 Then Exit While
                    depth -= 1
                ElseIf t.Kind = "P"c AndAlso t.Text = "(" Then
                    depth += 1
                ElseIf t.Kind = "P"c AndAlso t.Text = "," AndAlso depth = 0 Then
                    items.Add(New List(Of Tok)) : Continue While
                End If
                items.Last().Add(t)
            End While
            Return items.Where(Function(l) l.Count > 0).ToList()
        End Function

        Private Shared Function Span(ByVal src As String, ByVal toks As List(Of Tok), ByVal a As Integer, ByVal b As Integer) As String
            If b <= a Then Return ""
            Return src.Substring(toks(a).Pos, toks(b - 1).EndPos - toks(a).Pos)
        End Function

        Private Sub ParseBatch(ByVal src As String)
            Dim toks As List(Of Tok) = Tokenize(src)
            Dim i As Integer = 0
            While i < toks.Count
                Dim t As Tok = toks(i)
                If t.IsWord("CREATE") AndAlso i + 1 < toks.Count Then
                    Dim k As Tok = toks(i + 1)
                    If k.IsWord("TABLE") Then
                        i += 2
                        Dim tbl As CatObject = NewObject(8, ReadName(toks, i))
                        For Each item As List(Of Tok) In SplitList(toks, i)
                            ParseTableItem(tbl, item, src)
                        Next
                    ElseIf k.IsWord("VIEW", "PROC", "PROCEDURE", "FUNCTION", "TRIGGER", "RULE", "DEFAULT") Then
                        ParseModule(src, toks, i)
                        Exit While
                    Else
                        ' CREATE INDEX and any other CREATE kind not listed are skipped, so this
                        ' catalogue holds no indexes apart from PRIMARY KEY and UNIQUE
                        ' constraints, whereas SQL Server would create them.
                        i += 1
                    End If
                ElseIf t.IsWord("ALTER") AndAlso i + 1 < toks.Count AndAlso toks(i + 1).IsWord("TABLE") Then
                    i = ParseAlterTable(src, toks, i + 2)
                ElseIf t.IsWord("EXEC", "EXECUTE") Then
                    i += 1
                    Dim szProc As String = ReadName(toks, i).Last().ToLowerInvariant()
                    Dim args As List(Of String) = ReadArgs(toks, i)
                    ParseExec(szProc, args)
                Else
                    i += 1
                End If
            End While
        End Sub

        Public Shared Function ReadArgs(ByVal toks As List(Of Tok), ByRef i As Integer) As List(Of String)
            Dim args As New List(Of String)
            While i < toks.Count AndAlso (toks(i).Kind = "S"c OrElse toks(i).Kind = "N"c OrElse toks(i).IsName)
                Dim j As Integer = i
                args.Add(If(toks(i).Kind = "S"c OrElse toks(i).Kind = "N"c, toks(i).Text, String.Join(".", ReadName(toks, j))))
                i = Math.Max(j, i + 1)
                If i < toks.Count AndAlso toks(i).Text = "," AndAlso toks(i).Kind = "P"c Then i += 1 Else Exit While
            End While
            Return args
        End Function

        Private Sub ParseExec(ByVal szProc As String, ByVal args As List(Of String))
            Select Case szProc
                Case "sp_addtype"
                    If args.Count < 2 Then Exit Sub
                    Dim parts As New List(Of String) From {If(args.Count > 3, args(3), "dbo"), args(0)}
                    Dim t As CatObject = NewObject(4096, parts)
                    t.BaseType = New CatColumn
                    Dim tt As List(Of Tok) = Tokenize(args(1))
                    ReadType(tt, 0, t.BaseType)
                    t.BaseType.Nullable = args.Count < 3 OrElse args(2).Trim().ToUpperInvariant() = "NULL"
                Case "sp_bindrule", "sp_bindefault"
                    If args.Count < 2 Then Exit Sub
                    Dim bound As CatObject = Find({If(szProc = "sp_bindrule", 128, 64)}, NameParts(args(0)).Last(), OwnerOf(NameParts(args(0))))
                    Dim target As List(Of String) = NameParts(args(1))
                    If target.Count = 1 Then
                        Dim t As CatObject = Find({4096}, target(0))
                        If t Is Nothing Then Exit Sub
                        If szProc = "sp_bindrule" Then t.BaseType.Rule = bound Else t.BaseType.BoundDefault = bound
                    Else
                        Dim tbl As CatObject = Find({8}, target(target.Count - 2), If(target.Count > 2, target(target.Count - 3), ""))
                        Dim col As CatColumn = If(tbl Is Nothing, Nothing, tbl.Column(target.Last()))
                        If col Is Nothing Then Exit Sub
                        If szProc = "sp_bindrule" Then col.Rule = bound Else col.BoundDefault = bound
                    End If
            End Select
        End Sub

        Private Shared Function OwnerOf(ByVal parts As List(Of String)) As String
            Return If(parts.Count > 1, parts(parts.Count - 2), "")
        End Function

        ''' <summary>Reads a type name with its optional (length) or (precision, scale) at j into col.</summary>
        Private Function ReadType(ByVal toks As List(Of Tok), ByVal j As Integer, ByVal col As CatColumn) As Integer
            Dim szType As String = ReadName(toks, j).Last()
            Dim n As Integer = 0, m As Integer = 0
            If j < toks.Count AndAlso toks(j).Text = "(" AndAlso toks(j).Kind = "P"c Then
                Dim items As List(Of List(Of Tok)) = SplitList(toks, j)
                If items.Count > 0 Then Integer.TryParse(items(0)(0).Text, n)
                If items.Count > 1 Then Integer.TryParse(items(1)(0).Text, m)
            End If
            Dim uddt As CatObject = Find({4096}, szType)
            If uddt IsNot Nothing Then
                col.Uddt = uddt : col.Datatype = uddt.Name : col.Length = uddt.BaseType.Length
                col.Nullable = uddt.BaseType.Nullable
                Return j
            End If
            col.Datatype = szType.ToLowerInvariant()
            col.Precision = n : col.Scale = m
            Select Case col.Datatype
                Case "int" : col.Length = 4
                Case "smallint" : col.Length = 2
                Case "tinyint", "bit" : col.Length = 1
                Case "bigint", "datetime", "money", "timestamp", "rowversion" : col.Length = 8
                Case "smalldatetime", "smallmoney", "real" : col.Length = 4
                Case "float" : col.Length = If(n > 0 AndAlso n <= 24, 4, 8)
                Case "decimal", "numeric"
                    Dim p As Integer = If(n = 0, 18, n)
                    col.Precision = p
                    col.Length = If(p <= 9, 5, If(p <= 19, 9, If(p <= 28, 13, 17)))
                Case "char", "varchar", "binary", "varbinary", "nchar", "nvarchar" : col.Length = If(n = 0, 1, n)
                Case "text", "ntext", "image", "uniqueidentifier" : col.Length = 16
                Case "sql_variant" : col.Length = 8016
            End Select
            Return j
        End Function

        Private Shared ReadOnly ColumnOptions As String() = {"CONSTRAINT", "NOT", "NULL", "PRIMARY", "UNIQUE", "REFERENCES", "FOREIGN", "CHECK", "IDENTITY", "COLLATE", "ROWGUIDCOL", "FOR", "DEFAULT"}

        ''' <summary>One item of a CREATE TABLE list or of ALTER TABLE ... ADD: a column or a table constraint.</summary>
        Private Sub ParseTableItem(ByVal tbl As CatObject, ByVal item As List(Of Tok), ByVal src As String)
            Dim j As Integer = 0
            Dim szConstraint As String = Nothing
            If item(0).IsWord("CONSTRAINT") AndAlso item.Count > 1 Then szConstraint = item(1).Text : j = 2
            If j < item.Count AndAlso item(j).IsWord("PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "DEFAULT") Then
                ParseConstraint(tbl, Nothing, szConstraint, item, j, src)
                Exit Sub
            End If
            Dim col As New CatColumn With {.Name = item(0).Text}
            tbl.Columns.Add(col)
            ' A computed column is kept with an empty data type and zero length here, whereas SQL
            ' Server gives it the type and length of its expression.
            If item.Count > 1 AndAlso item(1).IsWord("AS") Then Exit Sub
            j = ReadType(item, 1, col)
            While j < item.Count
                Dim t As Tok = item(j)
                If t.IsWord("NULL") Then
                    col.Nullable = True : j += 1
                ElseIf t.IsWord("NOT") AndAlso j + 1 < item.Count AndAlso item(j + 1).IsWord("NULL") Then
                    col.Nullable = False : j += 2
                ElseIf t.IsWord("IDENTITY") Then
                    j += 1
                    col.Identity = "(1, 1)"
                    If j < item.Count AndAlso item(j).Text = "(" Then
                        Dim k As Integer = SkipParens(item, j)
                        col.Identity = "(" & String.Join(", ", SplitList(item, j).Select(Function(l) String.Concat(l.Select(Function(x) x.Text)))) & ")"
                        j = k
                    End If
                ElseIf t.IsWord("COLLATE") Then
                    j += 2
                ElseIf t.IsWord("CONSTRAINT") AndAlso j + 1 < item.Count Then
                    szConstraint = item(j + 1).Text : j += 2
                ElseIf t.IsWord("PRIMARY", "UNIQUE", "REFERENCES", "FOREIGN", "CHECK", "DEFAULT") Then
                    j = ParseConstraint(tbl, col, szConstraint, item, j, src)
                    szConstraint = Nothing
                Else
                    j += 1
                End If
            End While
        End Sub

        Private Function ParseConstraint(ByVal tbl As CatObject, ByVal col As CatColumn, ByVal szName As String, ByVal item As List(Of Tok), ByVal j As Integer, ByVal src As String) As Integer
            Dim k As New CatKey With {.Name = szName}
            Dim szPrefix As String
            Dim t As Tok = item(j)
            j += 1
            If t.IsWord("PRIMARY", "UNIQUE") Then
                k.Kind = If(t.IsWord("PRIMARY"), 1, 2) : k.Clustered = (k.Kind = 1)
                szPrefix = If(k.Kind = 1, "PK", "UQ")
                If j < item.Count AndAlso item(j).IsWord("KEY") Then j += 1
                If j < item.Count AndAlso item(j).IsWord("CLUSTERED", "NONCLUSTERED") Then k.Clustered = item(j).IsWord("CLUSTERED") : j += 1
                If j < item.Count AndAlso item(j).Text = "(" Then k.Columns = SplitList(item, j).Select(Function(l) l(0).Text).ToList()
            ElseIf t.IsWord("FOREIGN", "REFERENCES") Then
                k.Kind = 3 : szPrefix = "FK"
                If t.IsWord("FOREIGN") Then
                    If j < item.Count AndAlso item(j).IsWord("KEY") Then j += 1
                    If j < item.Count AndAlso item(j).Text = "(" Then k.Columns = SplitList(item, j).Select(Function(l) l(0).Text).ToList()
                    If j < item.Count AndAlso item(j).IsWord("REFERENCES") Then j += 1
                End If
                Dim parts As List(Of String) = ReadName(item, j)
                k.RefName = parts.Last() : k.RefOwner = OwnerOf(parts)
                If j < item.Count AndAlso item(j).Text = "(" Then k.RefColumns = SplitList(item, j).Select(Function(l) l(0).Text).ToList()
                While j + 2 < item.Count AndAlso item(j).IsWord("ON")
                    Dim bCascade As Boolean = item(j + 2).IsWord("CASCADE")
                    If item(j + 1).IsWord("DELETE") Then k.DeleteCascade = bCascade Else k.UpdateCascade = bCascade
                    j += If(bCascade, 3, 4)
                End While
                If j + 2 < item.Count AndAlso item(j).IsWord("NOT") AndAlso item(j + 1).IsWord("FOR") Then k.NotForReplication = True : j += 3
            ElseIf t.IsWord("DEFAULT") Then
                k.Kind = 0 : szPrefix = "DF"
                Dim st As Integer = j
                j += 1
                If item(st).Text = "(" Then j = SkipParens(item, st)
                While j < item.Count AndAlso Not (item(j).Kind = "I"c AndAlso ColumnOptions.Contains(item(j).Text.ToUpperInvariant()))
                    If item(j).Text = "(" Then j = SkipParens(item, j) Else j += 1
                End While
                k.Expression = Span(src, item, st, j)
                If j + 1 < item.Count AndAlso item(j).IsWord("FOR") Then k.Columns.Add(item(j + 1).Text) : j += 2
            Else
                k.Kind = -1 : szPrefix = "CK"
                While j < item.Count AndAlso item(j).Text <> "(" : j += 1 : End While
                Dim st As Integer = j
                j = SkipParens(item, j)
                k.Expression = Span(src, item, st, j)
            End If
            If k.Columns.Count = 0 AndAlso col IsNot Nothing Then k.Columns.Add(col.Name)
            If k.Name Is Nothing Then
                k.Name = szPrefix & "__" & Left(tbl.Name, 8) & "__" & If(k.Kind = 0 OrElse k.Kind = 3, Left(k.Columns.FirstOrDefault(), 5) & "__", "") & Hex(NextId())
            End If
            tbl.Keys.Add(k)
            Return j
        End Function

        Private Shared ReadOnly StatementStarts As String() = {"CREATE", "ALTER", "EXEC", "EXECUTE", "INSERT", "SELECT", "DROP", "IF", "PRINT", "SET", "GRANT", "DECLARE", "USE", "UPDATE", "DELETE", "BEGIN", "COMMIT"}

        Private Function ParseAlterTable(ByVal src As String, ByVal toks As List(Of Tok), ByVal i As Integer) As Integer
            Dim parts As List(Of String) = ReadName(toks, i)
            Dim tbl As CatObject = Find({8}, parts.Last(), OwnerOf(parts))
            If i + 1 < toks.Count AndAlso toks(i).IsWord("WITH") Then i += 2
            If i < toks.Count AndAlso toks(i).IsWord("NOCHECK", "CHECK") AndAlso i + 2 < toks.Count AndAlso toks(i + 1).IsWord("CONSTRAINT") Then
                For Each k As CatKey In If(tbl Is Nothing, New List(Of CatKey), tbl.Keys)
                    If (toks(i + 2).IsWord("ALL") AndAlso k.Kind = 3) OrElse Same(k.Name, toks(i + 2).Text) Then k.Enabled = toks(i).IsWord("CHECK")
                Next
                Return i + 3
            End If
            If i >= toks.Count OrElse Not toks(i).IsWord("ADD") OrElse tbl Is Nothing Then Return i
            i += 1
            Dim items As New List(Of List(Of Tok)) From {New List(Of Tok)}
            Dim depth As Integer = 0
            While i < toks.Count
                Dim t As Tok = toks(i)
                If t.Kind = "P"c AndAlso t.Text = ";" AndAlso depth = 0 Then i += 1 : Exit While
                If depth = 0 AndAlso t.Kind = "I"c AndAlso StatementStarts.Contains(t.Text.ToUpperInvariant()) AndAlso Not toks(i - 1).IsWord("ON") Then Exit While
                If t.Text = "(" AndAlso t.Kind = "P"c Then depth += 1
                If t.Text = ")" AndAlso t.Kind = "P"c Then depth -= 1
                If t.Text = "," AndAlso t.Kind = "P"c AndAlso depth = 0 Then items.Add(New List(Of Tok)) Else items.Last().Add(t)
                i += 1
            End While
            For Each item As List(Of Tok) In items.Where(Function(l) l.Count > 0)
                ParseTableItem(tbl, item, src)
            Next
            Return i
        End Function

        ''' <summary>CREATE VIEW/PROCEDURE/FUNCTION/TRIGGER/RULE/DEFAULT: the statement runs to the end of the batch.</summary>
        Private Sub ParseModule(ByVal src As String, ByVal toks As List(Of Tok), ByVal i As Integer)
            Dim szKind As String = toks(i + 1).Text.ToUpperInvariant()
            Dim j As Integer = i + 2
            Dim kind As Integer = 0
            Select Case szKind
                Case "VIEW" : kind = 4
                Case "PROC", "PROCEDURE" : kind = 16
                Case "FUNCTION" : kind = 1
                Case "TRIGGER" : kind = 256
                Case "RULE" : kind = 128
                Case "DEFAULT" : kind = 64
            End Select
            Dim o As CatObject = NewObject(kind, ReadName(toks, j))
            ' The full source text is kept even when the header says WITH ENCRYPTION, whereas SQL
            ' Server stores an encrypted object's text only in encrypted form.
            o.Text = src.Substring(toks(i).Pos).Trim()
            Select Case kind
                Case 4
                    If j < toks.Count AndAlso toks(j).Text = "(" Then o.ViewColumnNames = SplitList(toks, j).Select(Function(l) l(0).Text).ToList()
                Case 16
                    If j + 1 < toks.Count AndAlso toks(j).Text = ";" Then j += 2
                    Dim bParens As Boolean = j < toks.Count AndAlso toks(j).Text = "("
                    If bParens Then j += 1
                    j = ReadParams(toks, j, o)
                    If bParens Then j += 1
                Case 1
                    If j < toks.Count AndAlso toks(j).Text = "(" Then j = ReadParams(toks, j + 1, o) + 1
                Case 256
                    If j < toks.Count AndAlso toks(j).IsWord("ON") Then
                        j += 1
                        Dim parts As List(Of String) = ReadName(toks, j)
                        o.ParentName = parts.Last() : o.ParentOwner = OwnerOf(parts)
                    End If
            End Select
            ' Header options up to AS (functions: up to AS, BEGIN or RETURN outside parentheses).
            Dim bEvents As Boolean = False
            While j < toks.Count
                Dim t As Tok = toks(j)
                If t.IsWord("AS") OrElse (kind = 1 AndAlso t.IsWord("BEGIN", "RETURN")) Then Exit While
                If t.Text = "(" AndAlso t.Kind = "P"c Then j = SkipParens(toks, j) : Continue While
                If t.IsWord("ENCRYPTION") Then o.Encrypted = True
                If kind = 256 Then
                    If t.IsWord("NOT") Then j += 2 : Continue While
                    If t.IsWord("FOR", "AFTER") AndAlso Not bEvents Then o.IsAfter = True : bEvents = True
                    If t.IsWord("INSTEAD") Then o.IsInsteadOf = True : bEvents = True
                    If bEvents AndAlso t.IsWord("INSERT") Then o.IsInsert = True
                    If bEvents AndAlso t.IsWord("UPDATE") Then o.IsUpdate = True
                    If bEvents AndAlso t.IsWord("DELETE") Then o.IsDelete = True
                End If
                j += 1
            End While
        End Sub

        Private Function ReadParams(ByVal toks As List(Of Tok), ByVal j As Integer, ByVal o As CatObject) As Integer
            While j < toks.Count AndAlso toks(j).Kind = "V"c
                Dim p As New CatColumn With {.Name = toks(j).Text}
                j += 1
                If j < toks.Count AndAlso toks(j).IsWord("AS") Then j += 1
                j = ReadType(toks, j, p)
                Dim depth As Integer = 0
                While j < toks.Count
                    Dim t As Tok = toks(j)
                    If depth = 0 AndAlso t.Kind = "P"c AndAlso (t.Text = "," OrElse t.Text = ")") Then Exit While
                    If depth = 0 AndAlso t.IsWord("AS", "WITH", "FOR", "RETURNS") Then Exit While
                    If t.IsWord("OUTPUT", "OUT") Then p.Output = True
                    If t.Text = "(" Then depth += 1
                    If t.Text = ")" Then depth -= 1
                    j += 1
                End While
                o.Params.Add(p)
                If j < toks.Count AndAlso toks(j).Text = "," Then j += 1
            End While
            Return j
        End Function

        ''' <summary>Joins the names read from the scripts to the objects they stand for.</summary>
        Private Sub Resolve()
            For Each o As CatObject In Objects
                If o.Kind = 256 Then o.Parent = Find({8, 4}, o.ParentName, o.ParentOwner)
                For Each k As CatKey In o.Keys.Where(Function(x) x.Kind = 3)
                    k.RefTable = Find({8}, k.RefName, k.RefOwner)
                    If k.RefColumns.Count = 0 AndAlso k.RefTable IsNot Nothing Then
                        Dim pk As CatKey = k.RefTable.Keys.FirstOrDefault(Function(x) x.Kind = 1)
                        If pk IsNot Nothing Then k.RefColumns = pk.Columns
                    End If
                Next
            Next
        End Sub
#End Region

#Region " Answers computed from the catalogue "
        ''' <summary>The rule or default in force on a column: its own binding, else its data type's.</summary>
        Public Shared Function EffectiveBinding(ByVal col As CatColumn, ByVal bRule As Boolean) As CatObject
            Dim own As CatObject = If(bRule, col.Rule, col.BoundDefault)
            If own Is Nothing AndAlso col.Uddt IsNot Nothing Then own = If(bRule, col.Uddt.BaseType.Rule, col.Uddt.BaseType.BoundDefault)
            Return own
        End Function

        ''' <summary>First-level parents: the tables a table's foreign keys reference; for a view, procedure,
        ''' function or trigger every table, view, procedure or function its text names.</summary>
        Public Function Parents(ByVal o As CatObject) As List(Of CatObject)
            Dim result As New List(Of CatObject)
            If o.Kind = 8 Then
                For Each k As CatKey In o.Keys.Where(Function(x) x.Kind = 3 AndAlso x.RefTable IsNot Nothing AndAlso x.RefTable IsNot o)
                    If Not result.Contains(k.RefTable) Then result.Add(k.RefTable)
                Next
            ElseIf {4, 16, 1, 256}.Contains(o.Kind) Then
                ' Dependencies are found by matching every name token in the text against the
                ' catalogue, so a column name or alias that equals an object's name counts as a
                ' reference. SQL Server instead reads the dependencies it recorded when the object
                ' was created.
                Dim toks As List(Of Tok) = Tokenize(o.Text)
                For j As Integer = 2 To toks.Count - 1
                    If Not toks(j).IsName Then Continue For
                    Dim szOwner As String = ""
                    If toks(j - 1).Text = "." AndAlso toks(j - 2).IsName Then szOwner = toks(j - 2).Text
                    Dim found As CatObject = Find({8, 4, 16, 1}, toks(j).Text, szOwner)
                    If found IsNot Nothing AndAlso found IsNot o AndAlso Not result.Contains(found) Then result.Add(found)
                Next
            End If
            Return result
        End Function

        Public Function Children(ByVal o As CatObject) As List(Of CatObject)
            Return Objects.Where(Function(x) x IsNot o AndAlso Parents(x).Contains(o)).ToList()
        End Function

        ''' <summary>The columns of a view, each taken from the table or view column its select list names.</summary>
        Public Function ViewColumns(ByVal v As CatObject, Optional ByVal depth As Integer = 0) As List(Of CatColumn)
            Dim result As New List(Of CatColumn)
            Dim toks As List(Of Tok) = Tokenize(v.Text)
            Dim j As Integer = toks.FindIndex(Function(t) t.IsWord("SELECT"))
            If j < 0 OrElse depth > 8 Then Return result
            j += 1
            If j < toks.Count AndAlso toks(j).IsWord("DISTINCT", "ALL") Then j += 1
            If j < toks.Count AndAlso toks(j).IsWord("TOP") Then j += 2 : If j < toks.Count AndAlso toks(j).IsWord("PERCENT") Then j += 1
            ' Select list and FROM sources, at the top level of the first SELECT.
            Dim items As New List(Of List(Of Tok)) From {New List(Of Tok)}
            Dim level As Integer = 0
            While j < toks.Count AndAlso Not (level = 0 AndAlso toks(j).IsWord("FROM", "UNION"))
                If toks(j).Text = "(" AndAlso toks(j).Kind = "P"c Then level += 1
                If toks(j).Text = ")" AndAlso toks(j).Kind = "P"c Then level -= 1
                If level = 0 AndAlso toks(j).Text = "," AndAlso toks(j).Kind = "P"c Then items.Add(New List(Of Tok)) Else items.Last().Add(toks(j))
                j += 1
            End While
            Dim sources As New List(Of KeyValuePair(Of String, CatObject))
            Dim bSource As Boolean = j < toks.Count AndAlso toks(j).IsWord("FROM")
            j += 1
            level = 0
            While j < toks.Count
                Dim t As Tok = toks(j)
                If t.Text = "(" AndAlso t.Kind = "P"c Then j = SkipParens(toks, j) : Continue While
                If t.IsWord("WHERE", "GROUP", "HAVING", "ORDER", "UNION") Then Exit While
                If t.IsWord("JOIN") OrElse (t.Text = "," AndAlso t.Kind = "P"c) Then bSource = True : j += 1 : Continue While
                If bSource AndAlso t.IsName Then
                    Dim parts As List(Of String) = ReadName(toks, j)
                    Dim src As CatObject = Find({8, 4}, parts.Last(), OwnerOf(parts))
                    Dim szAlias As String = parts.Last()
                    If j < toks.Count AndAlso toks(j).IsWord("AS") Then j += 1
                    If j < toks.Count AndAlso toks(j).IsName AndAlso Not toks(j).IsWord("ON", "WHERE", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "JOIN", "OUTER", "GROUP", "ORDER", "HAVING", "UNION", "WITH") Then szAlias = toks(j).Text : j += 1
                    If src IsNot Nothing Then sources.Add(New KeyValuePair(Of String, CatObject)(szAlias, src))
                    bSource = False
                    Continue While
                End If
                j += 1
            End While
            Dim cols As Func(Of CatObject, List(Of CatColumn)) = Function(s) If(s.Kind = 8, s.Columns, ViewColumns(s, depth + 1))
            For Each item As List(Of Tok) In items.Where(Function(l) l.Count > 0)
                If item.Last().Text = "*" Then
                    Dim szQual As String = If(item.Count >= 3, item(item.Count - 3).Text, Nothing)
                    For Each s As KeyValuePair(Of String, CatObject) In sources.Where(Function(x) szQual Is Nothing OrElse Same(x.Key, szQual))
                        result.AddRange(cols(s.Value))
                    Next
                    Continue For
                End If
                Dim szName As String = Nothing
                Dim expr As List(Of Tok) = item
                If item.Count >= 3 AndAlso item(item.Count - 2).IsWord("AS") Then
                    szName = item.Last().Text : expr = item.Take(item.Count - 2).ToList()
                ElseIf item.Count >= 3 AndAlso item(1).Text = "=" AndAlso item(0).IsName Then
                    szName = item(0).Text : expr = item.Skip(2).ToList()
                ElseIf item.Count >= 2 AndAlso item.Last().IsName AndAlso (item(item.Count - 2).Kind <> "P"c OrElse item(item.Count - 2).Text = ")") Then
                    szName = item.Last().Text : expr = item.Take(item.Count - 1).ToList()
                End If
                ' An expression takes the type of highest precedence among the columns it names.
                Dim found As CatColumn = Nothing
                For k As Integer = 0 To expr.Count - 1
                    If Not expr(k).IsName OrElse (k + 1 < expr.Count AndAlso expr(k + 1).Text = "(") Then Continue For
                    Dim szQual As String = If(k >= 2 AndAlso expr(k - 1).Text = ".", expr(k - 2).Text, Nothing)
                    Dim szCol As String = expr(k).Text
                    Dim c2 As CatColumn = sources.Where(Function(x) szQual Is Nothing OrElse Same(x.Key, szQual)).Select(Function(x) cols(x.Value).FirstOrDefault(Function(c) Same(c.Name, szCol))).FirstOrDefault(Function(c) c IsNot Nothing)
                    If c2 IsNot Nothing AndAlso (found Is Nothing OrElse Precedence(c2) < Precedence(found)) Then found = c2
                Next
                Dim vc As New CatColumn With {.Name = If(szName, If(found IsNot Nothing AndAlso expr.Count <= 3, found.Name, ""))}
                If found IsNot Nothing Then
                    vc.Datatype = found.Datatype : vc.Length = found.Length
                ElseIf expr(0).IsWord("COUNT") OrElse expr(0).Kind = "N"c Then
                    vc.Datatype = "int" : vc.Length = 4
                ElseIf expr(0).Kind = "S"c Then
                    vc.Datatype = "varchar" : vc.Length = expr(0).Text.Length
                Else
                    ' An expression that names no known column and is not COUNT, a number or a
                    ' string is reported as sql_variant here, whereas SQL Server reports the
                    ' actual type of the expression.
                    vc.Datatype = "sql_variant" : vc.Length = 8016
                End If
                result.Add(vc)
            Next
            For k As Integer = 0 To Math.Min(v.ViewColumnNames.Count, result.Count) - 1
                result(k) = New CatColumn With {.Name = v.ViewColumnNames(k), .Datatype = result(k).Datatype, .Length = result(k).Length}
            Next
            Return result
        End Function

        Private Shared ReadOnly TypePrecedence As String() = {"datetime", "smalldatetime", "float", "real", "decimal", "numeric", "money", "smallmoney", "bigint", "int", "smallint", "tinyint", "bit"}
        Private Shared Function Precedence(ByVal c As CatColumn) As Integer
            Dim t As String = If(c.Uddt Is Nothing, c.Datatype, c.Uddt.BaseType.Datatype)
            Dim n As Integer = Array.IndexOf(TypePrecedence, t)
            Return If(n < 0, TypePrecedence.Length, n)
        End Function

        ''' <summary>Answers the fixed T-SQL texts DBManager sends, recognised by their form.</summary>
        Public Function Execute(ByVal sql As String) As List(Of Object())
            Dim rows As New List(Of Object())
            Dim triggers As List(Of CatObject) = OfKind(256)
            If sql.Contains("[ParentName]") AndAlso sql.Contains("type = 'TR'") Then
                ' 1 trigger list: Name, id, Owner, SystemObj, ParentName
                For Each t As CatObject In triggers.OrderBy(Function(x) x.Name, StringComparer.OrdinalIgnoreCase)
                    rows.Add({t.Name, t.Id, t.Owner, 0, If(t.Parent Is Nothing, Nothing, t.Parent.Name)})
                Next
            ElseIf sql.Contains("ExecIsUpdateTrigger") Then
                ' 2 trigger type flags: isupdate, isdelete, isinsert, isafter, isinsteadof
                For Each t As CatObject In Matching(triggers, sql, "name='", "user_name(uid) = '")
                    rows.Add({Bit(t.IsUpdate), Bit(t.IsDelete), Bit(t.IsInsert), Bit(t.IsAfter), Bit(t.IsInsteadOf)})
                Next
            ElseIf sql.Contains("OBJECT_NAME(parent_obj)") Then
                ' 3 trigger parent name and owner
                For Each t As CatObject In Matching(triggers, sql, "name='", "user_name(uid) = '")
                    rows.Add({If(t.Parent Is Nothing, Nothing, t.Parent.Name), If(t.Parent Is Nothing, Nothing, t.Parent.Owner)})
                Next
            ElseIf Regex.IsMatch(sql, "sp_helpconstraint\s+'", RegexOptions.IgnoreCase) Then
                ' 4 sp_helpconstraint: type, name, delete action, update action, enabled, for replication, keys
                Dim parts As List(Of String) = NameParts(Literal(sql, "sp_helpconstraint '"))
                Dim tbl As CatObject = Find({8}, parts.Last(), OwnerOf(parts))
                If tbl Is Nothing Then Throw New System.Runtime.InteropServices.COMException("The object '" & String.Join(".", parts) & "' does not exist in database '" & Name & "'.", -2147217900)
                For Each k As CatKey In tbl.Keys
                    Dim na As String = "(n/a)"
                    Select Case k.Kind
                        Case 1, 2
                            rows.Add({If(k.Kind = 1, "PRIMARY KEY", "UNIQUE") & If(k.Clustered, " (clustered)", " (non-clustered)"), k.Name, na, na, na, na, String.Join(", ", k.Columns)})
                        Case 3
                            rows.Add({"FOREIGN KEY", k.Name, If(k.DeleteCascade, "Cascade", "No Action"), If(k.UpdateCascade, "Cascade", "No Action"), If(k.Enabled, "Enabled", "Disabled"), If(k.NotForReplication, "Not_For_Replication", "Is_For_Replication"), String.Join(", ", k.Columns)})
                            rows.Add({" ", " ", " ", " ", " ", " ", "REFERENCES " & Name & "." & If(k.RefTable Is Nothing, k.RefOwner & "." & k.RefName, k.RefTable.Owner & "." & k.RefTable.Name) & " (" & String.Join(", ", k.RefColumns) & ")"})
                        Case 0
                            rows.Add({"DEFAULT on column " & k.Columns.FirstOrDefault(), k.Name, na, na, na, na, k.Expression})
                        Case -1
                            rows.Add({"CHECK " & If(k.Columns.Count > 0, "on column " & k.Columns(0), "Table Level "), k.Name, na, na, If(k.Enabled, "Enabled", "Disabled"), If(k.NotForReplication, "Not_For_Replication", "Is_For_Replication"), k.Expression})
                    End Select
                Next
            ElseIf sql.Contains("st_rule.domain") Then
                ' 5 rules and defaults bound to a user data type: type, name, owner
                For Each t As CatObject In Matching(OfKind(4096), sql, "type_name(st_rule.xusertype) = '", "user_name(st_rule.uid) = '")
                    For Each b As CatObject In {t.BaseType.Rule, t.BaseType.BoundDefault}.Where(Function(x) x IsNot Nothing)
                        rows.Add({b.Kind, b.Name, b.Owner})
                    Next
                Next
            ElseIf sql.Contains("sc.xusertype > 256") Then
                ' 6 tables ('U') and procedures ('P') with a column or parameter of the type: type, name, owner, column
                For Each t As CatObject In Matching(OfKind(4096), sql, "type_name(st.xusertype) = '", "user_name(st.uid) = '")
                    For Each o As CatObject In Objects.Where(Function(x) x.Kind = 8 OrElse x.Kind = 16)
                        For Each c As CatColumn In If(o.Kind = 8, o.Columns, o.Params).Where(Function(x) x.Uddt Is t)
                            rows.Add({o.Kind, o.Name, o.Owner, c.Name})
                        Next
                    Next
                Next
            ElseIf sql.Contains("DECLARE @tmpTable") Then
                ' 7/8 objects bound to a rule or a default: data types (4096) and user tables, as the text joins them
                Dim bRule As Boolean = sql.Contains("N'IsRule'")
                Dim szName As String = Literal(sql, "so.name = '"), szOwner As String = Literal(sql, "USER_NAME(so.uid) = '")
                Dim target As CatObject = Find({If(bRule, 128, 64)}, szName, szOwner)
                If target IsNot Nothing Then
                    Dim bByDomain As Boolean = Regex.IsMatch(sql, "so\.id\s*=\s*st\.domain|st\.domain\s*=\s*so\.id")
                    Dim types As List(Of CatObject) = OfKind(4096).Where(Function(t) If(bByDomain, t.BaseType.Rule, t.BaseType.BoundDefault) Is target).ToList()
                    For Each t As CatObject In types
                        rows.Add({4096, t.Name, t.Owner})
                    Next
                    If types.Count = 0 AndAlso sql.Contains("LEFT JOIN dbo.systypes st") Then rows.Add({4096, Nothing, Nothing})
                End If
                ' The second INSERT joins the column's rule (c.domain) or default (c.cdefault) to the object so named.
                Dim bColumnRule As Boolean = sql.Contains("c.domain = so.id")
                Dim named As CatObject = Find({8, 4, 16, 1, 256, 128, 64}, szName, szOwner)
                For Each tbl As CatObject In OfKind(8)
                    For Each c As CatColumn In tbl.Columns
                        If named IsNot Nothing AndAlso EffectiveBinding(c, bColumnRule) Is named Then rows.Add({8, tbl.Name, tbl.Owner})
                    Next
                Next
            Else
                ' Only the query forms recognised above get an answer, and any other text throws
                ' here, whereas a real server would run any valid T-SQL.
                Throw New System.Runtime.InteropServices.COMException("The stand-in server does not answer this statement: " & sql, -2147217900)
            End If
            Return rows
        End Function

        Private Shared Function Bit(ByVal b As Boolean) As Integer
            Return If(b, 1, 0)
        End Function

        ''' <summary>The string literal that follows the fragment in the text ('' read as ').</summary>
        Private Shared Function Literal(ByVal sql As String, ByVal szFragment As String) As String
            Dim m As Match = Regex.Match(sql, Regex.Escape(szFragment) & "((?:[^']|'')*)'", RegexOptions.IgnoreCase)
            Return If(m.Success, m.Groups(1).Value.Replace("''", "'"), Nothing)
        End Function

        Private Shared Function Matching(ByVal objs As List(Of CatObject), ByVal sql As String, ByVal szNameFragment As String, ByVal szOwnerFragment As String) As List(Of CatObject)
            Dim szName As String = Literal(sql, szNameFragment), szOwner As String = Literal(sql, szOwnerFragment)
            Return objs.Where(Function(o) Same(o.Name, szName) AndAlso Same(o.Owner, szOwner)).ToList()
        End Function
#End Region
    End Class

    ''' <summary>The servers: one folder each under the root folder.</summary>
    Friend Module CatServers
        Public Function Same(ByVal a As String, ByVal b As String) As Boolean
            Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function RootFolder() As String
            Dim szRoot As String = Environment.GetEnvironmentVariable("SQLDMO_SERVERS")
            If String.IsNullOrEmpty(szRoot) Then szRoot = Path.Combine(Path.GetDirectoryName(GetType(CatDatabase).Assembly.Location), "servers")
            Return szRoot
        End Function

        Public Function ServerNames() As List(Of String)
            If Not Directory.Exists(RootFolder()) Then Return New List(Of String)
            Return Directory.GetDirectories(RootFolder()).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToList()
        End Function

        ''' <summary>Checks the server and the login as SQL Server would; throws like the COM library on failure.</summary>
        Public Function Connect(ByVal szServer As String, ByVal bSecure As Boolean, ByVal szLogin As String, ByVal szPassword As String) As String
            Dim szFolder As String = ServerNames().Where(Function(n) Same(n, szServer)).Select(Function(n) Path.Combine(RootFolder(), n)).FirstOrDefault()
            If szFolder Is Nothing Then Throw New System.Runtime.InteropServices.COMException("SQL Server does not exist or access denied.", -2147467259)
            ' A secure (Windows) connection is accepted for any existing server folder with no
            ' account check, whereas SQL Server authenticates the Windows account and may refuse
            ' it.
            If bSecure Then Return szFolder
            Dim szLogins As String = Path.Combine(szFolder, "logins.sql")
            If File.Exists(szLogins) Then
                Dim toks As List(Of Tok) = CatDatabase.Tokenize(File.ReadAllText(szLogins))
                For i As Integer = 0 To toks.Count - 2
                    If toks(i).IsWord("EXEC", "EXECUTE") AndAlso toks(i + 1).IsWord("sp_addlogin") Then
                        Dim j As Integer = i + 2
                        Dim args As List(Of String) = CatDatabase.ReadArgs(toks, j)
                        If args.Count > 0 AndAlso Same(args(0), szLogin) AndAlso If(args.Count > 1, args(1), "") = If(szPassword, "") Then Return szFolder
                    End If
                Next
            End If
            Throw New System.Runtime.InteropServices.COMException("Login failed for user '" & szLogin & "'.", -2147203048)
        End Function

        Public Function LoadDatabases(ByVal szFolder As String) As List(Of CatDatabase)
            Return Directory.GetFiles(szFolder, "*.sql").Where(Function(f) Not Same(Path.GetFileName(f), "logins.sql")).OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).Select(Function(f) CatDatabase.Load(f)).ToList()
        End Function
    End Module
End Namespace
