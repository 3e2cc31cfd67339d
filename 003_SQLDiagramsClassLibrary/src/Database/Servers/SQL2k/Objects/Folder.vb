' Builds the children of a SQL Server object-browser folder node in an Infragistics UltraWinTree,
' and the folder's NodeType decides what gets listed. A database-list folder adds one node per
' database. Under each database node it adds a Diagrams folder and eight object-type folders, each
' a new Folder sharing one DBManager opened on that database, and the object-type folders get a
' "FAKE" placeholder child so they can be expanded and filled later. The other folder types list
' tables, views, stored procedures, triggers, functions, user-defined data types, rules, defaults
' or project diagrams as leaf nodes whose Tag is a TreeViewNodeContainer holding a wrapper object.
' When the node's container says its children are not yet populated, the node is cleared and
' filled from scratch. Otherwise existing nodes are kept, missing ones are inserted beside their
' neighbours, and nodes whose items are gone are removed, all matched by keys from CreateNodeKey.
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTree

Imports SQLDMO

Namespace Database.Servers.SQL2k.Objects
    ''' <summary>
    ''' Folder stands for one category of database objects in the tree. Its NodeType picks which
    ''' list TreeView_Populate fetches, and the DBManager given to the constructor picks the server
    ''' and database to fetch it from. Instances are created by TreeView_Populate itself and stored
    ''' as the ContainedObject of a folder node's container.
    ''' </summary>
    Public Class Folder
        Inherits [Object]
        Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable

#Region " Class Level Variables "
        ''' <summary>
        ''' Passed to ErrorHandlerHelper.RaiseError by every Catch in this class, together with the
        ''' method name, to identify where an error arose.
        ''' </summary>
        Private Const CLASS_NAME As String = "SQL2k.Objects.Folder"
#End Region

#Region " Class Level Constants "
#End Region

#Region " Public Properties "
        ''' <summary>
        ''' Backing field for NodeType, kept as the enum while the interface property below exposes
        ''' it as Integer.
        ''' </summary>
        Private m_enmNodeType As TREEVIEW_NODE_TYPE
        ''' <summary>
        ''' The Integer form satisfies ITreeViewNodeContainable; TreeView_Populate picks its branch
        ''' by comparing this value against TREEVIEW_NODE_TYPE members.
        ''' </summary>
        Public Property NodeType() As Integer Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable.NodeType
            Get
                Return CInt(m_enmNodeType)
            End Get
            Set(ByVal Value As Integer)
                ' CType to an enum does not check the range, so any Integer is accepted. A value
                ' that matches no Case in TreeView_Populate makes that method add and remove
                ' nothing after its clearing step.
                m_enmNodeType = CType(Value, TREEVIEW_NODE_TYPE)
            End Set
        End Property

#End Region

