' Wraps a SQL Server 2000 user-defined data type so it can sit in the server tree as a leaf node
' and feed a relationships diagram. An instance is built either from a DBManager plus name and
' owner, or from the XML that SerializeToXML writes. In the XML case, DeSerialize finds the server
' again through DiagramResolver under the given tree root. GetRelationships asks DBManager for the
' type's parent and child dependencies and turns each result row into linked relationship, ObjectA
' and ObjectB rows. Caught failures go to RaiseError with this class name, except in GetSQLScript,
' which passes the object's Name.
Imports SQLDiagrams_Class_Library.Database.Servers
Imports SQLDiagrams_Class_Library.GUI
Imports SQLDiagrams_Class_Library.Diagrams
Imports SQLDiagrams_Class_Library.Diagrams.ERM

Namespace Database.Servers.SQL2k.Objects
    Public Class DataType
        Inherits DatabaseObject
        Implements ITreeViewNodeContainable
        Implements IRelationshipsDiagramProvider

#Region "Members"
        Const CLASS_NAME As String = "SQL2k.Objects.DataType"
#End Region

#Region "ITreeViewNode"
        ''' <summary>
        ''' Always reports DATATYPE; any value given to the setter is discarded.
        ''' </summary>
        Public Property NodeType() As Integer Implements ITreeViewNodeContainable.NodeType
            Get
                NodeType = TREEVIEW_NODE_TYPE.DATATYPE
            End Get
            Set(ByVal Value As Integer)

            End Set
        End Property

#End Region

        ''' <summary>
        ''' DBManager goes to the base constructor before the Try, so a failure there is not caught
        ''' by this handler.
        ''' </summary>
        Public Sub New(ByVal objDBManager As DBManager, ByVal szName As String, ByVal szOwner As String)
            MyBase.New(objDBManager)
            Try
                Me.Name = szName
                Me.Owner = szOwner
            Catch
                RaiseError(CLASS_NAME, "New", "")
            End Try
        End Sub

        ''' <summary>
        ''' With no explicit MyBase.New, the parameterless DatabaseObject constructor runs first,
        ''' and DBManager is filled in later by DeSerialize.
        ''' </summary>
        Public Sub New(ByVal szXML As String, ByVal objRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode)
            Try
                DeSerialize(szXML, objRootTreeNode)
            Catch
                RaiseError(CLASS_NAME, "New", "XML version")
            End Try
        End Sub

        ''' <summary>
        ''' Reads the five attributes SerializeToXML writes, so its output round-trips. A missing
        ''' attribute or a missing DataType element leads to a null access, and RaiseError then
        ''' receives the whole XML text.
        ''' </summary>
        Private Sub DeSerialize(ByVal szXML As String, ByVal objRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode)
            Dim objXML As New Xml.XmlDocument
            Dim objDiagramResolver As New DiagramResolver
            Try
                objXML.LoadXml(szXML)
                ' The //DataType path matches the first DataType element at any depth, so the text
                ' can be a bare element or part of a larger document.
                With objXML.SelectSingleNode("//DataType")
                    Me.Name = .Attributes.GetNamedItem("Name").InnerText
                    Me.Owner = .Attributes.GetNamedItem("Owner").InnerText

                    ' ServerType is stored as digits and converted to Int32 for the resolver's
                    ' server type parameter. The Server it returns becomes this object's
                    ' DBManager.
                    Me.DBManager = objDiagramResolver.ResolveServer(objRootTreeNode, CType(CType(.Attributes.GetNamedItem("ServerType").InnerText, String), Int32), .Attributes.GetNamedItem("ServerName").InnerText, .Attributes.GetNamedItem("Database").InnerText)

                End With
            Catch
                RaiseError(CLASS_NAME, "DeSerialize", szXML)
            Finally
                objXML = Nothing
                ' Dispose sits in Finally, so the resolver is released whether or not parsing
                ' succeeded.
                objDiagramResolver.Dispose()
            End Try
        End Sub

