' Wraps a SQLDMO connection to one SQL Server instance and one selected database, and exposes its
' object collections, dependency queries, T-SQL scripts and type mappings to the diagram and
' tree-view code. A caller builds it with a server name and optional login, picks a database with
' ConnectToDatabaseByName, then calls the list, dependency and scripting methods. Most of those
' methods first call SQLDMO_ConnectToServer and then read the shared m_objSQLDMODatabase
' reference. Some results come from SQLDMO collections and Enum methods, others from catalog
' queries over sysobjects, systypes and syscolumns, whose columns are read by position through the
' enums declared here. Exceptions caught in the methods go to ErrorHandlerHelper.RaiseError with
' the class name and a method label.
Imports SQLDMO
Imports SQLDiagrams_Class_Library.Database
Imports Infragistics.Win.UltraWinTree
Imports SQLDiagrams_Class_Library.GUI

Namespace Database.Servers.SQL2k
Public Class DBManager
    Inherits Server
    Implements IDisposable, ITreeViewNodeContainable

#Region " Class Member Declarations "
    ''' <summary>
    ''' Passed as the first argument of every ErrorHandlerHelper.RaiseError call, so reported errors
    ''' name this class.
    ''' </summary>
    Private Const CLASS_NAME As String = "Database.Servers.SQL2k.DBManager"

    '   Constants
    Private Const QUERYRESULTS2_SP_NAME As Integer = 1
    Private Const QUERYRESULTS2_SP_DATATYPE As Integer = 2
    Private Const QUERYRESULTS2_SP_LENGTH As Integer = 3
    Private Const QUERYRESULTS2_SP_COLID As Integer = 4
    Private Const QUERYRESULTS2_SP_OUTPUT As Integer = 5

    '   Variables
    Private m_szDBLogin As String
    ''' <summary>
    ''' Login used by SQLDMO_ConnectToServer; an empty value switches the connection to integrated
    ''' security, and the password is then not sent.
    ''' </summary>
    Private m_szLogin As String
    Private m_szDBPassword As String

    '   Classes
    Private m_objSQLDMOServer As SQLServer2
    ''' <summary>
    ''' The currently selected database, set only by ConnectToDatabaseByName; the list and
    ''' catalog-query methods return Nothing while it is unset.
    ''' </summary>
    Private m_objSQLDMODatabase As Database2

    '   ENUMs
    ' Begin ENUM DBOBJECT_TYPE
    Public Enum DBOBJECT_TYPE
        DBOBJECT_TABLE                  '   0
        DBOBJECT_VIEW
        DBOBJECT_STOREDPROCEDURE
        DBOBJECT_TRIGGER
        DBOBJECT_FUNCTION
        DBOBJECT_DATATYPE
        DBOBJECT_RULE
        DBOBJECT_DEFAULT                '   7
    End Enum
    ' End ENUM DBOBJECT_TYPE

    ' Begin ENUM SQLDMO_OBJECT_TYPE_CORRECTED
    Public Enum SQLDMO_OBJECT_TYPE_CORRECTED
        SQLDMOObj_UserDefinedFunction = 1
        SQLDMOObj_UserDefinedDatatype = 4096
    End Enum
    ' End ENUM SQLDMO_OBJECT_TYPE_CORRECTED

    ' Begin ENUM SQLDMO_TRIGGER_LISTRESULTSET
    Public Enum SQLDMO_TRIGGER_LISTRESULTSET
        NAME = 1
        ID
        OWNER
        SYSOBJECT
        PARENT_NAME
    End Enum
    ' End ENUM SQLDMO_TRIGGER_LISTRESULTSET

    ' Begin ENUM SQLDMO_ENUMREFERENCINGKEYS_QUERYRESULT
    Public Enum SQLDMO_ENUMREFERENCINGKEYS_QUERYRESULT
        CANDIDATE_TABLE = 1
        CANDIDATE_KEY
        REFERENCED
    End Enum
    ' End ENUM SQLDMO_ENUMREFERENCINGKEYS_QUERYRESULT

    ' Begin ENUM SQLDMO_ENUMDEPENDENCIES_QUERYRESULT
    Public Enum SQLDMO_ENUMDEPENDENCIES_QUERYRESULT
        oType = 1
        oObjName
        oOwner
        oSequence
    End Enum
    ' End ENUM SQLDMO_ENUMDEPENDENCIES_QUERYRESULT

    ' Begin ENUM SQL_TRIGGER_TYPE - 
    '   TRIGGER IS_UPDATE,IS_DELETE, IS_INSERT AND IS_AFTER
    Public Enum SQL_TRIGGER_TYPE
        IS_UPDATE = 1
        IS_DELETE
        IS_INSERT
        IS_AFTER
        IS_INSTEAD_OF
    End Enum
    ' End ENUM SQL_TRIGGER_TYPE

    ' Begin ENUM SQLDMO_ENUMPARAMETERS_QUERYRESULT
    Public Enum SQLDMO_ENUMPARAMETERS_QUERYRESULT
        name = 1
        datatype
        length
        colid
        output
    End Enum
    ' End ENUM SQLDMO_ENUMPARAMETERS_QUERYRESULT
#End Region

#Region " Class Property Declarations "
    ''' <summary>
    ''' Read on every call to SQLDMO_ConnectToServer, so a change takes effect at the next connect
    ''' attempt.
    ''' </summary>
    Public Property Login() As String
        Get
            Login = m_szDBLogin
        End Get
        Set(ByVal value As String)
            m_szDBLogin = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = m_szDBPassword
        End Get
        Set(ByVal value As String)
            m_szDBPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the table, view, procedure and scripting methods the selected database; they
    ''' dereference it without a Nothing check, so an unset database ends in their Catch and
    ''' RaiseError.
    ''' </summary>
    Private ReadOnly Property SQLDMODatabase() As Database2
        Get
            SQLDMODatabase = m_objSQLDMODatabase
        End Get
    End Property

    ''' <summary>
    ''' The getter always returns TREEVIEW_NODE_TYPE.DATABASE and the setter discards its value, so
    ''' the node type cannot be changed.
    ''' </summary>
    Public Property NodeType() As Integer Implements ITreeViewNodeContainable.NodeType
        Get
            ' A DBManager is the object of a database node of the tree.
            Return TREEVIEW_NODE_TYPE.DATABASE
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' Overrides the Server base so callers can tell this manager handles the SQL2k server type.
    ''' </summary>
    Public Overrides ReadOnly Property ServerType() As SERVER_TYPE
        Get
            Return SERVER_TYPE.SQL2k
        End Get
    End Property
#End Region