#Region " Public Methods "


        ''' <summary>
        ''' Hands the manager to the base class; TreeView_Populate later reads the server name,
        ''' database name, login and password through Me.DBManager. Folders built in the database
        ''' branch are all passed the same objDBManager variable, so they share one manager per
        ''' database.
        ''' </summary>
        Public Sub New(ByRef objDBManager As DBManager, ByVal enmNodeType As TREEVIEW_NODE_TYPE)
            MyBase.New(objDBManager)
            Try
                ' Set through the property so the value is stored the same way as when the
                ' interface sets it.
                NodeType = enmNodeType
            Catch
                ' A failure here is reported under the name "New" with an empty detail string.
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
            End Try
        End Sub
        ''' <summary>
        ''' Builds the key that identifies a node within its parent's Nodes collection: server,
        ''' database, owner and name, joined by dots. For example, server "SRV", database "Sales",
        ''' owner "dbo" and name "Orders" give "SRV.Sales.dbo.Orders", while diagrams pass an empty
        ''' owner, giving "SRV.Sales..Orders". The removal passes rebuild these keys and compare
        ''' them to existing node keys, so every call for a given kind of item must pass the same
        ''' arguments in the same order.
        ''' </summary>
        Private Function CreateNodeKey(ByVal szName As String, ByVal szOwner As String, ByVal szDatabase As String, ByVal szServer As String) As String
            Try
                ' The joined string is turned into a Char array, which Visual Basic widens back to
                ' a String for the return type, so the key text is the dotted string itself.
                Return (szServer & "." & szDatabase & "." & szOwner & "." & szName).ToCharArray
            Catch
                ' If RaiseError returns instead of throwing, the function ends without a Return
                ' and its result is Nothing.
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "CreateNodeKey", "")
            End Try
        End Function
        ''' <summary>
        ''' Fills objRootNode, the tree node this folder belongs to, with child nodes for the items
        ''' of this folder's NodeType. The container in objRootNode.Tag decides the mode. With
        ''' HasPopulatedChildren False the node is cleared and every item is added. Otherwise only
        ''' items whose key is not yet present are added, and a final pass removes children whose
        ''' key matches no current item. Every child added here gets a new TreeViewNodeContainer
        ''' with HasPopulatedChildren False, so each starts out unpopulated.
        ''' </summary>
        Public Sub TreeView_Populate(ByRef objRootNode As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable.TreeView_Populate
            Dim szNodeKey As String
            ' Index in objRootNode.Nodes of the node for the last item processed, or -1 before any
            ' item or when IndexOf finds no node with that key. In incremental mode a missing item
            ' is inserted just after this position, so new nodes land next to the item that
            ' preceded them in the fetched list.
            Dim iNewNodeLocation As Integer = -1
            ' True means clear and build from scratch; False means reconcile against the nodes
            ' already present.
            Dim blnPopulateAllFoldersChildren As Boolean
            Try
                ' A Nothing root node leaves everything untouched and the method simply returns.
                If IsNothing(objRootNode) = False Then

                    Dim objNode As UltraTreeNode
                    Dim objFolderNode As UltraTreeNode
                    ' The Tag must hold a TreeViewNodeContainer; any other type makes CType throw
                    ' into the outer Catch. A Nothing Tag gives Nothing here, which falls to the
                    ' incremental branch without clearing.
                    Dim objTreeViewNodeContainer As SQLDiagrams_Class_Library.GUI.TreeViewNodeContainer = CType(objRootNode.Tag, SQLDiagrams_Class_Library.GUI.TreeViewNodeContainer)

                    'If the root level has no children, clear it, this will remove the -'s from the 
                    'expanded icons
                    If IsNothing(objTreeViewNodeContainer) = False AndAlso objTreeViewNodeContainer.HasPopulatedChildren = False Then
                        ' Clearing also removes any "FAKE" placeholder child that made the node
                        ' expandable. This method never sets HasPopulatedChildren to True on the
                        ' root's container, so whether a later call rebuilds or reconciles depends
                        ' on code outside it.
                        objRootNode.Nodes.Clear()
                        blnPopulateAllFoldersChildren = True
                    Else
                        ' Incremental mode: existing children, with their own containers and any
                        ' subtrees already built under them, are kept as they are.
                        blnPopulateAllFoldersChildren = False
                    End If

                    Dim objDBManager2 As DBManager
                    Dim objDBManager As DBManager
                    Dim objDiagramNode As UltraTreeNode
                    Dim objFolder As Folder
                    Dim objDatabases As SQLDMO.Databases
                    Dim objDatabase As SQLDMO.Database2
                    Dim objTables As SQLDMO.Tables
                    Dim objTable As SQLDMO.Table2
                    Dim objTable2 As Table
                    Dim objViews As SQLDMO.Views
                    Dim objView As SQLDMO.View2
                    Dim objView2 As View
                    Dim objStoredProcedures As SQLDMO.StoredProcedures
                    Dim objStoredProcedure As SQLDMO.StoredProcedure2
                    Dim objStoredProcedure2 As StoredProcedure
                    Dim iCounter As Integer
                    Dim intRowCount As Integer
                    Dim objTriggers As SQLDMO.QueryResults2
                    Dim objTrigger As Trigger
                    Dim objFunctions As SQLDMO.UserDefinedFunctions
                    Dim objFunction As SQLDMO.UserDefinedFunction
                    Dim objFunction2 As [Function]
                    Dim objDataTypes As SQLDMO.UserDefinedDatatypes
                    Dim objDataType As SQLDMO.UserDefinedDatatype2
                    Dim objDataType2 As DataType
                    Dim objRules As SQLDMO.Rules
                    Dim objRule As SQLDMO.Rule2
                    Dim objRule2 As Rule
                    Dim objDefaults As SQLDMO.Defaults
                    Dim objDefault As SQLDMO.Default2
                    Dim objDefault2 As [Default]

                    Dim objDiagramRow As dsSQLDProject.DatabaseDiagramRow
                    Dim objDiagramDataSet As SQLDiagrams_Class_Library.General.Project
                    Dim objDiagramDBManager As DBManager

                    ' Each Case fetches one kind of list from Me.DBManager and builds nodes from
                    ' it. There is no Case Else, so an unmatched NodeType adds and removes
                    ' nothing.
                    Select Case NodeType

                        Case TREEVIEW_NODE_TYPE.FOLDER_DATABASES

                            ' Lists the databases known to the server this folder's manager is
                            ' connected to; what the True argument selects is defined by
                            ' DBManager. A Nothing result skips the whole branch, leaving the node
                            ' as it was after the optional clear.
                            objDatabases = Me.DBManager.GetDatabasesList(True)
                            If IsNothing(objDatabases) = False Then
                                For Each objDatabase In objDatabases

                                    ' Database nodes are keyed by the database's own name and
                                    ' owner plus this folder's DatabaseName and ServerName. For
                                    ' example, a folder manager on database "master" of server
                                    ' "SRV" gives "SRV.master.dbo.Sales" for database Sales owned
                                    ' by dbo.
                                    szNodeKey = CreateNodeKey(objDatabase.Name, objDatabase.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)

                                    ' Adds the database when building from scratch, or when no
                                    ' child with this key exists yet. Existing database nodes are
                                    ' left alone, together with the folders already built under
                                    ' them.
                                    If blnPopulateAllFoldersChildren = True OrElse (blnPopulateAllFoldersChildren = False AndAlso objRootNode.Nodes.Exists(szNodeKey) = False) Then

                                        objDBManager2 = New DBManager(Me.DBManager.ServerName, Me.DBManager.Login, Me.DBManager.Password)
                                        objDBManager2.ConnectToDatabaseByName(objDatabase.Name.ToString)

                                        ' A fresh manager is opened on the selected database with
                                        ' the parent's server, login and password, so every folder
                                        ' under this database queries that database rather than
                                        ' the parent's.
                                        objDBManager = New DBManager(Me.DBManager.ServerName, Me.DBManager.Login, Me.DBManager.Password)
                                        objDBManager.ConnectToDatabaseByName(objDatabase.Name.ToString)

                                        ' Database nodes are always appended in list order; the
                                        ' insert-after-neighbour logic of the other branches is
                                        ' not used here.
                                        objNode = objRootNode.Nodes.Add(szNodeKey, objDatabase.Name)

                                        With objNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.DATABASE)

                                            ' The database node's container is typed
                                            ' SERVER_DATABASE and holds the DBManager itself
                                            ' rather than a Folder, so code reading this container
                                            ' gets the database's manager directly.
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_DATABASE, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objDBManager
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        ' Every folder below is a new Folder on the same
                                        ' objDBManager, differing only in NodeType. That NodeType
                                        ' later selects the matching Case when the folder's own
                                        ' node is passed to TreeView_Populate.
                                        objFolder = New Folder(objDBManager, TREEVIEW_NODE_TYPE.FOLDER_DIAGRAMS)
                                        ' The outer Diagrams node gets no FAKE child; only the
                                        ' nested Diagrams node added below carries the
                                        ' placeholder. Like every folder node here, it is added
                                        ' with an empty key rather than a CreateNodeKey value.
                                        objDiagramNode = objNode.Nodes.Add("", "Diagrams")
                                        With objDiagramNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.DIAGRAMS_GROUP)

                                            'Folder containers always populate their children
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objFolder
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objFolder = Nothing

                                        ' A second Diagrams folder is nested inside the first,
                                        ' with the same manager and the FOLDER_DIAGRAMS type, and
                                        ' a container typed SERVER_USERDEFINED.
                                        objFolder = New Folder(objDBManager, TREEVIEW_NODE_TYPE.FOLDER_DIAGRAMS)
                                        objFolderNode = objDiagramNode.Nodes.Add("", "Diagrams")
                                        With objFolderNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.DIAGRAMS_GROUP)

                                            'Folder containers always populate their children
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objFolder
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        ' objFolderNode still refers to the nested Diagrams node,
                                        ' so the placeholder added next goes under that node and
                                        ' not under the outer one.
                                        objFolder = Nothing

                                        ''THIS ADDS A DUMMY CHILD NODE. ONCE IT GETS EXPANDED, THIS FAKE NODE WILL 
                                        ''RECEIVE A BEFOREEXPAND EVENT, AND CLEAR IT ITSELF AND REPOPULATE
                                        '(So folders are populated on demand.  this saves allot of load time for big apps)
                                        objFolderNode.Nodes.Add("", "FAKE")


                                        ' Tables folder, shown with the TABLES_GROUP icon and
                                        ' later filled with non-system tables. The same block
                                        ' repeats for views, stored procedures, functions,
                                        ' triggers, data types, rules and defaults, each with its
                                        ' own NodeType, caption and icon, and each followed by a
                                        ' FAKE child.
                                        objFolder = New Folder(objDBManager, TREEVIEW_NODE_TYPE.FOLDER_TABLES)
                                        objFolderNode = objNode.Nodes.Add("", "Tables")
                                        With objFolderNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.TABLES_GROUP)

                                            'Folder containers always populate their children
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objFolder
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        ' Without this placeholder the folder would show no
                                        ' expander. When the folder is first populated with
                                        ' HasPopulatedChildren False, the clear at the start of
                                        ' TreeView_Populate removes it before real children are
                                        ' added.
                                        objFolderNode.Nodes.Add("", "FAKE")

                                        objFolder = Nothing
                                        objFolderNode = Nothing

                                        ' Views folder, filled later by the FOLDER_VIEWS Case with
                                        ' non-system views.
                                        objFolder = New Folder(objDBManager, TREEVIEW_NODE_TYPE.FOLDER_VIEWS)
                                        objFolderNode = objNode.Nodes.Add("", "Views")
                                        With objFolderNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.VIEWS_GROUP)
                                            'Folder containers always populate their children
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objFolder
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objFolderNode.Nodes.Add("", "FAKE")

                                        objFolder = Nothing
                                        objFolderNode = Nothing

                                        ' Stored Procedures folder, filled later by the
                                        ' FOLDER_STOREDPROCEDURES Case with non-system procedures.
                                        objFolder = New Folder(objDBManager, TREEVIEW_NODE_TYPE.FOLDER_STOREDPROCEDURES)
                                        objFolderNode = objNode.Nodes.Add("", "Stored Procedures")
                                        With objFolderNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.STOREDPROCEDUERES_GROUP)
                                            'Folder containers always populate their children
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objFolder
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objFolderNode.Nodes.Add("", "FAKE")

                                        objFolder = Nothing
                                        objFolderNode = Nothing

                                        ' Functions folder, filled later by the FOLDER_FUNCTIONS
                                        ' Case with non-system user-defined functions.
                                        objFolder = New Folder(objDBManager, TREEVIEW_NODE_TYPE.FOLDER_FUNCTIONS)
                                        objFolderNode = objNode.Nodes.Add("", "Functions")
                                        With objFolderNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.FUNCTIONS_GROUP)
                                            'Folder containers always populate their children
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objFolder
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objFolderNode.Nodes.Add("", "FAKE")

                                        objFolder = Nothing
                                        objFolderNode = Nothing

                                        ' Triggers folder. Its Case reads rows from a query result
                                        ' instead of walking a SQLDMO collection.
                                        objFolder = New Folder(objDBManager, TREEVIEW_NODE_TYPE.FOLDER_TRIGGERS)
                                        objFolderNode = objNode.Nodes.Add("", "Triggers")
                                        With objFolderNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.TRIGGERS_GROUP)
                                            'Folder containers always populate their children
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objFolder
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objFolderNode.Nodes.Add("", "FAKE")

                                        objFolder = Nothing
                                        objFolderNode = Nothing

                                        ' Data Types folder. Its Case lists user-defined data
                                        ' types without a system-object filter.
                                        objFolder = New Folder(objDBManager, TREEVIEW_NODE_TYPE.FOLDER_DATATYPES)
                                        objFolderNode = objNode.Nodes.Add("", "Data Types")
                                        With objFolderNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.USERDEFINED_DATATYPE_GROUP)
                                            'Folder containers always populate their children
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objFolder
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objFolderNode.Nodes.Add("", "FAKE")

                                        objFolder = Nothing
                                        objFolderNode = Nothing

                                        ' Rules folder, filled later by the FOLDER_RULES Case
                                        ' without a system-object filter.
                                        objFolder = New Folder(objDBManager, TREEVIEW_NODE_TYPE.FOLDER_RULES)
                                        objFolderNode = objNode.Nodes.Add("", "Rules")
                                        With objFolderNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.RULES_GROUP)
                                            'Folder containers always populate their children
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objFolder
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objFolderNode.Nodes.Add("", "FAKE")

                                        objFolder = Nothing
                                        objFolderNode = Nothing

                                        ' Defaults folder, filled later by the FOLDER_DEFAULTS
                                        ' Case without a system-object filter.
                                        objFolder = New Folder(objDBManager, TREEVIEW_NODE_TYPE.FOLDER_DEFAULTS)
                                        objFolderNode = objNode.Nodes.Add("", "Defaults")
                                        With objFolderNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.DEFAULTS_GROUP)
                                            'Folder containers always populate their children
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objFolder
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objFolderNode.Nodes.Add("", "FAKE")

                                        objFolder = Nothing
                                        objFolderNode = Nothing

                                    End If
                                Next


                                ' Removal pass, run only when reconciling: a database node whose
                                ' key matches no database in the fresh list is removed. The keys
                                ' are rebuilt exactly as in the add loop so that the comparison
                                ' lines up; each node is checked against every database, so the
                                ' cost grows with nodes times databases.
                                If blnPopulateAllFoldersChildren = False Then
                                    For Each objNode In objRootNode.Nodes
                                        For Each objDatabase In objDatabases
                                            szNodeKey = CreateNodeKey(objDatabase.Name, objDatabase.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)
                                            ' A match means the database still exists, so its node
                                            ' and everything under it stay.
                                            If szNodeKey = objNode.Key Then
                                                ' GoTo jumps to the label at the end of the outer
                                                ' loop body, skipping the Remove for a node that
                                                ' still has a match.
                                                GoTo SKIP_NODE_DATABASE_NODE
                                            End If
                                        Next
                                        'Doesn't exist. Delete it.
                                        objNode.Remove()