#Region "ITreeViewNode"
        Public Sub TreeView_Populate(ByRef objNode As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements ITreeViewNodeContainable.TreeView_Populate
            ' Nothing happens here
        End Sub
#End Region

#Region "IRelationshipsDiagramProvider"
        ''' <summary>
        ''' Both names are read straight from DBManager with no error handling, so DBManager must be
        ''' set before either is used.
        ''' </summary>
        Public ReadOnly Property DatabaseName() As String Implements IRelationshipsDiagramProvider.DatabaseName
            Get
                DatabaseName = DBManager.DatabaseName
            End Get
        End Property

        Public ReadOnly Property ServerName() As String Implements IRelationshipsDiagramProvider.ServerName
            Get
                ServerName = DBManager.ServerName
            End Get
        End Property

        ''' <summary>
        ''' If RaiseError returns, the function falls through and yields Nothing.
        ''' </summary>
        Public Function GetSQLScript() As String Implements IRelationshipsDiagramProvider.GetSQLScript
            Try
                GetSQLScript = DBManager.GetObjectTSQLScript(Me.Name, Me.Owner, SQLDiagrams_Class_Library.Database.Servers.SQL2k.DBManager.DBOBJECT_TYPE.DBOBJECT_DATATYPE, True, True, SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_None)
            Catch
                RaiseError(Name, "GetSQLScript", "")
            End Try
        End Function

        ''' <summary>
        ''' Makes two passes over the dependency results, parents first and then children, and adds
        ''' one Relationship row per result row, each with exactly one ObjectA row and one ObjectB
        ''' row tied to it. For example, two parents and three children give five rows of each.
        ''' Every relationship has an empty name and one-to-one multiplicity.
        ''' </summary>
        Public Function GetRelationships() As dsRelationshipsResultset Implements IRelationshipsDiagramProvider.GetRelationships
            Dim objDependencies As SQLDMO.QueryResults2
            Dim objRelationshipDatasource As dsRelationshipsResultset
            Dim enmRelationshipType As RelationshipsLine.RELATIONSHIP_TYPE
            Dim enmStereotype As RelationshipsLine.STEREOTYPE_TYPE
            Try
                objRelationshipDatasource = New dsRelationshipsResultset

                '// Get all dependencies for this user defined datatype
                objDependencies = DBManager.UserDefinedDatatype_GetDependencies(Me.Name, Me.Owner, SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents)
                ' A Nothing result skips the pass instead of failing, and a result with zero rows
                ' never enters the loop.
                If Not IsNothing(objDependencies) Then
                    Dim nRows As Integer = objDependencies.Rows
                    Dim r As dsRelationshipsResultset.RelationshipRow
                    ' Row numbers run from 1 to Rows inclusive. Column 1 holds the object type,
                    ' column 2 the name and column 3 the owner.
                    For nRow As Integer = 1 To nRows
                        ' The data type is passed to the mapping as the source and the row's
                        ' object as the target. The resulting relationship and stereotype label a
                        ' row directed to object B.
                        With objDependencies
                            '// Object A is the User defined datatype
                            DBManager.MapSQLDMOObjectTypeToRelationshipTypes(SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_UserDefinedDatatype, CType(.GetColumnBigInt(nRow, 1), Int32), Me.Name, Me.Owner, .GetColumnString(nRow, 2), .GetColumnString(nRow, 3), DBManager, enmRelationshipType, enmStereotype)
                            '// Add a new dependency to the datasource
                            r = objRelationshipDatasource.Relationship.AddRelationshipRow("", enmRelationshipType, enmStereotype, _
                                    dsRelationshipsResultset.RELATIONSHIP_DIRECTION_TYPES.RELATIONSHIP_DIRECTION_TO_OBJECT_B, dsRelationshipsResultset.RELATIONSHIP_MULTIPLICITY_TYPES.RELATIONSHIP_MULTIPLICITY_ONE_TO_ONE)
                            '// Add Object A
                            objRelationshipDatasource.ObjectA.AddObjectARow(Me.Name, Me.Owner, 6, DBManager.ServerName, DBManager.ServerType, DBManager.DatabaseName, r)
                            '// Add Object B
                            objRelationshipDatasource.ObjectB.AddObjectBRow(.GetColumnString(nRow, 2), .GetColumnString(nRow, 3), DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(.GetColumnBigInt(nRow, 1), Int32)), DBManager.ServerName, DBManager.ServerType, DBManager.DatabaseName, r)
                        End With
                    Next
                End If

                ' In the children pass the row's object goes to the mapping first and the data
                ' type second, and the row is marked as coming from object B. ObjectA still
                ' describes the data type, so both passes keep the same A side.
                objDependencies = DBManager.UserDefinedDatatype_GetDependencies(Me.Name, Me.Owner, SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children)
                If Not IsNothing(objDependencies) Then
                    Dim nRows As Integer = objDependencies.Rows
                    Dim r As dsRelationshipsResultset.RelationshipRow
                    For nRow As Integer = 1 To nRows
                        With objDependencies
                            DBManager.MapSQLDMOObjectTypeToRelationshipTypes(CType(.GetColumnBigInt(nRow, 1), Int32), SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_UserDefinedDatatype, .GetColumnString(nRow, 2), _
                                .GetColumnString(nRow, 3), Me.Name, Me.Owner, DBManager, enmRelationshipType, enmStereotype)
                            '// Add a new dependency to the datasource
                            r = objRelationshipDatasource.Relationship.AddRelationshipRow("", enmRelationshipType, enmStereotype, dsRelationshipsResultset.RELATIONSHIP_DIRECTION_TYPES.RELATIONSHIP_DIRECTION_FROM_OBJECT_B, dsRelationshipsResultset.RELATIONSHIP_MULTIPLICITY_TYPES.RELATIONSHIP_MULTIPLICITY_ONE_TO_ONE)
                            '// Add Object A
                            objRelationshipDatasource.ObjectA.AddObjectARow(Me.Name, Me.Owner, 6, DBManager.ServerName, DBManager.ServerType, DBManager.DatabaseName, r)
                            '// Add Object B
                            objRelationshipDatasource.ObjectB.AddObjectBRow(.GetColumnString(nRow, 2), .GetColumnString(nRow, 3), DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(.GetColumnString(nRow, 1), Int32)), DBManager.ServerName, DBManager.ServerType, DBManager.DatabaseName, r)
                        End With
                    Next
                End If

                ' Return takes the dataset before Finally runs, so clearing the local there does
                ' not change what the caller gets. After a caught failure, the function returns
                ' Nothing if RaiseError returns.
                Return objRelationshipDatasource
            Catch
                RaiseError(CLASS_NAME, "GetRelationships", "IRelationshipsDiagramProvider")
            Finally
                objDependencies = Nothing
                objRelationshipDatasource = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Always returns a new, empty Collection.
        ''' </summary>
        Public Function GetFields() As Collection Implements IRelationshipsDiagramProvider.GetFields
            Dim objParams As SQLDMO.QueryResults
            Dim cParams As New Collection
            Try
                Return cParams
            Catch
                RaiseError(CLASS_NAME, "GetFields", "")
            Finally
                objParams = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds a lone DataType element in a scratch document without appending it, so OuterXml
        ''' is just that element with the attributes DeSerialize reads back. ServerType is written
        ''' as digits.
        ''' </summary>
        Public Function SerializeToXML() As String Implements IRelationshipsDiagramProvider.SerializeToXML
            Dim objXML As New Xml.XmlDocument
            Dim objElement As Xml.XmlElement
            Try
                objElement = objXML.CreateElement("DataType")
                objElement.SetAttribute("Name", Me.Name)
                objElement.SetAttribute("Owner", Me.Owner)
                objElement.SetAttribute("ServerType", CType(DBManager.ServerType, String))
                objElement.SetAttribute("ServerName", DBManager.ServerName)
                objElement.SetAttribute("Database", DBManager.DatabaseName)

                SerializeToXML = objElement.OuterXml
            Catch
                RaiseError(CLASS_NAME, "SerializeToXML", "")
            Finally
                objXML = Nothing
                objElement = Nothing
            End Try
        End Function
#End Region

    End Class
End Namespace
