' Represents one SQL Server 2000 view as a diagram object. It holds the view's name and owner plus
' a DBManager for its server and database. It can be built from a live DBManager or rebuilt from
' XML written by SerializeToXML, so the two must agree on element and attribute names. Tree-view,
' script, column and dependency requests are all answered by calling the DBManager with the view's
' name and owner. GetRelationships turns the view's SQLDMO dependencies, both ways, into rows of a
' dsRelationshipsResultset for a relationships diagram.
Option Explicit On
Option Strict On

Imports SQLDMO


Namespace Database.Servers.SQL2k.Objects
Public Class View
    Inherits SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.DatabaseObject
    Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable
    Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider

    ''' <summary>
    ''' Source name passed to RaiseError by most members here; GetSQLScript passes the view's own
    ''' name instead.
    ''' </summary>
    Private Const CLASS_NAME As String = "SQL2k.Objects.View"


    ' ITreeViewNodeContainable

    ' Properties
    Public Shadows Property NodeType() As Integer Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable.NodeType
        Get
            ' The getter always returns the view node type, and the setter discards any value, so
            ' the type cannot be changed.
            Return TREEVIEW_NODE_TYPE.VIEW
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property
    ' Methods 


    Public Sub New(ByVal objDBManager As DBManager, ByVal szName As String, ByVal szOwner As String)
        ' The DBManager goes to the base class, so every later call that uses Me.DBManager works
        ' without deserializing.
        MyBase.New(objDBManager)

        Try
            Me.Name = szName
            Me.Owner = szOwner
        Catch
            RaiseError(CLASS_NAME, "New", "")
        End Try
    End Sub

    ''' <summary>
    ''' The parameterless base constructor leaves DBManager unset until DeSerialize resolves it from
    ''' the XML.
    ''' </summary>
    Public Sub New(ByVal szXML As String, ByVal objRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode)
        MyBase.New()

        Try
            Call Me.DeSerialize(szXML, objRootTreeNode)
        Catch
            RaiseError(CLASS_NAME, "New", "XML version")
        End Try
    End Sub

    Private Sub DeSerialize(ByVal szXML As String, ByVal objRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode)
        Dim objXMLDocument As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim objXMLNode As System.Xml.XmlNode
        Dim objDiagramResolver As DiagramResolver = New DiagramResolver

        Try
            objXMLDocument.LoadXml(szXML)

            ' The element name is the run-time type name, which is what SerializeToXML writes, so
            ' the round trip matches for this type and any subclass.
            objXMLNode = objXMLDocument.SelectSingleNode("//" & Me.GetType.Name)

            Me.Name = objXMLNode.Attributes.GetNamedItem("Name").InnerText
            Me.Owner = objXMLNode.Attributes.GetNamedItem("Owner").InnerText
            ' ServerType is read back from the numeric text SerializeToXML wrote. The resolver
            ' uses the main tree's root node with server type, server name and database to find
            ' the DBManager this view belongs to.
            Me.DBManager = CType(objDiagramResolver.ResolveServer(objRootTreeNode, CType(objXMLNode.Attributes.GetNamedItem("ServerType").InnerText, SERVER_TYPE), objXMLNode.Attributes.GetNamedItem("ServerName").InnerText, objXMLNode.Attributes.GetNamedItem("Database").InnerText), DBManager)
        Catch
            ' Any failure is reported with the whole XML string as context, including a missing
            ' element or attribute, which makes objXMLNode or GetNamedItem return Nothing.
            RaiseError(CLASS_NAME, "DeSerialize", szXML)
        Finally
            objXMLNode = Nothing
            objXMLDocument = Nothing
            ' The resolver is disposed whether resolution worked or not; the resolved DBManager is
            ' kept in Me.DBManager.
            objDiagramResolver.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Views have no child nodes in the tree, so population is empty.
    ''' </summary>
    Public Sub TreeView_Populate(ByRef objNode As Infragistics.Win.UltraWinTree.UltraTreeNode) _
     Implements GUI.ITreeViewNodeContainable.TreeView_Populate
        ' DO NOTHING
    End Sub


    Public ReadOnly Property DatabaseName() As String Implements SQLDiagrams_Class_Library.Diagrams.IDiagramProvider.DatabaseName
        Get
            Return (Me.DBManager.DatabaseName)
        End Get
    End Property

    Public ReadOnly Property ServerName() As String Implements SQLDiagrams_Class_Library.Diagrams.IDiagramProvider.ServerName
        Get
            Return (Me.DBManager.ServerName)
        End Get
    End Property

    ' Serialization
    Public Function GetSQLScript() As String Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.GetSQLScript
        Try
            ' Delegates scripting to the DBManager, which is told this is a view; the two True
            ' flags and Nothing are passed through unchanged.
            Return (Me.DBManager.GetObjectTSQLScript(Me.Name, Me.Owner, DBManager.DBOBJECT_TYPE.DBOBJECT_VIEW, True, _
             True, Nothing))
        Catch
            RaiseError(Me.Name, "GetSQLScript", "")
        End Try
    End Function

    ''' <summary>
    ''' Each dependency becomes three linked rows: a relationship row, an ObjectA row for this view
    ''' and an ObjectB row for the other object. For example, if the parents query returns two rows
    ''' and the children query one, the resultset ends with three relationships, three ObjectA rows
    ''' and three ObjectB rows.
    ''' </summary>
    Public Function GetRelationships() As dsRelationshipsResultset Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.GetRelationships
        Dim iCounter As Integer
        Dim iRows As Integer
        Dim objResultset As dsRelationshipsResultset
        Dim objRelatationship As dsRelationshipsResultset.RelationshipRow
        Dim objQueryResults As QueryResults2
        Dim objRelationshipType As SQLDiagrams_Class_Library.Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE
        Dim objStereotype As SQLDiagrams_Class_Library.Diagrams.ERM.RelationshipsLine.STEREOTYPE_TYPE

        Try
            objResultset = New dsRelationshipsResultset

            ' Get the View dependencies
            ' ... 1. Views
            ' ... 2. Stored procedures
            ' ... 3. User defined functions
            objQueryResults = CType(Me.DBManager.View_GetDependencies(Me.Name, Me.Owner, SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents), QueryResults2)
            ' A query may return Nothing, and that direction then adds no rows; a result with zero
            ' rows also adds none, since the loop runs 1 to 0.
            If Not IsNothing(objQueryResults) Then
                ' Relationships:        Self   uses   Other
                ' Matching tag types:   Self   <-     Other
                iRows = objQueryResults.Rows
                ' SQLDMO result rows and columns are 1-based: column 1 holds the object type,
                ' column 2 the name and column 3 the owner.
                For iCounter = 1 To iRows
                    ' The view is passed first as the user and the other object second. The
                    ' relationship type and stereotype variables passed last are then stored on
                    ' the relationship row.
                    Call Me.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(SQLDMO_OBJECT_TYPE.SQLDMOObj_View, CType(objQueryResults.GetColumnBigInt(iCounter, 1), SQLDMO_OBJECT_TYPE), Me.Name, Me.Owner, objQueryResults.GetColumnString(iCounter, 2), objQueryResults.GetColumnString(iCounter, 3), DBManager, objRelationshipType, objStereotype)

                    ' Parent rows point the relationship towards object B, the object this view
                    ' uses, and are always one-to-one.
                    objRelatationship = objResultset.Relationship.AddRelationshipRow("", objRelationshipType, objStereotype, CType(dsRelationshipsResultset.RELATIONSHIP_DIRECTION_TYPES.RELATIONSHIP_DIRECTION_TO_OBJECT_B, Integer), CType(dsRelationshipsResultset.RELATIONSHIP_MULTIPLICITY_TYPES.RELATIONSHIP_MULTIPLICITY_ONE_TO_ONE, Integer))
                    objResultset.ObjectA.AddObjectARow(Me.Name, Me.Owner, CInt(SQLDiagrams_Class_Library.Database.Servers.SQL2k.DBManager.DBOBJECT_TYPE.DBOBJECT_VIEW), Me.DBManager.ServerName, CType(Me.DBManager.ServerType, Integer), Me.DBManager.DatabaseName, objRelatationship)
                    objResultset.ObjectB.AddObjectBRow(objQueryResults.GetColumnString(iCounter, 2), objQueryResults.GetColumnString(iCounter, 3), CType(Me.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(objQueryResults.GetColumnBigInt(iCounter, 1), SQLDMO_OBJECT_TYPE)), Integer), Me.DBManager.ServerName, CType(Me.DBManager.ServerType, Integer), Me.DBManager.DatabaseName, objRelatationship)
                Next
            End If

            ' The children query lists objects that use this view, so the argument order and the
            ' direction are the reverse of the parents loop.
            objQueryResults = CType(Me.DBManager.View_GetDependencies(Me.Name, Me.Owner, SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children), QueryResults2)
            If Not IsNothing(objQueryResults) Then
                ' Relationships:        Other   uses   Self
                ' Matching tag types:   Other     ->     Self
                iRows = objQueryResults.Rows
                For iCounter = 1 To iRows
                    ' Here the other object comes first and the view second, matching the Other
                    ' uses Self comment.
                    Call Me.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(CType(objQueryResults.GetColumnBigInt(iCounter, 1), SQLDMO_OBJECT_TYPE), SQLDMO_OBJECT_TYPE.SQLDMOObj_View, objQueryResults.GetColumnString(iCounter, 2), objQueryResults.GetColumnString(iCounter, 3), Me.Name, Me.Owner, DBManager, objRelationshipType, objStereotype)

                    ' Direction is from object B, since the other object depends on this view.
                    objRelatationship = objResultset.Relationship.AddRelationshipRow("", objRelationshipType, objStereotype, CInt(dsRelationshipsResultset.RELATIONSHIP_DIRECTION_TYPES.RELATIONSHIP_DIRECTION_FROM_OBJECT_B), CInt(dsRelationshipsResultset.RELATIONSHIP_MULTIPLICITY_TYPES.RELATIONSHIP_MULTIPLICITY_ONE_TO_ONE))
                    objResultset.ObjectA.AddObjectARow(Me.Name, Me.Owner, CType(SQLDiagrams_Class_Library.Database.Servers.SQL2k.DBManager.DBOBJECT_TYPE.DBOBJECT_VIEW, Integer), Me.DBManager.ServerName, CType(Me.DBManager.ServerType, Integer), Me.DBManager.DatabaseName, objRelatationship)
                    objResultset.ObjectB.AddObjectBRow(objQueryResults.GetColumnString(iCounter, 2), objQueryResults.GetColumnString(iCounter, 3), CType(Me.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(objQueryResults.GetColumnString(iCounter, 1), SQLDMO_OBJECT_TYPE)), Integer), Me.DBManager.ServerName, CType(Me.DBManager.ServerType, Integer), Me.DBManager.DatabaseName, objRelatationship)

                Next
            End If

            ' The Finally block then sets the local to Nothing, but Return has already taken the
            ' reference, so the caller still gets the resultset.
            Return objResultset
        Catch
            RaiseError(CLASS_NAME, "GetRelationships", "IRelationshipsDiagramProvider")
        Finally
            objQueryResults = Nothing
            objResultset = Nothing
        End Try
    End Function
    Public Function GetFields() As Microsoft.VisualBasic.Collection Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.GetFields
        Dim objField As SQLDMO.Column
        Dim objSQLObjectList As SQLDMO.SQLObjectList
        Dim objCollection As New Microsoft.VisualBasic.Collection


        Try
            ' Column objects come from the DBManager for this view's name and owner.
            objSQLObjectList = Me.DBManager.View_GetColumns(Me.Name, Me.Owner)
            For Each objField In objSQLObjectList
                With objField
                    ' Each column becomes one string of name, datatype and length; a varchar
                    ' column Code of length 10 gives "Code varchar(10)". The key and position
                    ' arguments are Nothing, so items are appended in column order without keys.
                    objCollection.Add(.Name & " " & .Datatype & "(" & CStr(.Length) & ")", Nothing, Nothing, Nothing)
                End With
                objField = Nothing
            Next

            Return objCollection
        Catch
            RaiseError(CLASS_NAME, "GetFields", "")
        Finally
            objSQLObjectList = Nothing
        End Try
    End Function
    Public Function SerializeToXML() As String Implements SQLDiagrams_Class_Library.Diagrams.IRelationshipsDiagramProvider.SerializeToXML
        Dim objXMLDocument As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim objNode As System.Xml.XmlElement

        Try
            ' The element is never appended to the document, but OuterXml still returns its
            ' markup.
            objNode = objXMLDocument.CreateElement(Me.GetType.Name)         ' Get the element name from the name of the type at run time
            objNode.SetAttribute("Name", Me.Name)
            objNode.SetAttribute("Owner", Me.Owner)
            ' ServerType is written as its numeric value, which DeSerialize converts back to
            ' SERVER_TYPE.
            objNode.SetAttribute("ServerType", CStr(Me.DBManager.ServerType))
            objNode.SetAttribute("ServerName", Me.DBManager.ServerName)
            objNode.SetAttribute("Database", Me.DBManager.DatabaseName)

            ' The result is a single self-closing element, such as View with Name, Owner,
            ' ServerType, ServerName and Database attributes.
            Return objNode.OuterXml
        Catch
            RaiseError(CLASS_NAME, "SerializeToXML", "")
        Finally
            objNode = Nothing
            objXMLDocument = Nothing
        End Try
    End Function
End Class
End Namespace