SKIP_NODE_DATABASE_NODE:
                                    Next
                                End If


                                ' Local references are released. The last manager and folders
                                ' remain reachable through the node containers that hold them.
                                objDBManager = Nothing
                                objDBManager2 = Nothing
                                objDatabase = Nothing
                                objDatabases = Nothing
                                objFolder = Nothing
                                objNode = Nothing
                                objFolderNode = Nothing
                                objDiagramNode = Nothing
                            End If

                        ' Tables folder: lists the tables of the database this folder's manager is
                        ' connected to and reconciles them with the existing child nodes.
                        Case TREEVIEW_NODE_TYPE.FOLDER_TABLES
                            'get the tables for the schema, exclude the system tables
                            objTables = Me.DBManager.GetTablesList(True)
                            ' A Nothing list skips both the add pass and the removal pass, so
                            ' existing table nodes stay unchanged.
                            If IsNothing(objTables) = False Then
                                For Each objTable In objTables

                                    ' System tables never get nodes. The anchor index is also
                                    ' updated only inside this check, so insert positions follow
                                    ' the previous user table.
                                    If objTable.SystemObject = False Then

                                        ' Tables are keyed by name and owner, for example
                                        ' "SRV.Sales.dbo.Orders" with node text "Orders (dbo)", so
                                        ' the same table name under two owners gives two distinct
                                        ' nodes.
                                        szNodeKey = CreateNodeKey(objTable.Name, objTable.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)

                                        If blnPopulateAllFoldersChildren = True OrElse (blnPopulateAllFoldersChildren = False AndAlso objRootNode.Nodes.Exists(szNodeKey) = False) Then

                                            ' The Table wrapper gets this folder's manager and the
                                            ' table's name and owner; it becomes the node's
                                            ' contained object.
                                            objTable2 = New Table(Me.DBManager, objTable.Name, objTable.Owner)

                                            ' Appends when building from scratch, or when there is
                                            ' no known previous node: the first item, or a
                                            ' previous key that IndexOf did not find.
                                            If blnPopulateAllFoldersChildren = True OrElse iNewNodeLocation = -1 Then
                                                objNode = objRootNode.Nodes.Add(szNodeKey, objTable.Name & " (" & objTable.Owner & ")")
                                            Else
                                                Try
                                                    ' Takes the node after the previous item's node and
                                                    ' inserts at its index, placing the new node right
                                                    ' after the previous one. Example: children A(0) and
                                                    ' C(1), fetched list A, B, C. A exists, so the
                                                    ' anchor becomes 0. B is missing,
                                                    ' Nodes(0).NextVisibleNode is C at index 1, so B is
                                                    ' inserted at 1, giving A, B, C.
                                                    iNewNodeLocation = objRootNode.Nodes(iNewNodeLocation).NextVisibleNode.Index
                                                    objNode = objRootNode.Nodes.Insert(iNewNodeLocation, szNodeKey, objTable.Name & " (" & objTable.Owner & ")")
                                                Catch  'Last value was the last one in the collection. thus can't insert in between
                                                    ' When the previous node is the last child,
                                                    ' NextVisibleNode yields nothing and reading Index
                                                    ' throws, so the new node is appended at the end
                                                    ' instead.
                                                    objNode = objRootNode.Nodes.Add(szNodeKey, objTable.Name & " (" & objTable.Owner & ")")
                                                End Try
                                            End If

                                            With objNode
                                                .LeftImages.Add(GUI.TREEVIEW_ICON.TABLE)
                                                objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                                ' Table nodes get containers typed
                                                ' SERVER_USERDEFINED that hold the Table wrapper and
                                                ' start with HasPopulatedChildren False.
                                                .Tag = objTreeViewNodeContainer
                                                With objTreeViewNodeContainer
                                                    .ContainedObject = objTable2
                                                    .HasPopulatedChildren = False
                                                End With
                                                objTreeViewNodeContainer = Nothing
                                            End With

                                            objTable2 = Nothing
                                            objTable = Nothing
                                            objNode = Nothing

                                        End If
                                        ' Records where this item's node now sits, whether it was
                                        ' just added or already existed. IndexOf gives -1 when no
                                        ' node has this key, which sends the next missing item to
                                        ' Add.
                                        iNewNodeLocation = objRootNode.Nodes.IndexOf(szNodeKey)
                                    End If
                                Next

                                ' Removal pass for tables: each child whose key matches no table
                                ' in objTables is removed. The inner loop also visits system
                                ' tables, but none of them has a node, so they never cause a
                                ' match.
                                If blnPopulateAllFoldersChildren = False Then
                                    For Each objNode In objRootNode.Nodes
                                        For Each objTable In objTables
                                            szNodeKey = CreateNodeKey(objTable.Name, objTable.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)
                                            If szNodeKey = objNode.Key Then
                                                GoTo SKIP_TABLE_NODE
                                            End If
                                        Next
                                        'Doesn't exist. Delete it.
                                        objNode.Remove()