#Region " Class Method Declarations "
    ''' <summary>
    ''' Configures and connects the shared SQLServer2 on every call, creating it first if needed;
    ''' the other methods call this before they touch the database.
    ''' </summary>
    Public Function SQLDMO_ConnectToServer()
        Try
            If IsNothing(m_objSQLDMOServer) Then
                m_objSQLDMOServer = New SQLServer2
            End If

            ' Any exception from setting options or connecting lands in the inner Catch, which
            ' ends the function without raising whether or not the error number matches; only a
            ' failure to create the SQLServer2 object reaches RaiseError.
            Try
                With m_objSQLDMOServer
                    '   Do Not Auto ReConnect
                    .AutoReConnect = False

                    '   create objects with ANSI Null Option ON
                    .AnsiNulls = True

                    '   create objects with QUOTED_IDENTIFIER option ON
                    .QuotedIdentifier = True

                    '   if the DB login is BLANK, then use a secure connection, otherwise
                    '   use the supplied login
                    If (m_szDBLogin = "") Then
                        ' Integrated security: the server name alone is passed and the Windows
                        ' identity of the process is used.
                        .LoginSecure = True
                        .Connect(ServerName)
                    Else
                        ' SQL Server authentication with the stored login and password.
                        .LoginSecure = False
                        .Connect(ServerName, m_szDBLogin, m_szDBPassword)
                    End If
                End With

                Exit Function       '   No Error Condition
            Catch objException As Exception
                If (Err.Number = -2147200991) Then
                    '   If the DBServer disallows remote connections.
                    Exit Function
                End If
            End Try
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "SQLDMO_ConnectToServer", "")
        End Try
    End Function

    ''' <summary>
    ''' Calling this before any connect hits a Nothing server reference, which goes to RaiseError;
    ''' afterwards the next SQLDMO_ConnectToServer call creates a new server object.
    ''' </summary>
    Public Sub SQLDMO_DisconnectFromServer()
        Try
            Call m_objSQLDMOServer.DisConnect()
            m_objSQLDMOServer = Nothing
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "SQLDMO_DisconnectFromServer", "")
        End Try
    End Sub

    ''' <summary>
    ''' Connects to the server, then selects a database by name from its Databases collection and
    ''' records the name in DatabaseName; an unknown name throws from Item and is reported through
    ''' RaiseError.
    ''' </summary>
    Public Overloads Sub ConnectToDatabaseByName(ByVal szDatabaseName)
        Try
            '   Connect To The Server Upon Demand And Thereafter Keep Connected.
            SQLDMO_ConnectToServer()
            ' Drops the old database reference before the lookup, so if Item fails the manager is
            ' left with no selected database rather than the previous one.
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                m_objSQLDMODatabase = Nothing
            End If
            m_objSQLDMODatabase = m_objSQLDMOServer.Databases.Item(szDatabaseName)
            Me.DatabaseName = szDatabaseName
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "ConnectToDatabase", "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists servers visible to SQLDMO.Application; it needs no connection and does not touch the
    ''' shared server or database.
    ''' </summary>
    Public Function GetServersList() As NameList
        Dim objSQLDMOApp As SQLDMO.Application
        Try
            objSQLDMOApp = New SQLDMO.Application
            GetServersList = objSQLDMOApp.ListAvailableSQLServers()
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetServersList", "")
        Finally
            objSQLDMOApp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the live Databases collection of the connected server; passing True re-reads it from
    ''' the server first, so databases created since the last read appear.
    ''' </summary>
    Public Function GetDatabasesList(Optional ByVal bRefresh As Boolean = False) As Databases
        Try
            SQLDMO_ConnectToServer()
            If (bRefresh) Then
                m_objSQLDMOServer.Databases.Refresh()
            End If
            GetDatabasesList = m_objSQLDMOServer.Databases

        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetDatabasesList", "")
        End Try
    End Function

    ''' <summary>
    ''' Returns the Tables collection of the selected database, refreshed first when bRefresh is
    ''' True; with no database selected the result is Nothing. The views, procedures, functions,
    ''' datatypes, rules and defaults list methods below follow the same pattern.
    ''' </summary>
    Public Function GetTablesList(Optional ByVal bRefresh As Boolean = False) As Tables
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                If (bRefresh) Then
                    m_objSQLDMODatabase.Tables.Refresh()
                End If
                GetTablesList = m_objSQLDMODatabase.Tables
            End If

        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetTablesList", "Error for database [" & Me.DatabaseName & "]")
        End Try
    End Function

    Public Function GetViewsList(Optional ByVal bRefresh As Boolean = False) As Views
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                If (bRefresh) Then
                    m_objSQLDMODatabase.Views.Refresh()
                End If
                GetViewsList = m_objSQLDMODatabase.Views
            End If

        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetViewsList", "Error for database [" & Me.DatabaseName & "]")
        End Try
    End Function

    Public Function GetStoredProceduresList(Optional ByVal bRefresh As Boolean = False) As StoredProcedures
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                If (bRefresh) Then
                    m_objSQLDMODatabase.StoredProcedures.Refresh()
                End If
                GetStoredProceduresList = m_objSQLDMODatabase.StoredProcedures
            End If

        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetStoredProceduresList", "Error for database [" & Me.DatabaseName & "]")
        End Try
    End Function

    ''' <summary>
    ''' SQLDMO collections do not list triggers across the whole database, so this queries
    ''' sysobjects for type 'TR' and returns one row per trigger, sorted by name, with its parent
    ''' object's name in the last column.
    ''' </summary>
    Public Function GetTriggersList() As QueryResults2
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                GetTriggersList = m_objSQLDMODatabase.ExecuteWithResults("" & _
                                    "select object_name(id) [Name], " & _
                                    "id, " & _
                                    "user_name(uid) [Owner], " & _
                                    "OBJECTPROPERTY(id, N'IsMSShipped') As [SystemObj], " & _
                                    "object_name(parent_obj) [ParentName] " & _
                                    "from sysobjects " & _
                                    "where type = 'TR' " & _
                                    "ORDER BY [Name]")
                ' Skips to the end with the result already set; without a selected database the
                ' result stays Nothing.
                Exit Function
            End If
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetTriggersList", "Error for database [" & Me.DatabaseName & "]")
        End Try
    End Function
    ''' <summary>
    ''' Returns the trigger's firing properties as five 0/1 columns for the trigger matching both
    ''' name and owner; no match gives an empty result, and no selected database gives Nothing.
    ''' </summary>
    Public Function Trigger_GetType(ByVal szName As String, ByVal szOwner As String) As QueryResults2
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                ' Single quotes in the name and owner are doubled before being placed in the SQL
                ' text, so a name such as O'Hara becomes 'O''Hara' inside the literal.
                Trigger_GetType = m_objSQLDMODatabase.ExecuteWithResults("" & _
                                    "select isupdate = ObjectProperty( id, 'ExecIsUpdateTrigger'), " & _
                                    "isdelete = ObjectProperty( id, 'ExecIsDeleteTrigger'), " & _
                                    "isinsert = ObjectProperty( id, 'ExecIsInsertTrigger'), " & _
                                    "isafter = ObjectProperty( id, 'ExecIsAfterTrigger'), " & _
                                    "isinsteadof = ObjectProperty( id, 'ExecIsInsteadOfTrigger') " & _
                                    "from sysobjects " & _
                                    "where type = 'TR' and name='" & Replace(szName, "'", "''") & "' and user_name(uid) = '" & Replace(szOwner, "'", "''") & "'")
                Exit Function
            End If
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Trigger_GetType", "Error for database [" & Me.DatabaseName & "]")
        End Try
    End Function
    ''' <summary>
    ''' Fills szTableName and szTableOwner with the object that owns the trigger; the owner comes
    ''' from the parent's OwnerID, not from the trigger's uid.
    ''' </summary>
    Public Sub Trigger_GetParentNameAndOwner(ByVal szName As String, ByVal szOwner As String, ByRef szTableName As String, ByRef szTableOwner As String)
        Dim objQueryResults As QueryResults2
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                objQueryResults = m_objSQLDMODatabase.ExecuteWithResults("" & _
                                    "SELECT OBJECT_NAME(parent_obj), " & _
                                    "USER_NAME(OBJECTPROPERTY (parent_obj, 'OwnerID')) " & _
                                    "from sysobjects " & _
                                    "where type = 'TR' and name='" & Replace(szName, "'", "''") & "' and user_name(uid) = '" & Replace(szOwner, "'", "''") & "'")
                ' When no trigger matches, the ByRef arguments keep whatever the caller passed in;
                ' GetObjectTSQLScript passes empty strings, so its later table lookup then fails.
                If (objQueryResults.Rows > 0) Then
                    With objQueryResults
                        szTableName = .GetColumnString(1, 1)
                        szTableOwner = .GetColumnString(1, 2)
                    End With
                End If
            End If
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Trigger_GetParentNameAndOwner", "Error for database [" & Me.DatabaseName & "]")
        Finally
            objQueryResults = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as GetTablesList, over UserDefinedFunctions.
    ''' </summary>
    Public Function GetFunctionsList(Optional ByVal bRefresh As Boolean = False) As UserDefinedFunctions
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                If (bRefresh) Then
                    m_objSQLDMODatabase.UserDefinedFunctions.Refresh()
                End If
                GetFunctionsList = m_objSQLDMODatabase.UserDefinedFunctions
            End If

        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetFunctionsList", "Error for database [" & Me.DatabaseName & "]")
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetTablesList, over UserDefinedDatatypes.
    ''' </summary>
    Public Function GetUDDTsList(Optional ByVal bRefresh As Boolean = False) As UserDefinedDatatypes
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                If (bRefresh) Then
                    m_objSQLDMODatabase.UserDefinedDatatypes.Refresh()
                End If
                GetUDDTsList = m_objSQLDMODatabase.UserDefinedDatatypes
            End If

        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetUDDTsList", "Error for database [" & Me.DatabaseName & "]")
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetTablesList, over Rules.
    ''' </summary>
    Public Function GetRulesList(Optional ByVal bRefresh As Boolean = False) As Rules
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                If (bRefresh) Then
                    m_objSQLDMODatabase.Rules.Refresh()
                End If
                GetRulesList = m_objSQLDMODatabase.Rules
            End If

        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetRulesList", "Error for database [" & Me.DatabaseName & "]")
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetTablesList, over Defaults.
    ''' </summary>
    Public Function GetDefaultsList(Optional ByVal bRefresh As Boolean = False) As Defaults
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                If (bRefresh) Then
                    m_objSQLDMODatabase.Defaults.Refresh()
                End If
                GetDefaultsList = m_objSQLDMODatabase.Defaults
            End If

        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetDefaultsList", "Error for database [" & Me.DatabaseName & "]")
        End Try
    End Function

    ''' <summary>
    ''' Returns the tables this table references through foreign keys, found by name and owner; an
    ''' unknown table throws from Item and is reported through RaiseError.
    ''' </summary>
    Public Function Table_GetReferencedTables(ByVal szTableName As String, ByVal szTableOwner As String) As QueryResults
        Try
            SQLDMO_ConnectToServer()
            Table_GetReferencedTables = SQLDMODatabase.Tables.Item(szTableName, szTableOwner).EnumReferencedTables(True)
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Table_GetReferencedTables", "for database " & Me.DatabaseName)
        End Try
    End Function

    ''' <summary>
    ''' The requested direction (parents by default) is ORed with FirstLevelOnly, so only objects
    ''' one step away are returned; asking for children of table T gives what uses T directly, not
    ''' what uses those objects in turn.
    ''' </summary>
    Public Function Table_GetDependencies(ByVal szName As String, _
                                          ByVal szOwner As String, _
                                          Optional ByVal enmSQLDMODependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults
        Try
            SQLDMO_ConnectToServer()
            Table_GetDependencies = SQLDMODatabase.Tables.Item(szName, szOwner).EnumDependencies(enmSQLDMODependencyType Or SQLDMO_DEPENDENCY_TYPE.SQLDMODep_FirstLevelOnly)
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Table_GetDependencies", "for database " & Me.DatabaseName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the SQLDMO Keys collection of the named table, which
    ''' Constraint_GetExtendedInformation later searches by key name.
    ''' </summary>
    Public Function Table_GetKeys(ByVal szName As String, ByVal szOwner As String) As Keys
        Try
            SQLDMO_ConnectToServer()
            Table_GetKeys = SQLDMODatabase.Tables.Item(szName, szOwner).Keys
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Table_GetKeys", "for database " & Me.DatabaseName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the keys in other tables that point at this table, read by position through
    ''' SQLDMO_ENUMREFERENCINGKEYS_QUERYRESULT.
    ''' </summary>
    Public Function Table_GetReferencingKeys(ByVal szName As String, ByVal szOwner As String) As QueryResults
        Try
            SQLDMO_ConnectToServer()
            Table_GetReferencingKeys = SQLDMODatabase.Tables.Item(szName, szOwner).EnumReferencingKeys()
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Table_GetReferencingKeys", "for database " & Me.DatabaseName)
        End Try
    End Function
    ''' <summary>
    ''' Builds a ConstraintExtendedInformation for one key in two steps: a SQLDMO check for
    ''' one-to-one, then a scan of sp_helpconstraint output for the cascade, enabled, replication
    ''' and key-column text. It does not call SQLDMO_ConnectToServer itself, so a database must
    ''' already be selected.
    ''' </summary>
    Public Function Constraint_GetExtendedInformation(ByVal szTableName As String, _
                                                        ByVal szTableOwner As String, _
                                                        ByVal szKeyName As String) As ConstraintExtendedInformation
        Dim objKey As Key
        Dim objQueryResults As QueryResults2
        Dim uToolInfo As New ConstraintExtendedInformation
        Try
            '   The one-many check
            Try
                ' Starts at one-to-many; this value stays if the key is missing or any lookup in
                ' the inner Try throws, since that Catch swallows the exception.
                uToolInfo.IsOneToOne = False
                objKey = SQLDMODatabase.Tables.Item(szTableName, szTableOwner).Keys.Item(szKeyName)
                If Not (IsNothing(objKey)) Then
                    ' One-to-one only when the first key column is in this table's primary key and
                    ' the first referenced column is in the referenced table's primary key; the
                    ' referenced table is looked up by name alone, without an owner.
                    If (SQLDMODatabase.Tables.Item(szTableName, szTableOwner).Columns.Item(objKey.KeyColumns.Item(1)).InPrimaryKey) Then
                        If (SQLDMODatabase.Tables.Item(objKey.ReferencedTable).Columns.Item(objKey.ReferencedColumns.Item(1)).InPrimaryKey) Then
                            uToolInfo.IsOneToOne = True
                        End If
                    End If
                End If
            Catch objException As Exception
                '   Since all Errors here are thrown out, the most common one would be the drop
                '   of the related demonstration table.
            End Try

            ' The table is passed as 'owner.name' with quotes doubled, and 'nomsgs' is the second
            ' argument; rows come back for every constraint on the table.
            objQueryResults = m_objSQLDMODatabase.ExecuteWithResults("" & _
                            "EXEC sp_helpconstraint '" & Replace(szTableOwner, "'", "''") & "." & Replace(szTableName, "'", "''") & "', 'nomsgs'")

            '   The description of the ERM
            For i As Integer = 1 To objQueryResults.Rows
                With objQueryResults
                    If .GetColumnString(i, 2) = szKeyName Then
                        ' Any text other than "No Action" counts as a cascade, so only an exact
                        ' "No Action" gives False; the same rule applies to updates on the next
                        ' line.
                        uToolInfo.CascadeDelete = IIf(.GetColumnString(i, 3) = "No Action", False, True)
                        uToolInfo.CascadeUpdate = IIf(.GetColumnString(i, 4) = "No Action", False, True)
                        uToolInfo.Enabled = IIf(.GetColumnString(i, 5) = "Enabled", True, False)
                        uToolInfo.EnforceForReplication = IIf(.GetColumnString(i, 6) = "Is_For_Replication", True, False)
                        uToolInfo.Keys = .GetColumnString(i, 7)
                        Exit For
                    End If
                End With
            Next
            objQueryResults = Nothing

            '   Returning the collected information
            Constraint_GetExtendedInformation = uToolInfo
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Constraint_GetExtendedInformation", "for database " & Me.DatabaseName)
        Finally
            uToolInfo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the SQLDMO Columns collection of the named table.
    ''' </summary>
    Public Function Table_GetColumns(ByVal szName As String, ByVal szOwner As String) As Columns
        Try
            SQLDMO_ConnectToServer()
            Table_GetColumns = SQLDMODatabase.Tables.Item(szName, szOwner).Columns
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Table_GetColumns", "for database " & Me.DatabaseName)
        End Try
    End Function

    ''' <summary>
    ''' Same first-level dependency lookup as Table_GetDependencies, applied to a view.
    ''' </summary>
    Public Function View_GetDependencies(ByVal szName As String, _
                                         ByVal szOwner As String, _
                                         Optional ByVal enmSQLDMODependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults
        Try
            SQLDMO_ConnectToServer()
            View_GetDependencies = SQLDMODatabase.Views.Item(szName, szOwner).EnumDependencies(enmSQLDMODependencyType Or SQLDMO_DEPENDENCY_TYPE.SQLDMODep_FirstLevelOnly)
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "View_GetDependencies", "for database " & Me.DatabaseName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the view's columns as a SQLObjectList from ListColumns rather than a Columns
    ''' collection.
    ''' </summary>
    Public Function View_GetColumns(ByVal szName As String, ByVal szOwner As String) As SQLObjectList
        Try
            SQLDMO_ConnectToServer()
            View_GetColumns = SQLDMODatabase.Views.Item(szName, szOwner).ListColumns()
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "View_GetColumns", "for database " & Me.DatabaseName)
        End Try
    End Function

    ''' <summary>
    ''' Same first-level dependency lookup, applied to a stored procedure.
    ''' </summary>
    Public Function StoredProcedure_GetDependencies(ByVal szName As String, ByVal szOwner As String, Optional ByVal enmSQLDMODependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults
        Try
            SQLDMO_ConnectToServer()
            StoredProcedure_GetDependencies = SQLDMODatabase.StoredProcedures.Item(szName, szOwner).EnumDependencies(enmSQLDMODependencyType Or SQLDMO_DEPENDENCY_TYPE.SQLDMODep_FirstLevelOnly)
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "StoredProcedure_GetDependencies", "for database " & Me.DatabaseName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the procedure's parameters, read by position through
    ''' SQLDMO_ENUMPARAMETERS_QUERYRESULT.
    ''' </summary>
    Public Function StoredProcedure_GetParameters(ByVal szName As String, ByVal szOwner As String) As QueryResults
        Try
            SQLDMO_ConnectToServer()
            StoredProcedure_GetParameters = SQLDMODatabase.StoredProcedures.Item(szName, szOwner).EnumParameters()
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "StoredProcedure_GetParameters", "for database " & Me.DatabaseName)
        End Try
    End Function

    ''' <summary>
    ''' Triggers are reached only through their parent's Triggers collection, so this walks every
    ''' table and every trigger until name and owner both match, then returns that trigger's
    ''' first-level dependencies.
    ''' </summary>
    Public Function Trigger_GetDependencies(ByVal szName As String, _
                                            ByVal szOwner As String, _
                                            Optional ByVal enmSQLDMODependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults
        Dim objTable As Table2
        Dim objTables As Tables
        Try
            SQLDMO_ConnectToServer()
            objTables = SQLDMODatabase.Tables
            ' Only tables are searched; a trigger whose parent is a view is not found here and the
            ' result is Nothing.
            For Each objTable In objTables
                Dim objTriggers As Triggers = objTable.Triggers
                Dim objTrigger As Trigger2
                For Each objTrigger In objTriggers
                    If objTrigger.Name = szName And _
                       objTrigger.Owner = szOwner Then
                        '   Find the dependencies for the sole valid trigger entry
                        Trigger_GetDependencies = objTrigger.EnumDependencies(enmSQLDMODependencyType Or SQLDMO_DEPENDENCY_TYPE.SQLDMODep_FirstLevelOnly)
                        Exit Function
                    End If
                    objTrigger = Nothing
                Next
                objTriggers = Nothing
                objTable = Nothing
            Next
            ' Reached when no table trigger matched; callers must be ready for Nothing.
            Trigger_GetDependencies = Nothing
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Trigger_GetDependencies", "for database " & Me.DatabaseName)
        Finally
            objTables = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same first-level dependency lookup, applied to a user-defined function.
    ''' </summary>
    Public Function Function_GetDependencies(ByVal szName As String, ByVal szOwner As String, Optional ByVal enmSQLDMODependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults
        Try
            SQLDMO_ConnectToServer()
            Function_GetDependencies = SQLDMODatabase.UserDefinedFunctions.Item(szName, szOwner).EnumDependencies(enmSQLDMODependencyType Or SQLDMO_DEPENDENCY_TYPE.SQLDMODep_FirstLevelOnly)
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Function_GetDependencies", "for database " & Me.DatabaseName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the function's parameters from EnumParameters.
    ''' </summary>
    Public Function Function_GetParameters(ByVal szName As String, ByVal szOwner As String) As QueryResults
        Try
            SQLDMO_ConnectToServer()
            Function_GetParameters = SQLDMODatabase.UserDefinedFunctions.Item(szName, szOwner).EnumParameters()
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Function_GetParameters", "for database " & Me.DatabaseName)
        End Try
    End Function

    ''' <summary>
    ''' Answers with catalog queries instead of SQLDMO: for parents it lists rules and defaults
    ''' bound to the datatype, otherwise the user tables and procedures that have columns of that
    ''' type. Any direction other than Parents takes the second query.
    ''' </summary>
    Public Function UserDefinedDatatype_GetDependencies(ByVal szName As String, ByVal szOwner As String, Optional ByVal enmSQLDMODependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults2
        Dim objQueryResults As QueryResults2
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                ' ObjectType is 2 raised to the low four bits of sysstat; low bits of 3 give 8,
                ' the value the mapping comments give for SQLDMOObj_UserTable, so rows can feed
                ' the SQLDMO mapping methods.
                If (enmSQLDMODependencyType = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) Then
                    '   Simply retrieve the Rule and Default objects which are dependant on
                    '   the UDDT being requested.
                    objQueryResults = m_objSQLDMODatabase.ExecuteWithResults("" & _
                                                            "select power(2, so.sysstat & 0x0f) As ObjectType, " & _
                                                            "so.name, user_name(so.uid) " & _
                                                            "FROM dbo.sysobjects so " & _
                                                            " LEFT JOIN dbo.systypes st_rule on st_rule.domain = so.id " & _
                                                            " LEFT JOIN dbo.systypes st_def on st_def.tdefault = so.id " & _
                                                            " WHERE (OBJECTPROPERTY(so.id, N'IsRule') = 1 " & _
                                                            " OR OBJECTPROPERTY(so.id, N'IsDefault') = 1)" & _
                                                            " AND so.name not like N'#%%' " & _
                                                            " AND (type_name(st_rule.xusertype) = '" & Replace(szName, "'", "''") & "' " & _
                                                            " AND user_name(st_rule.uid) = '" & Replace(szOwner, "'", "''") & "') " & _
                                                            " OR " & _
                                                            " (type_name(st_def.xusertype) = '" & Replace(szName, "'", "''") & "' " & _
                                                            " AND user_name(st_def.uid) = '" & Replace(szOwner, "'", "''") & "')")
                Else
                    '   Retrieve other dependencies
                    objQueryResults = m_objSQLDMODatabase.ExecuteWithResults("" & _
                                                            "SELECT power(2, so.sysstat & 0x0f) As ObjectType, " & _
                                                            "so.name As ObjectName, " & _
                                                            "user_name(so.uid) As ObjectOwner, " & _
                                                            "sc.name As ColumnName " & _
                                                            "FROM sysobjects so, syscolumns sc, systypes st " & _
                                                            "WHERE " & _
                                                            "so.xtype In ('U', 'P') and sc.id = so.id and sc.xusertype = st.xusertype " & _
                                                            "AND sc.xusertype > 256 " & _
                                                            "AND type_name(st.xusertype) = '" & Replace(szName, "'", "''") & "' " & _
                                                            "AND user_name(st.uid) = '" & Replace(szOwner, "'", "''") & "'")
                End If
            End If
            ' With no database selected objQueryResults was never assigned, so Nothing is
            ' returned.
            UserDefinedDatatype_GetDependencies = objQueryResults
            Exit Function   '   No Error Condition
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "UserDefinedDatatype_GetDependencies", "for database " & Me.DatabaseName)
        End Try
    End Function

    ''' <summary>
    ''' For Parents the result is Nothing; for any other direction one batch collects, in a table
    ''' variable, the datatypes bound to the rule (typed 4096) and then the user tables with a
    ''' column bound to it, and returns them together.
    ''' </summary>
    Public Function Rule_GetDependencies(ByVal szName As String, ByVal szOwner As String, Optional ByVal enmSQLDMODependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults2
        Dim objQueryResults As QueryResults2
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                If (enmSQLDMODependencyType = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) Then
                    '   Simply retrieve the UDDT objects which are dependant on
                    '   the Rule being requested.
                    objQueryResults = Nothing
                Else
                    ' The second INSERT yields one row per bound column, so a table with two
                    ' columns bound to the rule appears twice.
                    objQueryResults = m_objSQLDMODatabase.ExecuteWithResults("" & _
                                                            "DECLARE @tmpTable table " & _
                                                            " ( oType int, oName varchar(500), oOwner varchar(500) )" & _
                                                            " INSERT INTO @tmpTable " & _
                                                            " select 4096 As ObjectType," & _
                                                            "	st.name As ObjectName, " & _
                                                            "	user_name(st.uid) As ObjectOwner " & _
                                                            " from dbo.systypes st " & _
                                                            " INNER JOIN dbo.sysobjects so ON so.id = st.domain " & _
                                                            " where OBJECTPROPERTY(so.id, N'IsRule') = 1 " & _
                                                            " and so.name = '" & Replace(szName, "'", "''") & "' and USER_NAME(so.uid) = '" & Replace(szOwner, "'", "''") & "'" & _
                                                            " INSERT INTO @tmpTable" & _
                                                            " SELECT power(2, o.sysstat & 0x0f) As ObjectType, " & _
                                                            " object_name(c.id), user_name(o.uid) " & _
                                                            " from dbo.sysobjects o, dbo.syscolumns c " & _
                                                            " INNER JOIN dbo.sysobjects so ON c.domain = so.id and so.name = '" & Replace(szName, "'", "''") & "' and USER_NAME(so.uid) = '" & Replace(szOwner, "'", "''") & "'" & _
                                                            " where o.id = c.id and " & _
                                                            " OBJECTPROPERTY(o.id, N'IsUserTable') = 1" & _
                                                            " SELECT * FROM @tmpTable")
                End If
            End If
            Rule_GetDependencies = objQueryResults
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Rule_GetDependencies", "for database " & Me.DatabaseName)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Rule_GetDependencies, following systypes.tdefault and syscolumns.cdefault instead of
    ''' the domain columns; for Parents the result is Nothing.
    ''' </summary>
    Public Function Default_GetDependencies(ByVal szName As String, ByVal szOwner As String, Optional ByVal enmSQLDMODependencyType As SQLDMO_DEPENDENCY_TYPE = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) As QueryResults2
        Dim objQueryResults As QueryResults2
        Try
            SQLDMO_ConnectToServer()
            If Not (IsNothing(m_objSQLDMODatabase)) Then
                If (enmSQLDMODependencyType = SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents) Then
                    '   Simply retrieve the UDDT objects which are dependant on
                    '   the Default being requested.
                    objQueryResults = Nothing
                Else
                    ' Datatype rows carry the literal 4096, which
                    ' MapSQLDMOObjectTypeToRelationshipsShapeType maps to USER_DATATYPE through
                    ' SQLDMO_OBJECT_TYPE_CORRECTED; table rows get the computed power-of-two type.
                    objQueryResults = m_objSQLDMODatabase.ExecuteWithResults("" & _
                                                            "DECLARE @tmpTable table " & _
                                                            " ( oType int, oName varchar(500), oOwner varchar(500) )" & _
                                                            " INSERT INTO @tmpTable " & _
                                                            " select 4096 As ObjectType," & _
                                                            "	st.name As ObjectName, " & _
                                                            "	user_name(st.uid) As ObjectOwner " & _
                                                            " FROM dbo.sysobjects so " & _
                                                            " INNER JOIN dbo.systypes st on st.tdefault = so.id " & _
                                                            " where OBJECTPROPERTY(so.id, N'IsDefault') = 1 " & _
                                                            " and so.name = '" & Replace(szName, "'", "''") & "' and USER_NAME(so.uid) = '" & Replace(szOwner, "'", "''") & "'" & _
                                                            " INSERT INTO @tmpTable" & _
                                                            " SELECT power(2, o.sysstat & 0x0f) As ObjectType, " & _
                                                            " object_name(c.id), user_name(o.uid) " & _
                                                            " from dbo.sysobjects o, dbo.syscolumns c " & _
                                                            " INNER JOIN dbo.sysobjects so ON c.cdefault = so.id and so.name = '" & Replace(szName, "'", "''") & "' and USER_NAME(so.uid) = '" & Replace(szOwner, "'", "''") & "'" & _
                                                            " where o.id = c.id and " & _
                                                            " OBJECTPROPERTY(o.id, N'IsUserTable') = 1" & _
                                                            " SELECT * FROM @tmpTable")
                End If
            End If
            ' Nothing when no database is selected or the Parents direction was asked for.
            Default_GetDependencies = objQueryResults
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Default_GetDependencies", "for database " & Me.DatabaseName)
        End Try
    End Function

    ''' <summary>
    ''' Returns T-SQL for one object found by name, owner and DBOBJECT_TYPE. With bGenerateSimple
    ''' (the default) most types return the stored Text, while tables and datatypes are scripted
    ''' with default flags; otherwise the script uses the computed flags.
    ''' </summary>
    Public Function GetObjectTSQLScript(ByVal szObjectName As String, _
                                        ByVal szObjectOwner As String, _
                                        ByVal enmObjectType As DBOBJECT_TYPE, _
                                        Optional ByVal bGenerateFull As Boolean = True, _
                                        Optional ByVal bGenerateSimple As Boolean = True, _
                                        Optional ByVal enmUserDefiniedFlags As SQLDMO_SCRIPT_TYPE = 0) As String
        Dim bNoOption As Boolean = True
        Dim enmScriptFlags As SQLDMO_SCRIPT_TYPE
        Dim objUDDT As UserDefinedDatatype2
        Dim objDefault As Default2
        Dim objUDF As UserDefinedFunction
        Dim objRule As Rule2
        Dim objSP As StoredProcedure2
        Dim objTable As Table2
        Dim objTrigger As Trigger2
        Dim objView As View2
        Dim szTSQLScript As String

        Try
            ' Zero means the caller gave no flags: start from the default flags and, when
            ' bGenerateFull is True, add drops, indexes, all DRI constraints and foreign keys.
            ' Non-zero flags are used as given and bGenerateFull is ignored.
            If (enmUserDefiniedFlags = 0) Then
                enmScriptFlags = SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default
                If (bGenerateFull) Then
                    enmScriptFlags = enmScriptFlags Or SQLDMO_SCRIPT_TYPE.SQLDMOScript_Drops
                    enmScriptFlags = enmScriptFlags Or SQLDMO_SCRIPT_TYPE.SQLDMOScript_Indexes
                    enmScriptFlags = enmScriptFlags Or SQLDMO_SCRIPT_TYPE.SQLDMOScript_DRI_AllConstraints
                    enmScriptFlags = enmScriptFlags Or SQLDMO_SCRIPT_TYPE.SQLDMOScript_DRI_ForeignKeys
                End If
            Else
                enmScriptFlags = enmUserDefiniedFlags
            End If
            '   Select Case on Type
            Select Case enmObjectType
                '   ------------------------------------
                Case DBOBJECT_TYPE.DBOBJECT_TABLE
                    '   Table
                    objTable = SQLDMODatabase.Tables.Item(szObjectName, szObjectOwner)
                    ' Tables have no Text, so even the simple form is a generated script with
                    ' default flags.
                    If (bGenerateSimple) Then
                        szTSQLScript = objTable.Script(SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                    Else
                        szTSQLScript = objTable.Script(enmScriptFlags)
                    End If
                    objTable = Nothing

                    '   ------------------------------------
                Case DBOBJECT_TYPE.DBOBJECT_VIEW
                    '   View
                    objView = SQLDMODatabase.Views.Item(szObjectName, szObjectOwner)
                    If (bGenerateSimple) Then
                        szTSQLScript = objView.Text
                    Else
                        szTSQLScript = objView.Script(enmScriptFlags)
                    End If
                    objView = Nothing

                    '   ------------------------------------
                Case DBOBJECT_TYPE.DBOBJECT_STOREDPROCEDURE
                    '   Stored Procedure
                    objSP = SQLDMODatabase.StoredProcedures.Item(szObjectName, szObjectOwner)
                    ' The encrypted check comes before bGenerateSimple, so an encrypted procedure
                    ' returns only this message whatever the options.
                    If (objSP.Encrypted = True) Then
                        szTSQLScript = "This stored procedure is encrypted and cannot be scripted."
                    ElseIf (bGenerateSimple) Then
                        szTSQLScript = objSP.Text
                    Else
                        szTSQLScript = objSP.Script(enmScriptFlags)
                    End If
                    objSP = Nothing

                    '   ------------------------------------
                Case DBOBJECT_TYPE.DBOBJECT_TRIGGER
                    '   Trigger
                    Dim szParentName As String = ""
                    Dim szParentOwner As String = ""
                    ' The parent is first treated as a table; if that lookup or the trigger lookup
                    ' throws, as for a trigger on a view, the Catch retries through the Views
                    ' collection with the same names.
                    Try
                        Call Trigger_GetParentNameAndOwner(szObjectName, szObjectOwner, szParentName, szParentOwner)
                        '   This Trigger is associated to a Table
                        objTable = SQLDMODatabase.Tables.Item(szParentName, szParentOwner)
                        objTrigger = objTable.Triggers.Item(szObjectName, szObjectOwner)
                    Catch objException As Exception
                        objView = SQLDMODatabase.Views.Item(szParentName, szParentOwner)
                        objTrigger = objView.Triggers.Item(szObjectName, szObjectOwner)
                    End Try
                    If (bGenerateSimple) Then
                        szTSQLScript = objTrigger.Text
                    Else
                        szTSQLScript = objTrigger.Script(enmScriptFlags)
                    End If
                    objTrigger = Nothing
                    objTable = Nothing

                    '   ------------------------------------
                Case DBOBJECT_TYPE.DBOBJECT_FUNCTION
                    '   Function
                    objUDF = SQLDMODatabase.UserDefinedFunctions.Item(szObjectName, szObjectOwner)
                    If (bGenerateSimple) Then
                        szTSQLScript = objUDF.Text
                    Else
                        szTSQLScript = objUDF.Script(enmScriptFlags)
                    End If
                    objUDF = Nothing

                    '   ------------------------------------
                Case DBOBJECT_TYPE.DBOBJECT_DATATYPE
                    '   UDDT
                    objUDDT = SQLDMODatabase.UserDefinedDatatypes.Item(szObjectName, szObjectOwner)
                    If (bGenerateSimple) Then
                        ' Datatypes have no Text either, so the simple form is a default-flag
                        ' script, as for tables.
                        szTSQLScript = objUDDT.Script(SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                    Else
                        szTSQLScript = objUDDT.Script(enmScriptFlags)
                    End If
                    objUDDT = Nothing

                    '   ------------------------------------
                Case DBOBJECT_TYPE.DBOBJECT_RULE
                    '   Rule
                    objRule = SQLDMODatabase.Rules.Item(szObjectName, szObjectOwner)
                    If (bGenerateSimple) Then
                        szTSQLScript = objRule.Text
                    Else
                        szTSQLScript = objRule.Script(enmScriptFlags)
                    End If
                    objUDDT = Nothing

                    '   ------------------------------------
                Case DBOBJECT_TYPE.DBOBJECT_DEFAULT
                    '   Default
                    objDefault = SQLDMODatabase.Defaults.Item(szObjectName, szObjectOwner)
                    If (bGenerateSimple) Then
                        szTSQLScript = objDefault.Text
                    Else
                        szTSQLScript = objDefault.Script(enmScriptFlags)
                    End If
                    objUDDT = Nothing

                    '   ------------------------------------
                Case Else
                    ' Any DBOBJECT_TYPE value without a branch is reported here rather than
                    ' returning an empty script.
                    Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetDatabaseObjectTSQLScript", "Scripting for this object type not yet implemented.")
            End Select
            GetObjectTSQLScript = szTSQLScript
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetObjectTSQLScript", "")
        End Try
    End Function
#End Region

    ''' <summary>
    ''' The body is empty, so calling it leaves the passed node as it was.
    ''' </summary>
    Public Overloads Sub TreeView_Populate(ByRef objNode As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements ITreeViewNodeContainable.TreeView_Populate
    End Sub

#Region "Constructors"
    ''' <summary>
    ''' An empty login, the default, makes later connections use integrated security; nothing
    ''' connects until a method calls SQLDMO_ConnectToServer.
    ''' </summary>
    Public Sub New(ByVal szDBServer As String, Optional ByVal szLogin As String = "", Optional ByVal szPassword As String = "")
        Try
            '   class constructor code
            ServerName = szDBServer
            m_szDBLogin = szLogin
            m_szDBPassword = szPassword
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
        End Try
    End Sub
    ''' <summary>
    ''' Leaves ServerName and the login unset, so they must be assigned before any connecting method
    ''' is called.
    ''' </summary>
    Public Sub New()
        Try
            '   class constructor code
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
        End Try
    End Sub
#End Region

#Region " Destructors "
    ''' <summary>
    ''' Only suppresses finalization; it does not disconnect, so SQLDMO_DisconnectFromServer has to
    ''' be called separately to close the server connection.
    ''' </summary>
    Overloads Sub Dispose() Implements IDisposable.Dispose
        Try
            GC.SuppressFinalize(Me)
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "Dispose", "")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Maps a tree-node type to the diagram shape for the same kind of object; any node type
    ''' without a case, including DATABASE, maps to UNKNOWN.
    ''' </summary>
    Function MapTreeviewObjectTypeToRelationshipsShapeType(ByVal enmObjectType As TREEVIEW_NODE_TYPE) As Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE
        Try
            Select Case enmObjectType
                Case TREEVIEW_NODE_TYPE.TABLE
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_TABLE
                Case TREEVIEW_NODE_TYPE.VIEW
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_VIEW
                Case TREEVIEW_NODE_TYPE.STORED_PROCEDURE
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_STOREDPROCEDURE
                Case TREEVIEW_NODE_TYPE.FUNCTION
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_FUNCTION
                Case TREEVIEW_NODE_TYPE.TRIGGER
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_TRIGGER
                Case TREEVIEW_NODE_TYPE.DATATYPE
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_DATATYPE
                Case TREEVIEW_NODE_TYPE.RULE
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_RULE
                Case TREEVIEW_NODE_TYPE.DEFAULT
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_DEFAULT
                Case Else
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.UNKNOWN
            End Select
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "MapTreeviewObjectTypeToRelationshipsShapeType", "")
        End Try
    End Function

    ''' <summary>
    ''' Decides the relationship drawn from object A to object B from their SQLDMO types and, for
    ''' triggers, from the trigger's parent found through objDBManager. Both results come back
    ''' through the ByRef arguments.
    ''' </summary>
    Public Sub MapSQLDMOObjectTypeToRelationshipTypes(ByVal enmObjectASQLDMOType As SQLDMO_OBJECT_TYPE, _
                                                        ByVal enmObjectBSQLDMOType As SQLDMO_OBJECT_TYPE, _
                                                        ByVal szObjectA_Name As String, _
                                                        ByVal szObjectA_Owner As String, _
                                                        ByVal szObjectB_Name As String, _
                                                        ByVal szObjectB_Owner As String, _
                                                        ByVal objDBManager As DBManager, _
                                                        ByRef enmRelationshipType As Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE, _
                                                        ByRef enmStereotype As Diagrams.ERM.RelationshipsLine.STEREOTYPE_TYPE)
        Dim szTriggerParentName As String
        Dim szTriggerParentOwner As String
        Try
            ' Stereotype is NONE for every pair except table to table, which is set below.
            enmStereotype = Diagrams.ERM.RelationshipsLine.STEREOTYPE_TYPE.NONE
            '   A -> B
            Select Case enmObjectASQLDMOType
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_UserTable
                    Select Case enmObjectBSQLDMOType
                        ' Table to table is treated as a key constraint with the primary-key
                        ' stereotype.
                        Case SQLDMO_OBJECT_TYPE.SQLDMOObj_UserTable
                            enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.CONSTRAINT
                            enmStereotype = Diagrams.ERM.RelationshipsLine.STEREOTYPE_TYPE.CONSTRAINT_PK
                        Case SQLDMO_OBJECT_TYPE.SQLDMOObj_Trigger
                            ' A table fires a trigger only if it is that trigger's parent; for a
                            ' trigger on table X, X gives FIRES while any other table gives
                            ' DEPENDS.
                            objDBManager.Trigger_GetParentNameAndOwner(szObjectB_Name, szObjectB_Owner, szTriggerParentName, szTriggerParentOwner)
                            If (szObjectA_Name = szTriggerParentName) AndAlso (szObjectA_Owner = szTriggerParentOwner) Then
                                enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.FIRES
                            Else
                                enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                            End If
                        Case Else
                            enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                    End Select
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_View
                    ' DEPENDS is set first, so every B type other than a trigger keeps it.
                    enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                    Select Case enmObjectBSQLDMOType
                        Case SQLDMO_OBJECT_TYPE.SQLDMOObj_Trigger
                            objDBManager.Trigger_GetParentNameAndOwner(szObjectB_Name, szObjectB_Owner, szTriggerParentName, szTriggerParentOwner)
                            If (szObjectA_Name = szTriggerParentName) AndAlso (szObjectA_Owner = szTriggerParentOwner) Then
                                enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.FIRES
                            Else
                                enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                            End If
                    End Select
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_StoredProcedure
                    Select Case enmObjectBSQLDMOType
                        ' Calls from a procedure to another procedure or function are drawn as
                        ' EXECUTES; anything else it touches is DEPENDS.
                        Case SQLDMO_OBJECT_TYPE.SQLDMOObj_StoredProcedure, SQLDMO_OBJECT_TYPE.SQLDMOObj_UserDefinedFunction
                            enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.EXECUTES
                        Case Else
                            enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                    End Select
                ' Matched through the corrected enum value 1, the same value
                ' MapSQLDMOObjectTypeToRelationshipsShapeType uses for functions.
                Case SQLDMO_OBJECT_TYPE_CORRECTED.SQLDMOObj_UserDefinedFunction
                    Select Case enmObjectBSQLDMOType
                        Case SQLDMO_OBJECT_TYPE.SQLDMOObj_StoredProcedure, SQLDMO_OBJECT_TYPE.SQLDMOObj_UserDefinedFunction
                            enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.EXECUTES
                        Case Else
                            enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                    End Select
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_Trigger
                    Select Case enmObjectBSQLDMOType
                        Case SQLDMO_OBJECT_TYPE.SQLDMOObj_UserTable, SQLDMO_OBJECT_TYPE.SQLDMOObj_SystemTable, SQLDMO_OBJECT_TYPE.SQLDMOObj_View
                            ' The reverse of the table and view cases: the trigger fires from B
                            ' only when B is its parent, otherwise DEPENDS.
                            objDBManager.Trigger_GetParentNameAndOwner(szObjectA_Name, szObjectA_Owner, szTriggerParentName, szTriggerParentOwner)
                            If (szObjectB_Name = szTriggerParentName) AndAlso (szObjectB_Owner = szTriggerParentOwner) Then
                                enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.FIRES
                                Exit Sub
                            Else
                                enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                                Exit Sub
                            End If
                        Case SQLDMO_OBJECT_TYPE.SQLDMOObj_StoredProcedure, SQLDMO_OBJECT_TYPE.SQLDMOObj_UserDefinedFunction
                            enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.EXECUTES
                        Case Else
                            enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                    End Select
                ' Datatypes, rules and defaults always give DEPENDS, whatever B is.
                Case SQLDMO_OBJECT_TYPE_CORRECTED.SQLDMOObj_UserDefinedDatatype
                    enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_Rule
                    enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_Default
                    enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
                Case Else
                    '   Dead Code Should Never Reach Here!!!
                    enmRelationshipType = Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE.DEPENDS
            End Select
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "MapSQLDMOObjectTypeToRelationshipTypes", "")
        End Try
    End Sub

    '   As the label says this converts the SQLDMO enum SQLDMO_OBJECT_TYPE to a 
    '   value of Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE
    Function MapSQLDMOObjectTypeToRelationshipsShapeType(ByVal enmSQLDMOType As SQLDMO_OBJECT_TYPE) As Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE
        Try
            Select Case enmSQLDMOType
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_UserTable                              '   = &H8&
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_TABLE
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_View                                   '   = &H4&
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_VIEW
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_StoredProcedure                        '   = &H10&
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_STOREDPROCEDURE
                ' Functions and datatypes are matched through SQLDMO_OBJECT_TYPE_CORRECTED, so
                ' rows typed 1 or 4096, such as the datatype rows of the Rule and Default
                ' dependency queries, get FUNCTION and DATATYPE shapes.
                Case SQLDMO_OBJECT_TYPE_CORRECTED.SQLDMOObj_UserDefinedFunction          '   = &H1&
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_FUNCTION
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_Trigger                                '   = &H100
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_TRIGGER
                Case SQLDMO_OBJECT_TYPE_CORRECTED.SQLDMOObj_UserDefinedDatatype          '   = &H1000& ONLY IN SQL7 & SQL2000
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_DATATYPE
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_Rule                                   '   = &H80&
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_RULE
                Case SQLDMO_OBJECT_TYPE.SQLDMOObj_Default                                '   = &H40&
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_DEFAULT
                ' Any other value, including a sysstat-derived type with no case here, maps to
                ' UNKNOWN.
                Case Else
                    Return Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.UNKNOWN
            End Select
        Catch objException As Exception
            Call ErrorHandlerHelper.RaiseError(CLASS_NAME, "MapSQLDMOObjectTypeToRelationshipsShapeType", "")
        End Try
    End Function

End Class
End Namespace
