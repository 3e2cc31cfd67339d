' Represents one database of a SQL Server 2000 connection inside the server tree. Populating its
' node clears the children and adds five folder nodes in order: Tables, Views, Stored Procedures,
' Functions and Triggers. Each folder node gets a group icon and a TreeViewNodeContainer in its
' Tag, holding a Folder bound to this database's DBManager with HasPopulatedChildren False. Each
' also gets a single "FAKE" child, so the folder can be expanded before its real contents exist.
Imports SQLDiagrams_Class_Library.GUI
Imports SQLDiagrams_Class_Library.Database.Servers

Namespace Database.Servers.SQL2k.Objects
    Public Class Database
        Inherits DatabaseObject
        Implements ITreeViewNodeContainable

        Private Const CLASS_NAME As String = "SQL2k.Objects.Database"

#Region "ITreeViewNode"
        ''' <summary>
        ''' Always reports DATABASE; the setter ignores its value.
        ''' </summary>
        Public Property NodeType() As Integer Implements ITreeViewNodeContainable.NodeType
            Get
                NodeType = TREEVIEW_NODE_TYPE.DATABASE
            End Get
            Set(ByVal Value As Integer)

            End Set
        End Property
#End Region

        ''' <summary>
        ''' objDBManager is taken ByRef but only forwarded to the base constructor, which runs
        ''' outside the Try.
        ''' </summary>
        Public Sub New(ByRef objDBManager As DBManager, ByVal szName As String, ByVal szOwner As String)
            MyBase.New(objDBManager)
            Try
                Me.Name = szName
                Me.Owner = szOwner
            Catch
                RaiseError(CLASS_NAME, "New", "")
            End Try
        End Sub

#Region "ITreeViewNodeContainable"
        ''' <summary>
        ''' A Nothing node is ignored. Clearing first means a repeated call rebuilds the same five
        ''' folders instead of adding a second set beside the old ones.
        ''' </summary>
        Public Sub TreeView_Populate(ByRef objRootNode As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements ITreeViewNodeContainable.TreeView_Populate
            Try
                If Not IsNothing(objRootNode) Then
                    objRootNode.Nodes.Clear()

                    '// Tables folder
                    Dim objFolder As Folder
                    Dim objNode As Infragistics.Win.UltraWinTree.UltraTreeNode
                    Dim objContainer As TreeViewNodeContainer
                    ' Only the Folder's node type tells the five folders apart; every container is
                    ' created with SERVER_USERDEFINED and SQL2k.
                    objFolder = New Folder(Me.DBManager, TREEVIEW_NODE_TYPE.FOLDER_TABLES)
                    ' The caption becomes the node text, and the key argument is left empty.
                    objNode = objRootNode.Nodes.Add("", "Tables")
                    With objNode
                        .LeftImages.Add(TREEVIEW_ICON.TABLES_GROUP)
                        objContainer = New TreeViewNodeContainer(SQLDiagrams_Class_Library.GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SQLDiagrams_Class_Library.Database.Servers.SERVER_TYPE.SQL2k)
                        .Tag = objContainer
                        With objContainer
                            .ContainedObject = objFolder
                            .HasPopulatedChildren = False
                        End With
                        ' Clearing these locals drops only the local references: the node's Tag
                        ' keeps the container, and the container keeps the Folder.
                        objContainer = Nothing
                    End With
                    ' Placeholder child so the folder shows as expandable while
                    ' HasPopulatedChildren is False.
                    objNode.Nodes.Add("", "FAKE")
                    objFolder = Nothing
                    objNode = Nothing

                    '// Views folder
                    objFolder = New Folder(Me.DBManager, TREEVIEW_NODE_TYPE.FOLDER_VIEWS)
                    ' Views, Stored Procedures, Functions and Triggers repeat the Tables steps,
                    ' each with its own folder type and group icon.
                    objNode = objRootNode.Nodes.Add("", "Views")
                    With objNode
                        .LeftImages.Add(TREEVIEW_ICON.VIEWS_GROUP)
                        objContainer = New TreeViewNodeContainer(SQLDiagrams_Class_Library.GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SQLDiagrams_Class_Library.Database.Servers.SERVER_TYPE.SQL2k)
                        .Tag = objContainer
                        With objContainer
                            .ContainedObject = objFolder
                            .HasPopulatedChildren = False
                        End With
                        objContainer = Nothing
                    End With
                    objNode.Nodes.Add("", "FAKE")
                    objFolder = Nothing
                    objNode = Nothing

                    '// Stored Procedure folder
                    objFolder = New Folder(Me.DBManager, TREEVIEW_NODE_TYPE.FOLDER_STOREDPROCEDURES)
                    objNode = objRootNode.Nodes.Add("", "Stored Procedures")
                    With objNode
                        .LeftImages.Add(TREEVIEW_ICON.STOREDPROCEDUERES_GROUP)
                        objContainer = New TreeViewNodeContainer(SQLDiagrams_Class_Library.GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SQLDiagrams_Class_Library.Database.Servers.SERVER_TYPE.SQL2k)
                        .Tag = objContainer
                        With objContainer
                            .ContainedObject = objFolder
                            .HasPopulatedChildren = False
                        End With
                        objContainer = Nothing
                    End With
                    objNode.Nodes.Add("", "FAKE")
                    objFolder = Nothing
                    objNode = Nothing

                    '// Functions folder
                    objFolder = New Folder(Me.DBManager, TREEVIEW_NODE_TYPE.FOLDER_FUNCTIONS)
                    objNode = objRootNode.Nodes.Add("", "Functions")
                    With objNode
                        .LeftImages.Add(TREEVIEW_ICON.FUNCTIONS_GROUP)
                        objContainer = New TreeViewNodeContainer(SQLDiagrams_Class_Library.GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SQLDiagrams_Class_Library.Database.Servers.SERVER_TYPE.SQL2k)
                        .Tag = objContainer
                        With objContainer
                            .ContainedObject = objFolder
                            .HasPopulatedChildren = False
                        End With
                        objContainer = Nothing
                    End With
                    objNode.Nodes.Add("", "FAKE")
                    objFolder = Nothing
                    objNode = Nothing

                    '// Triggers folder
                    objFolder = New Folder(Me.DBManager, TREEVIEW_NODE_TYPE.FOLDER_TRIGGERS)
                    objNode = objRootNode.Nodes.Add("", "Triggers")
                    With objNode
                        .LeftImages.Add(TREEVIEW_ICON.TRIGGERS_GROUP)
                        objContainer = New TreeViewNodeContainer(SQLDiagrams_Class_Library.GUI.TREEVIEW_NODE_TYPE.SERVER_USERDEFINED, SQLDiagrams_Class_Library.Database.Servers.SERVER_TYPE.SQL2k)
                        .Tag = objContainer
                        With objContainer
                            .ContainedObject = objFolder
                            .HasPopulatedChildren = False
                        End With
                        objContainer = Nothing
                    End With
                    objNode.Nodes.Add("", "FAKE")
                    objFolder = Nothing
                    objNode = Nothing

                End If
                Exit Sub
            Catch
                ' A failure part way through leaves the cleared node holding only the folders
                ' added before the failure.
                RaiseError(CLASS_NAME, "TreeView_Populate", "")
            Finally

            End Try
        End Sub
#End Region

    End Class
End Namespace