SKIP_TABLE_NODE:

                                    Next
                                End If


                                objTables = Nothing
                            End If

                        ' Views folder: the same add, insert-after-neighbour and removal logic as
                        ' tables, using the views list and View wrappers.
                        Case TREEVIEW_NODE_TYPE.FOLDER_VIEWS

                            'get the views for the schema, exclude the system views
                            objViews = Me.DBManager.GetViewsList(True)
                            If IsNothing(objViews) = False Then
                                For Each objView In objViews

                                    ' System views are skipped both for node creation and for
                                    ' position tracking.
                                    If objView.SystemObject = False Then

                                        szNodeKey = CreateNodeKey(objView.Name, objView.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)

                                        If blnPopulateAllFoldersChildren = True OrElse (blnPopulateAllFoldersChildren = False AndAlso objRootNode.Nodes.Exists(szNodeKey) = False) Then

                                            ' The View wrapper receives the folder's manager and
                                            ' the view's name and owner, as the Table wrapper
                                            ' does.
                                            objView2 = New View(Me.DBManager, objView.Name, objView.Owner)

                                            If blnPopulateAllFoldersChildren = True OrElse iNewNodeLocation = -1 Then
                                                objNode = objRootNode.Nodes.Add(szNodeKey, objView.Name & " (" & objView.Owner & ")")
                                            Else
                                                Try
                                                    iNewNodeLocation = objRootNode.Nodes(iNewNodeLocation).NextVisibleNode.Index
                                                    objNode = objRootNode.Nodes.Insert(iNewNodeLocation, szNodeKey, objView.Name & " (" & objView.Owner & ")")
                                                Catch  'Last value was the last one in the collection. thus can't insert in between
                                                    objNode = objRootNode.Nodes.Add(szNodeKey, objView.Name & " (" & objView.Owner & ")")
                                                End Try
                                            End If


                                            With objNode
                                                .LeftImages.Add(GUI.TREEVIEW_ICON.VIEW)
                                                objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                                .Tag = objTreeViewNodeContainer
                                                With objTreeViewNodeContainer
                                                    .ContainedObject = objView2
                                                    .HasPopulatedChildren = False
                                                End With
                                                objTreeViewNodeContainer = Nothing
                                            End With

                                            objView2 = Nothing
                                            objView = Nothing
                                            objNode = Nothing
                                        End If
                                        ' Position is tracked only for non-system views, in line
                                        ' with the filter above.
                                        iNewNodeLocation = objRootNode.Nodes.IndexOf(szNodeKey)
                                    End If
                                Next

                                ' Removal pass: a view node survives only if some fetched view
                                ' rebuilds exactly its key.
                                If blnPopulateAllFoldersChildren = False Then
                                    For Each objNode In objRootNode.Nodes
                                        For Each objView In objViews
                                            szNodeKey = CreateNodeKey(objView.Name, objView.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)
                                            If szNodeKey = objNode.Key Then
                                                GoTo SKIP_VIEW_NODE
                                            End If
                                        Next
                                        'Doesn't exist. Delete it.
                                        objNode.Remove()
