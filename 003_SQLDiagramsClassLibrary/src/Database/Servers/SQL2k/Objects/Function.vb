' Models a SQL Server user-defined function as a database object that can be shown in the tree
' view and drawn on relationship diagrams. An instance is built either from a DBManager plus name
' and owner, or from the XML that SerializeToXML produces. In the XML case, DeSerialize reads the
' attributes back and has a DiagramResolver find the server connection from the root tree node.
' Once DBManager is set, the script, relationship and parameter methods hand the work to it and
' reshape the SQLDMO results it returns. Failures in the working methods go to
' ErrorHandlerHelper.RaiseError with a label saying where they happened.
Option Strict Off
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports System.Xml
Imports SQLDiagrams_Class_Library.Diagrams
Imports SQLDiagrams_Class_Library.Diagrams.ERM

Namespace Database.Servers.SQL2k.Objects

    Public Class [Function]
        Inherits DatabaseObject
        Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable
        Implements IRelationshipsDiagramProvider

        ''' <summary>
        ''' Passed to ErrorHandlerHelper.RaiseError so that reported errors name this class.
        ''' </summary>
        Private Const CLASS_NAME As String = "SQL2k.Objects.Function"

        ''' <summary>
        ''' The getter always returns the same constant, and the setter ignores its value, so a
        ''' node's type cannot be changed through this property.
        ''' </summary>
        Public Property NodeType() As Integer Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable.NodeType
            Get
                Return 13
            End Get

            Set(ByVal Value As Integer)
                ' not used
            End Set
        End Property

        ''' <summary>
        ''' The base constructor receives the DBManager before Name and Owner are set, so the object
        ''' is tied to a server as soon as it exists.
        ''' </summary>
        Public Sub New(ByVal objDBManager As DBManager, ByVal szName As String, ByVal szOwner As String)

            MyBase.New(objDBManager)

            Try

                Me.Name = szName
                Me.Owner = szOwner
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
            End Try

        End Sub

        ''' <summary>
        ''' Unlike the other constructor, this one does not pass a DBManager to the base. DBManager
        ''' is assigned only inside DeSerialize, so it stays unset if the XML cannot be parsed.
        ''' </summary>
        Public Sub New(ByVal szXML As String, ByVal objRootTreeNode As UltraTreeNode)

            Try

                Me.DeSerialize(szXML, objRootTreeNode)

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "XML version")
            End Try

        End Sub

        ''' <summary>
        ''' Reverses SerializeToXML. It expects a Function element carrying Name, Owner, ServerType,
        ''' ServerName and Database attributes. A missing attribute makes GetNamedItem return
        ''' Nothing, and the InnerText call then fails into the Catch block.
        ''' </summary>
        Private Sub DeSerialize(ByVal szXML As String, ByVal objRootTreeNode As UltraTreeNode)

            Const PROCEDURE_NAME As String = "DeSerialize"

            Dim objXMLRootNode As XmlNode
            Dim objXMLDocument As New System.Xml.XmlDocument
            Dim objDiagramResolver As New DiagramResolver

            Try

                objXMLDocument.LoadXml(szXML)

                ' The //Function path matches the first Function element at any depth, so the XML
                ' may be wrapped in other elements.
                objXMLRootNode = objXMLDocument.SelectSingleNode("//Function")

                ''''''''''''''''''''''''
                ''' first the entity
                Me.Name = objXMLRootNode.Attributes.GetNamedItem("Name").InnerText
                ' ServerType is stored as an integer string by SerializeToXML, and CType converts
                ' it back to SERVER_TYPE. For example, "1" becomes the enum member whose value is
                ' 1.
                Me.Owner = objXMLRootNode.Attributes.GetNamedItem("Owner").InnerText

                ' now recreate the server object
                Me.DBManager = objDiagramResolver.ResolveServer(objRootTreeNode, _
                CType(objXMLRootNode.Attributes.GetNamedItem("ServerType").InnerText, SERVER_TYPE), objXMLRootNode.Attributes.GetNamedItem("ServerName").InnerText, _
                objXMLRootNode.Attributes.GetNamedItem("Database").InnerText)

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, PROCEDURE_NAME, szXML)
            Finally

                objXMLRootNode = Nothing
                objXMLDocument = Nothing
                ' The resolver is disposed in Finally, so it is released even when parsing or
                ' resolving the server fails.
                objDiagramResolver.Dispose()

            End Try

        End Sub

        ''' <summary>
        ''' Left empty, so a function's tree node gets no child nodes.
        ''' </summary>
        Public Sub TreeView_Populate(ByRef objNode As UltraTreeNode) Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable.TreeView_Populate

        End Sub

        Public ReadOnly Property DatabaseName() As String Implements IDiagramProvider.DatabaseName
            Get
                Return Me.DBManager.DatabaseName

            End Get
        End Property

        Public ReadOnly Property ServerName() As String Implements IDiagramProvider.ServerName
            Get
                Return Me.DBManager.ServerName
            End Get
        End Property

        ''' <summary>
        ''' Delegates to DBManager, passing the function object type, two True flags and the SQLDMO
        ''' option for no extra script type. Errors here are reported under the function's name
        ''' instead of CLASS_NAME.
        ''' </summary>
        Public Function GetSQLScript() As String Implements IRelationshipsDiagramProvider.GetSQLScript
            Try

                Return Me.DBManager.GetObjectTSQLScript(Me.Name, Me.Owner, SQLDiagrams_Class_Library.Database.Servers.SQL2k.DBManager.DBOBJECT_TYPE.DBOBJECT_FUNCTION, True, True, SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_None)
            Catch
                ErrorHandlerHelper.RaiseError(Me.Name, "GetSQLScript", "")
            End Try
        End Function

        ''' <summary>
        ''' Builds one Relationship row per dependency, each with a matching ObjectA row for this
        ''' function and an ObjectB row for the other object. It runs two passes: first the objects
        ''' this function depends on (Parents), then the objects that depend on it (Children).
        ''' </summary>
        Public Function GetRelationships() As dsRelationshipsResultset Implements IRelationshipsDiagramProvider.GetRelationships

            Const PROCEDURE_NAME As String = "GetRelationships"

            Dim objDS As dsRelationshipsResultset
            Dim objDependencies As SQLDMO.QueryResults2
            Dim iCount, i As Integer
            Dim objRelationshipRow As dsRelationshipsResultset.RelationshipRow
            Dim objThisObject As SQLDMO.QueryResults2

            Dim objRelatedObjectType As SQLDMO.SQLDMO_OBJECT_TYPE
            Dim objRelationshipStereotype As RelationshipsLine.STEREOTYPE_TYPE
            Dim objRelationshipType As RelationshipsLine.RELATIONSHIP_TYPE

            Try

                ' create the blank dataset
                objDS = New dsRelationshipsResultset

                objDependencies = Me.DBManager.Function_GetDependencies(Me.Name, Me.Owner, SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents)

                If Not IsNothing(objDependencies) Then

                    ' SQLDMO result rows are 1-based, so the loop runs from 1 to Rows and does
                    ' nothing when there are none. Column 1 holds the object type, column 2 the
                    ' name and column 3 the owner.
                    iCount = objDependencies.Rows

                    ' Function references data objts
                    For i = 1 To iCount

                        ' This refers to the same results object as objDependencies, not to a
                        ' single row; row i is chosen in each GetColumn call.
                        objThisObject = objDependencies

                        ' first get the relationship type
                        Me.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_UserDefinedFunction, CType(objThisObject.GetColumnBigInt(i, 1), SQLDMO.SQLDMO_OBJECT_TYPE), Me.Name, Me.Owner, objThisObject.GetColumnString(i, 2), objThisObject.GetColumnString(i, 3), Me.DBManager, objRelationshipType, objRelationshipStereotype)

                        ' The two passes differ in the fourth argument here: 2 for parents and 3
                        ' for children.
                        objRelationshipRow = objDS.Relationship.AddRelationshipRow("", objRelationshipType, objRelationshipStereotype, 2, 1)
                        objDS.ObjectA.AddObjectARow(Me.Name, Me.Owner, 3, Me.DBManager.ServerName, Me.DBManager.ServerType, Me.DBManager.DatabaseName, objRelationshipRow)
                        objDS.ObjectB.AddObjectBRow(objThisObject.GetColumnString(i, 2), objThisObject.GetColumnString(i, 3), Me.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(objThisObject.GetColumnBigInt(i, 1), SQLDMO.SQLDMO_OBJECT_TYPE)), Me.DBManager.ServerName, Me.DBManager.ServerType, Me.DBManager.DatabaseName, objRelationshipRow)

                        objThisObject = Nothing

                    Next

                End If

                objDependencies = Me.DBManager.Function_GetDependencies(Me.Name, Me.Owner, SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children)

                If Not IsNothing(objDependencies) Then

                    iCount = objDependencies.Rows

                    Dim objDependantObject As SQLDMO.QueryResults2

                    For i = 1 To iCount

                        objDependantObject = objDependencies

                        ' first get the relationship type
                        Me.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(CType(objDependantObject.GetColumnBigInt(i, 1), SQLDMO.SQLDMO_OBJECT_TYPE), SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_UserDefinedFunction, objDependantObject.GetColumnString(i, 2), objDependantObject.GetColumnString(i, 3), Me.Name, Me.Owner, Me.DBManager, objRelationshipType, objRelationshipStereotype)

                        objRelationshipRow = objDS.Relationship.AddRelationshipRow("", objRelationshipType, objRelationshipStereotype, 3, 1)
                        objDS.ObjectA.AddObjectARow(Me.Name, Me.Owner, 3, Me.DBManager.ServerName, Me.DBManager.ServerType, Me.DBManager.DatabaseName, objRelationshipRow)
                        objDS.ObjectB.AddObjectBRow(objDependantObject.GetColumnString(i, 2), objDependantObject.GetColumnString(i, 3), _
                        Me.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(objDependantObject.GetColumnString(i, 1), SQLDMO.SQLDMO_OBJECT_TYPE)), Me.DBManager.ServerName, Me.DBManager.ServerType, Me.DBManager.DatabaseName, objRelationshipRow)

                        objDependantObject = Nothing

                    Next

                End If

                ' The result is assigned to the function name before Finally runs, so setting
                ' objDS to Nothing afterwards does not clear the returned dataset.
                GetRelationships = objDS

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, PROCEDURE_NAME, "IRelationshipsDiagramProvider")
            Finally
                objDependencies = Nothing
                objDS = Nothing
            End Try

        End Function

        Public Function GetFields() As Collection Implements IRelationshipsDiagramProvider.GetFields

            Dim bTRUE As Boolean = True

            Dim iCount, i As Integer
            Dim objColumn As SQLDMO.Column
            Dim objResults As SQLDMO.QueryResults
            Dim objCollection As New Collection

            Try

                objResults = Me.DBManager.Function_GetParameters(Me.Name, Me.Owner)

                ' Unlike GetRelationships, this does not check for Nothing first. A missing result
                ' fails into the Catch block.
                iCount = objResults.Rows

                For i = 1 To iCount
                    With objResults
                        objCollection.Add(.GetColumnString(i, 1) & " " & .GetColumnString(i, 2) & "(" & .GetColumnString(i, 3) & ")" & IIf(.GetColumnBool(i, 5) = bTRUE, " OUTPUT", ""))
                    End With
                    objColumn = Nothing
                Next

                GetFields = objCollection

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetFields", "")

            Finally
                objResults = Nothing
            End Try

        End Function

        ''' <summary>
        ''' Writes the same five attributes that DeSerialize reads. The element is never appended to
        ''' the document, but OuterXml still returns its markup, for example &lt;Function Name="f"
        ''' Owner="dbo" ServerType="1" ServerName="s" Database="d" /&gt;.
        ''' </summary>
        Public Function SerializeToXML() As String Implements IRelationshipsDiagramProvider.SerializeToXML

            Dim objRootElem As XmlElement
            Dim objDoc As New XmlDocument

            Try

                objRootElem = objDoc.CreateElement("Function")

                objRootElem.SetAttribute("Name", Me.Name)
                objRootElem.SetAttribute("Owner", Me.Owner)

                ' The enum is written as its integer value so that DeSerialize can convert it back
                ' with CType.
                objRootElem.SetAttribute("ServerType", CStr(CInt(Me.DBManager.ServerType())))
                objRootElem.SetAttribute("ServerName", Me.DBManager.ServerName)
                objRootElem.SetAttribute("Database", Me.DBManager.DatabaseName)

                SerializeToXML = objRootElem.OuterXml

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "SerializeToXML", "")
            Finally

                objDoc = Nothing
                objRootElem = Nothing
            End Try

        End Function

    End Class

End Namespace
