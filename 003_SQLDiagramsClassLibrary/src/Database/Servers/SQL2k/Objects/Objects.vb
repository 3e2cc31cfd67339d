' Models a SQL Server stored procedure and a rule as sources for a relationships diagram, plus an
' abstract server base that holds a server kind, a server name and a database name. Each object is
' built either from a DBManager with a name and owner, or from an XML fragment. For XML, the
' server attributes are matched against a tree through DiagramResolver to recover the DBManager.
' SerializeToXML writes the same five attributes that DeSerialize reads, so the two must change
' together. GetRelationships asks the DBManager for dependency rows and turns each one into a
' Relationship row with matching ObjectA and ObjectB rows, and failures in each member are passed
' to ErrorHandlerHelper.RaiseError.
Option Explicit On

Imports SQLDiagrams_Class_Library.Utilities
Imports System.Windows.Forms
Imports SQLDiagrams_Class_Library.Database.Servers
Imports Infragistics.Win.UltraWinTree
Imports System.Xml
Imports SQLDiagrams_Class_Library.General
Imports SQLDiagrams_Class_Library.Diagrams.ERM
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects
Imports SQLDiagrams_Class_Library.GUI

Namespace Database.Servers.SQL2k.Objects

    ''' <summary>
    ''' Stored procedure node that supplies its T-SQL script, its parameters as field text, and its
    ''' dependencies in both directions. Name and Owner, set by either constructor, identify the
    ''' procedure in every DBManager call.
    ''' </summary>
    Public Class StoredProcedure


        Inherits SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.DatabaseObject
        Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable, SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider

        ''' <summary>
        ''' Class name passed to RaiseError so that reported errors show where they came from.
        ''' </summary>
        Private Const CLASS_NAME As String = "SQL2k.Objects.StoredProcedure"

        ''' <summary>
        ''' DBManager goes to the base constructor before the Try, so only the name and owner
        ''' assignments are covered by the error handler.
        ''' </summary>
        Public Sub New(ByVal objDBManager As DBManager, ByVal szName As String, ByVal szOwner As String)

            MyBase.New(objDBManager)
            Try

                Me.Name = szName
                Me.Owner = szOwner

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
            End Try
        End Sub

        ''' <summary>
        ''' Restores an object saved by SerializeToXML. With no explicit MyBase.New, the base
        ''' parameterless constructor runs first, and DBManager is assigned only inside DeSerialize.
        ''' </summary>
        Public Sub New(ByVal szXML As String, ByVal objRootTreeNode As UltraTreeNode)

            Try
                DeSerialize(szXML, objRootTreeNode)

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "XML version")
            End Try
        End Sub


        Private Sub DeSerialize(ByVal szXML As String, ByVal objRootTreeNode As UltraTreeNode)

            Dim oDoc As New XmlDocument
            Dim objXMLNode As XmlNode
            Dim objResolver As New DiagramResolver

            Try

                'load the XML Doc
                oDoc.LoadXml(szXML)
                ' The XPath "//" picks the first StoredProcedure element anywhere in the document,
                ' so the fragment may be wrapped in other elements. A missing element or attribute
                ' gives Nothing here, and the dereference that follows throws into the Catch,
                ' which reports the whole XML.
                objXMLNode = oDoc.SelectSingleNode("//StoredProcedure")
                Me.Name = objXMLNode.Attributes.GetNamedItem("Name").InnerText
                Me.Owner = objXMLNode.Attributes.GetNamedItem("Owner").InnerText

                ' ServerType was written as its integer value, so the attribute text is converted
                ' back to the enum before the resolver looks up the server under objRootTreeNode
                ' by type, server name and database.
                Me.DBManager = objResolver.ResolveServer(objRootTreeNode, _
                                                        CType(objXMLNode.Attributes.GetNamedItem("ServerType").InnerText, SERVER_TYPE), _
                                                        objXMLNode.Attributes.GetNamedItem("ServerName").InnerText, _
                                                        objXMLNode.Attributes.GetNamedItem("Database").InnerText)

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "DeSerialize", szXML)
            Finally
                objXMLNode = Nothing
                oDoc = Nothing
                ' The resolver is disposed in Finally, so it is released whether resolution
                ' succeeds or throws.
                objResolver.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Empty, so the node passed in is left exactly as it was.
        ''' </summary>
        Public Sub TreeView_Populate(ByRef objNode As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable.TreeView_Populate

        End Sub

        Public ReadOnly Property DatabaseName() As String Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.DatabaseName
            Get
                Return Me.DBManager.DatabaseName
            End Get
        End Property

        Public ReadOnly Property ServerName() As String Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.ServerName
            Get
                Return Me.DBManager.ServerName
            End Get
        End Property

        ''' <summary>
        ''' Scripts the procedure by name and owner through DBManager. If an error is raised and
        ''' RaiseError returns, the function ends without a Return and yields Nothing.
        ''' </summary>
        Public Function GetSQLScript() As String Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.GetSQLScript

            Try
                Return Me.DBManager.GetObjectTSQLScript(Me.Name, Me.Owner, DBManager.DBOBJECT_TYPE.DBOBJECT_STOREDPROCEDURE, True, True, SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_None)
            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(Me.Name, "GetSQLScript", "")
            End Try
        End Function

        ''' <summary>
        ''' Builds the result set in two passes: first the objects this procedure depends on
        ''' (parents), then the objects that depend on it (children). Each dependency row adds three
        ''' linked rows. For example, a procedure that uses two tables and is called by one other
        ''' procedure yields three Relationship rows, three ObjectA rows and three ObjectB rows.
        ''' ObjectA is this procedure in both passes, and direction is carried by the argument order
        ''' given to the type mapping and by the fourth Relationship value.
        ''' </summary>
        Public Function GetRelationships() As SQLDiagrams_Class_Library.dsRelationshipsResultset Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.GetRelationships

            Dim CNT As Integer
            Dim I As Integer
            Dim oQueryResults As SQLDMO.QueryResults2
            Dim oRelationshipsResultset As dsRelationshipsResultset
            Dim oRelationship As dsRelationshipsResultset.RelationshipRow

            Dim vType As RelationshipsLine.RELATIONSHIP_TYPE
            Dim vStereotype As RelationshipsLine.STEREOTYPE_TYPE

            Try
                oRelationshipsResultset = New dsRelationshipsResultset()

                '---------------------------------------------------------------------------------------------
                ' STORED PROCEDURE DEPENDS ON OBJECT
                '---------------------------------------------------------------------------------------------

                oQueryResults = Me.DBManager.StoredProcedure_GetDependencies(Me.Name, Me.Owner, SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents)
                ' A Nothing result skips this pass only; the children pass still runs, and an
                ' empty result set is still returned.
                If IsNothing(oQueryResults) = False Then

                    CNT = oQueryResults.Rows

                    ' Query result rows are 1-based, so the loop runs from 1 to Rows and does
                    ' nothing when Rows is 0.
                    For I = 1 To CNT

                        ' In each row, column 1 holds the other object's SQLDMO type, column 2 its
                        ' name and column 3 its owner. The procedure is passed to the mapping as
                        ' the first object and the row's object as the second, and vType and
                        ' vStereotype are read after the call to fill the Relationship row.
                        With oQueryResults

                            'get the relationship type
                            Me.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_StoredProcedure, CType(.GetColumnBigInt(I, 1), Integer), _
                                                                   Me.Name, Me.Owner, _
                                                                   .GetColumnString(I, 2), .GetColumnString(I, 3), Me.DBManager, _
                                                                   vType, vStereotype)

                            ' The fourth value is 2 in this pass and 3 in the children pass. The
                            ' returned row is kept so the ObjectA and ObjectB rows below can point
                            ' back to it.
                            oRelationship = oRelationshipsResultset.Relationship.AddRelationshipRow("", vType, vStereotype, 2 _
                                , 1)

                            ' Both objects are recorded with this DBManager's server name, type
                            ' and database, so both ends of every relationship carry the same
                            ' server and database.
                            oRelationshipsResultset.ObjectA.AddObjectARow(Me.Name, Me.Owner, 2 _
                                , Me.DBManager.ServerName, Me.DBManager.ServerType, Me.DBManager.DatabaseName, oRelationship)

                            ' The other object's shape type comes from its SQLDMO type in column
                            ' 1, mapped through DBManager.
                            oRelationshipsResultset.ObjectB.AddObjectBRow(.GetColumnString(I, 2), .GetColumnString(I, 3), Me.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(.GetColumnBigInt(I, 1), Integer)) _
                                , Me.DBManager.ServerName, Me.DBManager.ServerType, Me.DBManager.DatabaseName, oRelationship)
                        End With
                    Next I
                End If

                '---------------------------------------------------------------------------------------------
                ' OBJECT DEPENDS ON STORED PROCEDURE
                '---------------------------------------------------------------------------------------------

                oQueryResults = Me.DBManager.StoredProcedure_GetDependencies(Me.Name, Me.Owner, SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children)
                ' Same null guard as in the parents pass, now for objects that depend on this
                ' procedure.
                If IsNothing(oQueryResults) = False Then

                    CNT = oQueryResults.Rows

                    For I = 1 To CNT

                        ' Here the row's object is passed to the mapping first and the procedure
                        ' second, the reverse of the parents pass, so the mapping sees the
                        ' dependency from the other side.
                        With oQueryResults

                            'get the relationship type
                            Me.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(CType(.GetColumnBigInt(I, 1), Integer), SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_StoredProcedure, _
                                                                   .GetColumnString(I, 2), .GetColumnString(I, 3), Me.Name, Me.Owner, Me.DBManager, _
                                                                   vType, vStereotype)

                            ' The value 3 marks this pass in the fourth slot, against 2 in the
                            ' parents pass.
                            oRelationship = oRelationshipsResultset.Relationship.AddRelationshipRow("", vType, vStereotype, 3 _
                                , 1)

                            oRelationshipsResultset.ObjectA.AddObjectARow(Me.Name, Me.Owner, 2 _
                                , Me.DBManager.ServerName, Me.DBManager.ServerType, Me.DBManager.DatabaseName, oRelationship)

                            oRelationshipsResultset.ObjectB.AddObjectBRow(.GetColumnString(I, 2), .GetColumnString(I, 3), Me.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(.GetColumnString(I, 1), Integer)) _
                                , Me.DBManager.ServerName, Me.DBManager.ServerType, Me.DBManager.DatabaseName, oRelationship)
                        End With
                    Next I
                End If

                ' The Return value is taken before Finally runs, so clearing
                ' oRelationshipsResultset there does not affect what the caller receives.
                Return oRelationshipsResultset

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetRelationships", "IRelationshipsDiagramProvider")
            Finally
                oQueryResults = Nothing
                oRelationshipsResultset = Nothing
            End Try
        End Function

        Public Function GetFields() As Collection Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.GetFields

            Dim oColumn As SQLDMO.Column
            Dim oQueryResults As SQLDMO.QueryResults
            Dim CNT As Integer
            Dim I As Integer
            Dim oFields As New Collection

            Try
                oQueryResults = Me.DBManager.StoredProcedure_GetParameters(Me.Name, Me.Owner)

                CNT = oQueryResults.Rows
                For I = 1 To CNT
                    With oQueryResults
                        ' IIf evaluates both branches, which is harmless here because each branch
                        ' is a constant string.
                        oFields.Add(.GetColumnString(I, 1) & " " & .GetColumnString(I, 2) & _
                                                                "(" & .GetColumnString(I, 3) & ")" & _
                                                                 IIf(.GetColumnBool(I, 5) = True, " OUTPUT", ""))
                    End With
                    oColumn = Nothing
                Next I

                ' One entry per query row, in the order the rows came back.
                Return oFields

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetFields", "")
            Finally
                oQueryResults = Nothing
            End Try
        End Function

        'this function should serialize the object to XML
        Public Function SerializeToXML() As String Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.SerializeToXML

            Dim objDoc As New XmlDocument
            Dim objNode As XmlElement

            Try

                ' The element is created by objDoc but never appended to it. OuterXml still
                ' returns the element's own markup, a StoredProcedure element with Name, Owner,
                ' ServerType, ServerName and Database attributes, which is the shape DeSerialize
                ' expects.
                objNode = objDoc.CreateElement("StoredProcedure")

                objNode.SetAttribute("Name", Me.Name)
                objNode.SetAttribute("Owner", Me.Owner)
                ' The enum is stored as its integer value so that DeSerialize can convert the text
                ' back with CType.
                objNode.SetAttribute("ServerType", CType(Me.DBManager.ServerType, Integer))
                objNode.SetAttribute("ServerName", Me.DBManager.ServerName)
                objNode.SetAttribute("Database", Me.DBManager.DatabaseName)

                Return objNode.OuterXml

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "SerializeToXML", "")

            Finally
                objDoc = Nothing
                objNode = Nothing
            End Try
        End Function


        ''' <summary>
        ''' Fixed at 11 for every stored procedure. The setter ignores assigned values, so callers
        ''' cannot change the node type.
        ''' </summary>
        Public Overloads Property NodeType() As Integer Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable.NodeType
            Get
                Return 11
            End Get
            Set(ByVal Value As Integer)
                ' do nothing
            End Set
        End Property
    End Class
End Namespace

Namespace Database.Servers

    'this class should be derived from all Server Type classes (SQL, Oracle, Access, etc.)
    Public MustInherit Class Server
        Implements ICloneable

        Private Const CLASS_NAME As String = "Database.Servers.Server"

        Private m_enmServerType As SERVER_TYPE
        Private m_szDBServer As String
        Private m_szDBDatabaseName As String

        ''' <summary>
        ''' Overridable, so a derived server class can return its own kind instead of the stored
        ''' field.
        ''' </summary>
        Public Overridable ReadOnly Property ServerType() As SERVER_TYPE
            Get
                Return Me.m_enmServerType
            End Get
        End Property

        ''' <summary>
        ''' ServerName and DatabaseName are plain stores with no validation; Nothing and empty
        ''' strings are kept as given.
        ''' </summary>
        Public Property ServerName() As String
            Get
                Return Me.m_szDBServer
            End Get
            Set(ByVal Value As String)
                Me.m_szDBServer = Value
            End Set
        End Property

        Public Property DatabaseName() As String
            Get
                Return Me.m_szDBDatabaseName
            End Get
            Set(ByVal Value As String)
                Me.m_szDBDatabaseName = Value
            End Set
        End Property

        Public Function Clone() As Object Implements System.ICloneable.Clone


        End Function
    End Class
End Namespace

Namespace Database.Servers.SQL2k.Objects

    ''' <summary>
    ''' Rule node built the same way as StoredProcedure. It differs in that it reports only objects
    ''' that depend on it, has no fields, and uses its own XML element name and node type.
    ''' </summary>
    Public Class Rule

        Inherits SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.DatabaseObject
        Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable, SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider

        Private Const CLASS_NAME As String = "SQL2k.Objects.Rule"

        ''' <summary>
        ''' As with StoredProcedure, the DBManager is passed to the base before the guarded name and
        ''' owner assignments.
        ''' </summary>
        Public Sub New(ByVal objDBManager As DBManager, ByVal szName As String, ByVal szOwner As String)

            MyBase.New(objDBManager)
            Try

                Me.Name = szName
                Me.Owner = szOwner

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds a rule from XML; DBManager is assigned only inside DeSerialize.
        ''' </summary>
        Public Sub New(ByVal szXML As String, ByVal objRootTreeNode As UltraTreeNode)

            Try
                DeSerialize(szXML, objRootTreeNode)

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "XML version")
            End Try
        End Sub

        Private Sub DeSerialize(ByVal szXML As String, ByVal objRootTreeNode As UltraTreeNode)

            Dim oDoc As New XmlDocument
            Dim objXMLNode As XmlNode
            Dim objResolver As New DiagramResolver

            Try

                'load the XML Doc
                oDoc.LoadXml(szXML)
                ' Matches the Rule element written by SerializeToXML. XML with no Rule element
                ' leaves objXMLNode as Nothing and fails into the Catch.
                objXMLNode = oDoc.SelectSingleNode("//Rule")

                Me.Name = objXMLNode.Attributes.GetNamedItem("Name").InnerText
                Me.Owner = objXMLNode.Attributes.GetNamedItem("Owner").InnerText

                Me.DBManager = objResolver.ResolveServer(objRootTreeNode, _
                                                        CType(objXMLNode.Attributes.GetNamedItem("ServerType").InnerText, SERVER_TYPE), _
                                                        objXMLNode.Attributes.GetNamedItem("ServerName").InnerText, _
                                                        objXMLNode.Attributes.GetNamedItem("Database").InnerText)
            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "DeSerialize", szXML)
            Finally
                objXMLNode = Nothing
                oDoc = Nothing
                objResolver.Dispose()
            End Try
        End Sub

        Public Sub TreeView_Populate(ByRef objNode As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable.TreeView_Populate

        End Sub

        Public ReadOnly Property DatabaseName() As String Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.DatabaseName
            Get
                Return Me.DBManager.DatabaseName
            End Get
        End Property

        Public ReadOnly Property ServerName() As String Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.ServerName
            Get
                Return Me.DBManager.ServerName
            End Get
        End Property

        Public Function GetSQLScript() As String Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.GetSQLScript

            Try
                Return Me.DBManager.GetObjectTSQLScript(Me.Name, Me.Owner, DBManager.DBOBJECT_TYPE.DBOBJECT_RULE, True, True, SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_None)
            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(Me.Name, "GetSQLScript", "")
            End Try
        End Function

        ''' <summary>
        ''' Makes a single pass over children dependencies, the objects that depend on this rule;
        ''' rules are not asked for parents. Each row adds one Relationship row with 3 as its fourth
        ''' value, plus ObjectA and ObjectB rows. Clearing the locals in Finally does not affect the
        ''' returned set.
        ''' </summary>
        Public Function GetRelationships() As SQLDiagrams_Class_Library.dsRelationshipsResultset Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.GetRelationships

            Dim CNT As Integer
            Dim I As Integer
            Dim oQueryResults As SQLDMO.QueryResults2
            Dim oRelationshipsResultset As dsRelationshipsResultset
            Dim oRelationship As dsRelationshipsResultset.RelationshipRow

            Dim vType As RelationshipsLine.RELATIONSHIP_TYPE
            Dim vStereotype As RelationshipsLine.STEREOTYPE_TYPE

            Try
                oRelationshipsResultset = New dsRelationshipsResultset()

                '---------------------------------------------------------------------------------------------
                ' OBJECT DEPENDS ON RULE
                '---------------------------------------------------------------------------------------------

                oQueryResults = Me.DBManager.Rule_GetDependencies(Me.Name, Me.Owner, SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children)
                ' A Nothing query result leaves the result set empty, but it is still returned.
                If IsNothing(oQueryResults) = False Then

                    CNT = oQueryResults.Rows

                    For I = 1 To CNT

                        With oQueryResults

                            'get the relationship type
                            Me.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(CType(.GetColumnBigInt(I, 1), Integer), SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_Rule, _
                                                                   .GetColumnString(I, 2), .GetColumnString(I, 3), Me.Name, Me.Owner, Me.DBManager, _
                                                                   vType, vStereotype)

                            ' The row's object is passed to the mapping first and the rule second,
                            ' the same order as the children pass of StoredProcedure.
                            oRelationship = oRelationshipsResultset.Relationship.AddRelationshipRow("", vType, vStereotype, 3 _
                                , 1)

                            ' ObjectA is this rule, with 7 in the slot where StoredProcedure
                            ' passes 2.
                            oRelationshipsResultset.ObjectA.AddObjectARow(Me.Name, Me.Owner, 7 _
                                , Me.DBManager.ServerName, Me.DBManager.ServerType, Me.DBManager.DatabaseName, oRelationship)

                            oRelationshipsResultset.ObjectB.AddObjectBRow(.GetColumnString(I, 2), .GetColumnString(I, 3), Me.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(.GetColumnString(I, 1), Integer)) _
                                , Me.DBManager.ServerName, Me.DBManager.ServerType, Me.DBManager.DatabaseName, oRelationship)
                        End With
                    Next I
                End If

                Return oRelationshipsResultset

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetRelationships", "IRelationshipsDiagramProvider")
            Finally
                oQueryResults = Nothing
                oRelationshipsResultset = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Always returns an empty collection, so callers receive no field entries for a rule.
        ''' </summary>
        Public Function GetFields() As Collection Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.GetFields

            Dim objFields As New Collection

            Try

                Return objFields

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetFields", "")
            End Try
        End Function

        'this function should serialize the object to XML
        Public Function SerializeToXML() As String Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.SerializeToXML

            Dim objDoc As New XmlDocument
            Dim objNode As XmlElement

            Try

                ' Same attribute set as the StoredProcedure form, under a Rule element, so the
                ' "//Rule" query in DeSerialize can find it.
                objNode = objDoc.CreateElement("Rule")

                objNode.SetAttribute("Name", Me.Name)
                objNode.SetAttribute("Owner", Me.Owner)
                objNode.SetAttribute("ServerType", CType(Me.DBManager.ServerType, Integer))
                objNode.SetAttribute("ServerName", Me.DBManager.ServerName)
                objNode.SetAttribute("Database", Me.DBManager.DatabaseName)

                Return objNode.OuterXml

            Catch oEX As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "SerializeToXML", "")

            Finally
                objDoc = Nothing
                objNode = Nothing
            End Try
        End Function


        ''' <summary>
        ''' Fixed at 16 for every rule, and assigned values are ignored.
        ''' </summary>
        Public Overloads Property NodeType() As Integer Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable.NodeType
            Get
                Return 16
            End Get
            Set(ByVal Value As Integer)
                ' do nothing
            End Set
        End Property
    End Class
End Namespace