SKIP_VIEW_NODE:
                                    Next
                                End If

                                objViews = Nothing
                            End If

                        ' Stored procedures folder: non-system procedures become nodes holding
                        ' StoredProcedure wrappers, reconciled the same way as tables.
                        Case TREEVIEW_NODE_TYPE.FOLDER_STOREDPROCEDURES

                            'get the storedProcedures for the schema, exclude the system storedProcedures
                            objStoredProcedures = Me.DBManager.GetStoredProceduresList(True)
                            If IsNothing(objStoredProcedures) = False Then
                                For Each objStoredProcedure In objStoredProcedures
                                    ' System procedures are filtered out here, so only user
                                    ' procedures appear and only they move the insert anchor.
                                    If objStoredProcedure.SystemObject = False Then

                                        szNodeKey = CreateNodeKey(objStoredProcedure.Name, objStoredProcedure.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)

                                        If blnPopulateAllFoldersChildren = True OrElse (blnPopulateAllFoldersChildren = False AndAlso objRootNode.Nodes.Exists(szNodeKey) = False) Then

                                            objStoredProcedure2 = New StoredProcedure(Me.DBManager, objStoredProcedure.Name, objStoredProcedure.Owner)

                                            If blnPopulateAllFoldersChildren = True OrElse iNewNodeLocation = -1 Then
                                                objNode = objRootNode.Nodes.Add(szNodeKey, objStoredProcedure.Name & " (" & objStoredProcedure.Owner & ")")
                                            Else
                                                Try
                                                    iNewNodeLocation = objRootNode.Nodes(iNewNodeLocation).NextVisibleNode.Index
                                                    objNode = objRootNode.Nodes.Insert(iNewNodeLocation, szNodeKey, objStoredProcedure.Name & " (" & objStoredProcedure.Owner & ")")
                                                Catch  'Last value was the last one in the collection. thus can't insert in between
                                                    objNode = objRootNode.Nodes.Add(szNodeKey, objStoredProcedure.Name & " (" & objStoredProcedure.Owner & ")")
                                                End Try
                                            End If


                                            With objNode
                                                .LeftImages.Add(GUI.TREEVIEW_ICON.STOREDPROCEDURE)
                                                objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                                .Tag = objTreeViewNodeContainer
                                                With objTreeViewNodeContainer
                                                    .ContainedObject = objStoredProcedure2
                                                    .HasPopulatedChildren = False
                                                End With
                                                objTreeViewNodeContainer = Nothing
                                            End With

                                            objStoredProcedure2 = Nothing
                                            objStoredProcedure = Nothing
                                            objNode = Nothing
                                        End If
                                        ' Moves the insert anchor to this procedure's node for the
                                        ' next missing item.
                                        iNewNodeLocation = objRootNode.Nodes.IndexOf(szNodeKey)
                                    End If
                                Next


                                ' Removal pass for procedure nodes, comparing each node against
                                ' every fetched procedure's key.
                                If blnPopulateAllFoldersChildren = False Then
                                    For Each objNode In objRootNode.Nodes
                                        For Each objStoredProcedure In objStoredProcedures
                                            szNodeKey = CreateNodeKey(objStoredProcedure.Name, objStoredProcedure.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)
                                            If szNodeKey = objNode.Key Then
                                                GoTo SKIP_SP_NODE
                                            End If
                                        Next
                                        'Doesn't exist. Delete it.
                                        objNode.Remove()
SKIP_SP_NODE:

                                    Next
                                End If


                                objStoredProcedures = Nothing
                            End If

                        ' Triggers folder: the items come from a query result rather than an
                        ' object collection, read row by row.
                        Case TREEVIEW_NODE_TYPE.FOLDER_TRIGGERS

                            ' GetTriggersList takes no argument and returns a
                            ' SQLDMO.QueryResults2; a Nothing result skips the branch and leaves
                            ' the trigger nodes unchanged.
                            objTriggers = Me.DBManager.GetTriggersList()
                            If IsNothing(objTriggers) = False Then

                                ' The row count is read once and reused by the removal pass, so
                                ' both passes walk the same rows.
                                intRowCount = objTriggers.Rows

                                ' Rows are read from 1 up to Rows. With zero rows nothing is
                                ' added, and in reconcile mode every existing trigger node is then
                                ' removed, since no key can match.
                                For iCounter = 1 To intRowCount

                                    ' Column 1 supplies the name and column 3 the value passed as
                                    ' owner, both for the key and for the node text "name
                                    ' (owner)".
                                    szNodeKey = CreateNodeKey(objTriggers.GetColumnString(iCounter, 1), objTriggers.GetColumnString(iCounter, 3), Me.DBManager.DatabaseName, Me.DBManager.ServerName)

                                    If blnPopulateAllFoldersChildren = True OrElse (blnPopulateAllFoldersChildren = False AndAlso objRootNode.Nodes.Exists(szNodeKey) = False) Then

                                        ' There is no SystemObject filter here, so every row
                                        ' becomes a trigger node holding a Trigger wrapper.
                                        objTrigger = New Trigger(Me.DBManager, objTriggers.GetColumnString(iCounter, 1), objTriggers.GetColumnString(iCounter, 3))

                                        If blnPopulateAllFoldersChildren = True OrElse iNewNodeLocation = -1 Then
                                            objNode = objRootNode.Nodes.Add(szNodeKey, objTriggers.GetColumnString(iCounter, 1) & " (" & objTriggers.GetColumnString(iCounter, 3) & ")")
                                        Else
                                            Try
                                                iNewNodeLocation = objRootNode.Nodes(iNewNodeLocation).NextVisibleNode.Index
                                                objNode = objRootNode.Nodes.Insert(iNewNodeLocation, szNodeKey, objTriggers.GetColumnString(iCounter, 1) & " (" & objTriggers.GetColumnString(iCounter, 3) & ")")
                                            Catch  'Last value was the last one in the collection. thus can't insert in between
                                                objNode = objRootNode.Nodes.Add(szNodeKey, objTriggers.GetColumnString(iCounter, 1) & " (" & objTriggers.GetColumnString(iCounter, 3) & ")")
                                            End Try
                                        End If

                                        With objNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.TRIGGER)
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objTrigger
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objTrigger = Nothing
                                        objNode = Nothing

                                    End If
                                    ' Unlike the table and view branches, the anchor is updated
                                    ' for every row.
                                    iNewNodeLocation = objRootNode.Nodes.IndexOf(szNodeKey)
                                Next


                                ' Removal pass: keys are rebuilt from the same two columns for
                                ' rows 1 to intRowCount and compared with each node's key.
                                If blnPopulateAllFoldersChildren = False Then
                                    For Each objNode In objRootNode.Nodes
                                        For iCounter = 1 To intRowCount
                                            szNodeKey = CreateNodeKey(objTriggers.GetColumnString(iCounter, 1), objTriggers.GetColumnString(iCounter, 3), Me.DBManager.DatabaseName, Me.DBManager.ServerName)
                                            If szNodeKey = objNode.Key Then
                                                GoTo SKIP_TRIGGER_NODE
                                            End If

                                        Next
                                        'Doesn't exist. Delete it.
                                        objNode.Remove()

SKIP_TRIGGER_NODE:
                                    Next
                                End If
                                objTriggers = Nothing

                            End If


                        ' Functions folder: non-system user-defined functions become nodes holding
                        ' [Function] wrappers.
                        Case TREEVIEW_NODE_TYPE.FOLDER_FUNCTIONS

                            objFunctions = Me.DBManager.GetFunctionsList(True)
                            If IsNothing(objFunctions) = False Then
                                For Each objFunction In objFunctions
                                    ' System functions are excluded from node creation and from
                                    ' position tracking.
                                    If objFunction.SystemObject = False Then

                                        szNodeKey = CreateNodeKey(objFunction.Name, objFunction.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)

                                        If blnPopulateAllFoldersChildren = True OrElse (blnPopulateAllFoldersChildren = False AndAlso objRootNode.Nodes.Exists(szNodeKey) = False) Then

                                            objFunction2 = New [Function](Me.DBManager, objFunction.Name, objFunction.Owner)

                                            If blnPopulateAllFoldersChildren = True OrElse iNewNodeLocation = -1 Then
                                                objNode = objRootNode.Nodes.Add(szNodeKey, objFunction.Name & " (" & objFunction.Owner & ")")
                                            Else
                                                Try
                                                    iNewNodeLocation = objRootNode.Nodes(iNewNodeLocation).NextVisibleNode.Index
                                                    objNode = objRootNode.Nodes.Insert(iNewNodeLocation, szNodeKey, objFunction.Name & " (" & objFunction.Owner & ")")
                                                Catch  'Last value was the last one in the collection. thus can't insert in between
                                                    objNode = objRootNode.Nodes.Add(szNodeKey, objFunction.Name & " (" & objFunction.Owner & ")")
                                                End Try
                                            End If

                                            With objNode
                                                .LeftImages.Add(GUI.TREEVIEW_ICON.FUNCTION)
                                                objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                                .Tag = objTreeViewNodeContainer
                                                With objTreeViewNodeContainer
                                                    .ContainedObject = objFunction2
                                                    .HasPopulatedChildren = False
                                                End With
                                                objTreeViewNodeContainer = Nothing
                                            End With

                                            objFunction2 = Nothing
                                            objFunction = Nothing
                                            objNode = Nothing
                                        End If
                                        ' Moves the insert anchor to this function's node.
                                        iNewNodeLocation = objRootNode.Nodes.IndexOf(szNodeKey)
                                    End If
                                Next

                                ' Removal pass for function nodes, against every function in the
                                ' fetched list.
                                If blnPopulateAllFoldersChildren = False Then
                                    For Each objNode In objRootNode.Nodes
                                        For Each objFunction In objFunctions
                                            szNodeKey = CreateNodeKey(objFunction.Name, objFunction.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)
                                            If szNodeKey = objNode.Key Then
                                                GoTo SKIP_FUNCTION_NODE
                                            End If
                                        Next
                                        'Doesn't exist. Delete it.
                                        objNode.Remove()
SKIP_FUNCTION_NODE:
                                    Next
                                End If


                                objFunctions = Nothing
                            End If

                        ' Data Types folder: every user-defined data type in the list becomes a
                        ' node. There is no system-object check, and the anchor index is updated
                        ' for each one.
                        Case TREEVIEW_NODE_TYPE.FOLDER_DATATYPES


                            ' A Nothing list leaves the existing data type nodes untouched.
                            objDataTypes = Me.DBManager.GetUDDTsList(True)
                            If IsNothing(objDataTypes) = False Then

                                For Each objDataType In objDataTypes

                                    szNodeKey = CreateNodeKey(objDataType.Name, objDataType.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)

                                    If blnPopulateAllFoldersChildren = True OrElse (blnPopulateAllFoldersChildren = False AndAlso objRootNode.Nodes.Exists(szNodeKey) = False) Then

                                        ' The DataType wrapper receives the folder's manager and
                                        ' the type's name and owner.
                                        objDataType2 = New DataType(Me.DBManager, objDataType.Name, objDataType.Owner)

                                        If blnPopulateAllFoldersChildren = True OrElse iNewNodeLocation = -1 Then
                                            objNode = objRootNode.Nodes.Add(szNodeKey, objDataType.Name & " (" & objDataType.Owner & ")")
                                        Else
                                            Try
                                                iNewNodeLocation = objRootNode.Nodes(iNewNodeLocation).NextVisibleNode.Index
                                                objNode = objRootNode.Nodes.Insert(iNewNodeLocation, szNodeKey, objDataType.Name & " (" & objDataType.Owner & ")")
                                            Catch  'Last value was the last one in the collection. thus can't insert in between
                                                objNode = objRootNode.Nodes.Add(szNodeKey, objDataType.Name & " (" & objDataType.Owner & ")")
                                            End Try
                                        End If

                                        With objNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.USERDEFINED_DATATYPE)
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objDataType2
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objDataType2 = Nothing
                                        objDataType = Nothing
                                        objNode = Nothing

                                    End If
                                    iNewNodeLocation = objRootNode.Nodes.IndexOf(szNodeKey)
                                Next


                                ' Removal pass for data type nodes.
                                If blnPopulateAllFoldersChildren = False Then
                                    For Each objNode In objRootNode.Nodes
                                        For Each objDataType In objDataTypes
                                            szNodeKey = CreateNodeKey(objDataType.Name, objDataType.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)
                                            If szNodeKey = objNode.Key Then
                                                GoTo SKIP_DT_NODE
                                            End If
                                        Next
                                        'Doesn't exist. Delete it.
                                        objNode.Remove()
SKIP_DT_NODE:
                                    Next
                                End If

                                objDataTypes = Nothing
                            End If


                        ' Rules folder: the same pattern as data types, with Rule wrappers and no
                        ' system-object filter.
                        Case TREEVIEW_NODE_TYPE.FOLDER_RULES

                            objRules = Me.DBManager.GetRulesList(True)
                            If IsNothing(objRules) = False Then

                                For Each objRule In objRules

                                    ' Rule keys follow the same server.database.owner.name form,
                                    ' for example "SRV.Sales.dbo.PositiveAmount".
                                    szNodeKey = CreateNodeKey(objRule.Name, objRule.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)

                                    If blnPopulateAllFoldersChildren = True OrElse (blnPopulateAllFoldersChildren = False AndAlso objRootNode.Nodes.Exists(szNodeKey) = False) Then

                                        objRule2 = New Rule(Me.DBManager, objRule.Name, objRule.Owner)

                                        If blnPopulateAllFoldersChildren = True OrElse iNewNodeLocation = -1 Then
                                            objNode = objRootNode.Nodes.Add(szNodeKey, objRule.Name & " (" & objRule.Owner & ")")
                                        Else
                                            Try
                                                iNewNodeLocation = objRootNode.Nodes(iNewNodeLocation).NextVisibleNode.Index
                                                objNode = objRootNode.Nodes.Insert(iNewNodeLocation, szNodeKey, objRule.Name & " (" & objRule.Owner & ")")
                                            Catch  'Last value was the last one in the collection. thus can't insert in between
                                                objNode = objRootNode.Nodes.Add(szNodeKey, objRule.Name & " (" & objRule.Owner & ")")
                                            End Try
                                        End If

                                        With objNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.RULE)
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objRule2
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objRule2 = Nothing
                                        objRule = Nothing
                                        objNode = Nothing

                                    End If
                                    ' The anchor is updated for every rule, whether its node was
                                    ' just added or already existed.
                                    iNewNodeLocation = objRootNode.Nodes.IndexOf(szNodeKey)


                                Next

                                ' Removal pass: a rule node stays only if some fetched rule
                                ' rebuilds its key.
                                If blnPopulateAllFoldersChildren = False Then
                                    For Each objNode In objRootNode.Nodes
                                        For Each objRule In objRules
                                            szNodeKey = CreateNodeKey(objRule.Name, objRule.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)
                                            If szNodeKey = objNode.Key Then
                                                GoTo SKIP_RULE_NODE
                                            End If
                                        Next
                                        'Doesn't exist. Delete it.
                                        objNode.Remove()
SKIP_RULE_NODE:
                                    Next
                                End If
                                objRules = Nothing
                            End If


                        ' Defaults folder: the same pattern, with [Default] wrappers and no
                        ' system-object filter.
                        Case TREEVIEW_NODE_TYPE.FOLDER_DEFAULTS

                            objDefaults = Me.DBManager.GetDefaultsList(True)
                            If IsNothing(objDefaults) = False Then

                                For Each objDefault In objDefaults

                                    szNodeKey = CreateNodeKey(objDefault.Name, objDefault.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)

                                    If blnPopulateAllFoldersChildren = True OrElse (blnPopulateAllFoldersChildren = False AndAlso objRootNode.Nodes.Exists(szNodeKey) = False) Then

                                        objDefault2 = New [Default](Me.DBManager, objDefault.Name, objDefault.Owner)

                                        If blnPopulateAllFoldersChildren = True OrElse iNewNodeLocation = -1 Then
                                            objNode = objRootNode.Nodes.Add(szNodeKey, objDefault.Name & " (" & objDefault.Owner & ")")
                                        Else
                                            Try
                                                iNewNodeLocation = objRootNode.Nodes(iNewNodeLocation).NextVisibleNode.Index
                                                objNode = objRootNode.Nodes.Insert(iNewNodeLocation, szNodeKey, objDefault.Name & " (" & objDefault.Owner & ")")
                                            Catch  'Last value was the last one in the collection. thus can't insert in between
                                                objNode = objRootNode.Nodes.Add(szNodeKey, objDefault.Name & " (" & objDefault.Owner & ")")
                                            End Try
                                        End If

                                        With objNode
                                            .LeftImages.Add(GUI.TREEVIEW_ICON.DEFAULT)
                                            objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SERVER_TYPE.SQL2k)

                                            .Tag = objTreeViewNodeContainer
                                            With objTreeViewNodeContainer
                                                .ContainedObject = objDefault2
                                                .HasPopulatedChildren = False
                                            End With
                                            objTreeViewNodeContainer = Nothing
                                        End With

                                        objDefault2 = Nothing
                                        objDefault = Nothing
                                        objNode = Nothing

                                    End If
                                    ' The anchor is updated for every default in the list.
                                    iNewNodeLocation = objRootNode.Nodes.IndexOf(szNodeKey)
                                Next


                                ' Removal pass for default nodes.
                                If blnPopulateAllFoldersChildren = False Then
                                    For Each objNode In objRootNode.Nodes
                                        For Each objDefault In objDefaults
                                            szNodeKey = CreateNodeKey(objDefault.Name, objDefault.Owner, Me.DBManager.DatabaseName, Me.DBManager.ServerName)
                                            If szNodeKey = objNode.Key Then
                                                GoTo SKIP_DEFAULT_NODE
                                            End If
                                        Next
                                        'Doesn't exist. Delete it.
                                        objNode.Remove()
SKIP_DEFAULT_NODE:
                                    Next
                                End If
                                objDefaults = Nothing
                            End If


                        ' Diagrams folder: the diagrams come from the loaded project's data set
                        ' rather than from the server.
                        Case TREEVIEW_NODE_TYPE.FOLDER_DIAGRAMS

                            ' The tree's top node holds a container whose ContainedObject is taken
                            ' as the project. If that Tag is not a TreeViewNodeContainer, the cast
                            ' throws into the outer Catch.
                            objDiagramDataSet = CType(CType(objRootNode.RootNode, UltraTreeNode).Tag, GUI.TreeViewNodeContainer).ContainedObject

                            With objDiagramDataSet
                                ' Every DatabaseDiagram row is visited; only rows for this
                                ' folder's server and database become nodes.
                                For Each objDiagramRow In objDiagramDataSet.DataSet.DatabaseDiagram
                                    ' The server is matched through the row's parent server row,
                                    ' comparing its DisplayName with the manager's ServerName; the
                                    ' database is then matched by name.
                                    If Me.DBManager.ServerName = objDiagramRow.ServerRow.DisplayName Then
                                        If Me.DBManager.DatabaseName = objDiagramRow.Database Then

                                            'Diagrams dont have schemas
                                            szNodeKey = CreateNodeKey(objDiagramRow.Name, "", Me.DBManager.DatabaseName, Me.DBManager.ServerName)

                                            ' Diagram keys use an empty owner, for example
                                            ' "SRV.Sales..Overview" for diagram Overview in
                                            ' database Sales on server SRV; the node text is just
                                            ' the diagram name.
                                            If blnPopulateAllFoldersChildren = True OrElse (blnPopulateAllFoldersChildren = False AndAlso objRootNode.Nodes.Exists(szNodeKey) = False) Then

                                                ' The DiagramObject is built from the row's name,
                                                ' type and serialized XML, so the node carries the
                                                ' diagram content rather than a database wrapper.
                                                Dim objDiagramObject As SQLDiagrams_Class_Library.Diagrams.DiagramObject = New SQLDiagrams_Class_Library.Diagrams.DiagramObject(objDiagramRow.Name, objDiagramRow.Type, objDiagramRow.SerializedXML)

                                                If blnPopulateAllFoldersChildren = True OrElse iNewNodeLocation = -1 Then
                                                    objNode = objRootNode.Nodes.Add(szNodeKey, objDiagramRow.Name)
                                                Else
                                                    Try
                                                        iNewNodeLocation = objRootNode.Nodes(iNewNodeLocation).NextVisibleNode.Index
                                                        objNode = objRootNode.Nodes.Insert(iNewNodeLocation, szNodeKey, objDiagramRow.Name)
                                                    Catch  'Last value was the last one in the collection. thus can't insert in between
                                                        objNode = objRootNode.Nodes.Add(szNodeKey, objDiagramRow.Name)
                                                    End Try
                                                End If

                                                With objNode
                                                    .LeftImages.Add(GUI.TREEVIEW_ICON.DIAGRAM_RELATIONSHIPS)
                                                    ' Diagram nodes are typed DIAGRAM rather than
                                                    ' SERVER_USERDEFINED, so code reading the container
                                                    ' can tell them apart from database objects.
                                                    objTreeViewNodeContainer = New GUI.TreeViewNodeContainer(GUI.TREEVIEW_NODE_TYPE.DIAGRAM, SERVER_TYPE.SQL2k)

                                                    .Tag = objTreeViewNodeContainer
                                                    With objTreeViewNodeContainer
                                                        .ContainedObject = objDiagramObject
                                                        .HasPopulatedChildren = False
                                                    End With
                                                    objTreeViewNodeContainer = Nothing
                                                End With

                                                objDiagramObject = Nothing
                                                objDiagramRow = Nothing
                                                objNode = Nothing

                                            End If

                                        End If
                                    End If
                                    ' Updated after every row, including rows for other servers or
                                    ' databases.
                                    iNewNodeLocation = objRootNode.Nodes.IndexOf(szNodeKey)
                                Next

                                ' Removal pass: a diagram node is kept if any project row's name,
                                ' combined with this folder's database and server, gives its key.
                                ' Rows for other databases are not filtered out in this pass.
                                If blnPopulateAllFoldersChildren = False Then
                                    For Each objNode In objRootNode.Nodes
                                        For Each objDiagramRow In objDiagramDataSet.DataSet.DatabaseDiagram
                                            ' Only the manager's DatabaseName and ServerName are
                                            ' used; the reference is taken and released for each
                                            ' row.
                                            objDiagramDBManager = Me.DBManager
                                            szNodeKey = CreateNodeKey(objDiagramRow.Name, "", objDiagramDBManager.DatabaseName, objDiagramDBManager.ServerName)
                                            objDiagramDBManager = Nothing
                                            If szNodeKey = objNode.Key Then
                                                GoTo SKIP_DIAGRAM_NODE
                                            End If
                                        Next
                                        'Doesn't exist. Delete it.
                                        objNode.Remove()
SKIP_DIAGRAM_NODE:
                                    Next
                                End If

                            End With

                    End Select
                End If
            Catch
                ' An error in any branch lands here and is reported under the method name. Nodes
                ' added before the failure stay in the tree.
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "TreeView_Populate", "")
            End Try
        End Sub

#End Region

    End Class
End Namespace
