' Represents a SQL Server trigger, reached through SQLDMO, both as a tree node and as a source for
' relationship diagrams, identified by name, owner and the DBManager for its server and database.
' It is built either from a name and owner or from XML carrying the attributes that SerializeToXML
' writes; in the XML case the DBManager is found again by a DiagramResolver starting from the
' tree's root node. GetRelationships queries the DBManager twice, once for each direction of the
' trigger's dependencies, and turns each returned row into a Relationship row linked to an ObjectA
' row for the trigger and an ObjectB row for the other object. The constructors and the script,
' relationship, field and serialization methods catch any exception and pass it to RaiseError.
Imports SQLDMO
Imports System.Xml
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k.DBManager
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects
Imports SQLDiagrams_Class_Library.GUI
Imports SQLDiagrams_Class_Library.Diagrams.ERM.RelationshipsLine
Imports SQLDiagrams_Class_Library.Serialization
Imports SQLDiagrams_Class_Library.Diagrams
Imports Infragistics.Win.UltraWinTree

Namespace Database.Servers.SQL2k.Objects
    Public Class Trigger
        Inherits DatabaseObject
        Implements ITreeViewNodeContainable
        Implements IRelationshipsDiagramProvider

        ''' <summary>
        ''' Source name passed to RaiseError by every handler here except GetSQLScript, which passes
        ''' the trigger's own name instead.
        ''' </summary>
        Private Const CLASS_NAME As String = "SQL2k.Objects.Trigger"

        Public Overloads Property NodeType() As Integer Implements ITreeViewNodeContainable.NodeType
            Get
                ' Always TRIGGER; the setter discards its value, so assigning NodeType has no
                ' effect.
                NodeType = TREEVIEW_NODE_TYPE.TRIGGER
            End Get
            Set(ByVal Value As Integer)
                'Do nothing.
            End Set
        End Property

        ''' <summary>
        ''' The base constructor receives the DBManager first; only the Name and Owner assignments
        ''' are guarded, and a failure in either goes to RaiseError.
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
        ''' All state, DBManager included, comes from the XML; the tree node is needed only so the
        ''' resolver can find the matching server.
        ''' </summary>
        Public Sub New(ByVal szXML As String, ByVal objRootTreeNode As UltraTreeNode)

            Try
                DeSerialize(szXML, objRootTreeNode)
            Catch
                'There was an error.  Notify the user.
                RaiseError(CLASS_NAME, "New", "XML version")
            End Try

        End Sub

        Private Sub DeSerialize(ByVal szXML As String, ByVal objRootTreeNode As UltraTreeNode)

            Dim objDoc As New XmlDocument
            Dim objDiagramResolver As DiagramResolver
            Dim objNode As XmlNode

            objDiagramResolver = New DiagramResolver

            Try
                objDoc.LoadXml(szXML)
                ' "//Trigger" takes the first Trigger element at any depth, so either the bare
                ' element or a larger document containing it works; if none exists objNode is
                ' Nothing and the next line throws into the Catch.
                objNode = objDoc.SelectSingleNode("//Trigger")

                Me.Name = objNode.Attributes.GetNamedItem("Name").InnerText
                Me.Owner = objNode.Attributes.GetNamedItem("Owner").InnerText

                ' ServerType is stored as the enum's numeric text, because SerializeToXML writes
                ' it with CStr, so a stored "2" converts back to the SERVER_TYPE member whose
                ' value is 2.
                Me.DBManager = objDiagramResolver.ResolveServer(objRootTreeNode, CType(objNode.Attributes.GetNamedItem("ServerType").InnerText, SERVER_TYPE), _
                                                                                 CStr(objNode.Attributes.GetNamedItem("ServerName").InnerText), _
                                                                                 CStr(objNode.Attributes.GetNamedItem("Database").InnerText))

            Catch
                ' The whole XML string is passed as context so the failing input can be seen.
                RaiseError(CLASS_NAME, "DeSerialize", szXML)
            Finally
                objNode = Nothing
                objDoc = Nothing
                ' The resolver is created before the Try, so it is never Nothing here and is
                ' disposed whether or not parsing succeeded.
                objDiagramResolver.Dispose()
            End Try

        End Sub

        Public Sub TreeView_Populate(ByRef objNode As UltraTreeNode) Implements ITreeViewNodeContainable.TreeView_Populate
            'Trigger's cannot have dependents and are a parent-only object.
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
        ''' Delegates to the DBManager with the trigger object type; if it throws, RaiseError is
        ''' called and, if that returns, the result stays Nothing.
        ''' </summary>
        Public Function GetSQLScript() As String Implements IRelationshipsDiagramProvider.GetSQLScript

            Try
                GetSQLScript = Me.DBManager.GetObjectTSQLScript(Me.Name, Me.Owner, DBOBJECT_TYPE.DBOBJECT_TRIGGER, True, True, SQLDMO_SCRIPT_TYPE.SQLDMOScript_None)
            Catch
                RaiseError(Me.Name, "GetSQLScript", "")
            End Try

        End Function

        ''' <summary>
        ''' Builds the diagram data in two passes, first the objects on the parents side of the
        ''' trigger, then those on the children side, adding one Relationship, ObjectA and ObjectB
        ''' row per dependency row.
        ''' </summary>
        Public Function GetRelationships() As dsRelationshipsResultset Implements Diagrams.IRelationshipsDiagramProvider.GetRelationships

            Dim objDriData As QueryResults2
            Dim iRows As Integer
            Dim i As Integer
            Dim iRelationship As RELATIONSHIP_TYPE
            Dim enmStereotype As STEREOTYPE_TYPE
            Dim rowRelationship As dsRelationshipsResultset.RelationshipRow
            ' Always True, so each check below simply tests whether that flag column is True.
            Dim bJustGetHasAccess As Boolean = True
            Dim objResultset As dsRelationshipsResultset

            Try
                objResultset = New dsRelationshipsResultset

                'Get the dependencies of this trigger.
                objDriData = Me.DBManager.Trigger_GetDependencies(Me.Name, Me.Owner, SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents)

                'Do we have a non-Nothing recordset?
                If Not IsNothing(objDriData) Then
                    'We have 1+ rows to dump.
                    iRows = objDriData.Rows

                    With objDriData
                        ' Rows and columns are 1-based; a result with zero rows skips the loop and
                        ' adds nothing.
                        For i = 1 To iRows
                            'Unfortunately, the relationships are backwards between DRI and
                            'the ERM class library used by this project.  This is particularly
                            'noticeable with DRI type relationships (in the ERM library, the
                            'milestone uses the FK, not the other way around).  Therefore, ignore
                            'the relationship type from SQLDMO.
                            Me.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(SQLDMO_OBJECT_TYPE.SQLDMOObj_Trigger, CType(CType(.GetColumnBigInt(i, 1), String), SQLDMO_OBJECT_TYPE), Me.Name, Me.Owner, .GetColumnString(i, 2), _
                                                                                .GetColumnString(i, 3), Me.DBManager, iRelationship, enmStereotype)

                            'Adjust the stereotype that we got back based on the type of trigger that
                            'this object is.
                            enmStereotype = STEREOTYPE_TYPE.NONE

                            'Get the type of the parent object.
                            Dim objDRITrigger As QueryResults2

                            ' Queried again for every parent row, and only row 1 of the result is
                            ' read; if it returns Nothing the stereotype stays NONE.
                            objDRITrigger = Me.DBManager.Trigger_GetType(Me.Name, Me.Owner)

                            If Not IsNothing(objDRITrigger) Then
                                With objDRITrigger
                                    ' Row 1's columns map as 1 update, 2 delete, 3 insert, 4 after
                                    ' and 5 instead of, and each True flag adds its value, so
                                    ' columns 3 and 4 True give FIRES_ON_INSERT + FIRES_AFTER.
                                    If .GetColumnBool(1, 2) = bJustGetHasAccess Then
                                        enmStereotype += STEREOTYPE_TYPE.FIRES_ON_DELETE
                                    End If

                                    If .GetColumnBool(1, 4) = bJustGetHasAccess Then
                                        enmStereotype += STEREOTYPE_TYPE.FIRES_AFTER
                                    End If

                                    If .GetColumnBool(1, 3) = bJustGetHasAccess Then
                                        enmStereotype += STEREOTYPE_TYPE.FIRES_ON_INSERT
                                    End If

                                    If .GetColumnBool(1, 5) = bJustGetHasAccess Then
                                        enmStereotype += STEREOTYPE_TYPE.FIRES_INSTEAD_OF
                                    End If

                                    If .GetColumnBool(1, 1) = bJustGetHasAccess Then
                                        enmStereotype += STEREOTYPE_TYPE.FIRES_ON_UPDATE
                                    End If
                                End With
                            End If

                            'Add the row to the resultset.
                            rowRelationship = objResultset.Relationship.AddRelationshipRow("", iRelationship, enmStereotype, 2, 1)
                            ' ObjectA is always the trigger itself with the literal shape type 4,
                            ' in both passes.
                            objResultset.ObjectA.AddObjectARow(Me.Name, Me.Owner, _
                                                                   4, Me.DBManager.ServerName, _
                                                                   Me.DBManager.ServerType, Me.DBManager.DatabaseName, rowRelationship)
                            ' Column 2 is the other object's name, column 3 its owner, and column
                            ' 1 its type, which is mapped to a diagram shape type.
                            objResultset.ObjectB.AddObjectBRow(.GetColumnString(i, 2), .GetColumnString(i, 3), _
                                                                   Me.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(.GetColumnBigInt(i, 1)), _
                                                                   Me.DBManager.ServerName, Me.DBManager.ServerType, _
                                                                   Me.DBManager.DatabaseName, rowRelationship)
                        Next
                    End With
                End If

                'Get who the trigger depends on and put it in the resultset.
                objDriData = Me.DBManager.Trigger_GetDependencies(Me.Name, Me.Owner, SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children)

                ' In this pass the mapping call takes the other object first and the trigger
                ' second, the reverse of the first pass, and its stereotype is kept as returned
                ' rather than rebuilt from trigger flags.
                If Not IsNothing(objDriData) Then
                    'We have 1+ rows to dump.
                    iRows = objDriData.Rows

                    With objDriData
                        For i = 1 To iRows
                            'Map the object types to a relationship type and also map the stereotypes.
                            Me.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(CType(CType(.GetColumnBigInt(i, 1), String), SQLDMO_OBJECT_TYPE), SQLDMO_OBJECT_TYPE.SQLDMOObj_Trigger, .GetColumnString(i, 2), _
                                                                                .GetColumnString(i, 3), Me.Name, Me.Owner, Me.DBManager, iRelationship, enmStereotype)

                            'Add the row to the resultset.
                            rowRelationship = objResultset.Relationship.AddRelationshipRow("", iRelationship, enmStereotype, 3, 1)
                            objResultset.ObjectA.AddObjectARow(Me.Name, Me.Owner, _
                                                                   4, Me.DBManager.ServerName, _
                                                                   Me.DBManager.ServerType, Me.DBManager.DatabaseName, rowRelationship)
                            objResultset.ObjectB.AddObjectBRow(.GetColumnString(i, 2), .GetColumnString(i, 3), _
                                                                   Me.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(.GetColumnString(i, 1)), _
                                                                   Me.DBManager.ServerName, Me.DBManager.ServerType, _
                                                                   Me.DBManager.DatabaseName, rowRelationship)
                        Next
                    End With
                End If

                ' The result is assigned before the Finally clears the local, so the caller still
                ' receives the dataset; on an exception RaiseError runs and the result stays
                ' Nothing.
                GetRelationships = objResultset

            Catch
                RaiseError(CLASS_NAME, "GetRelationships", "IRelationshipsDiagramProvider")
            Finally
                objDriData = Nothing
                objResultset = Nothing
            End Try

        End Function

        Public Function GetFields() As Collection Implements Diagrams.IRelationshipsDiagramProvider.GetFields
            'No fields here.

            Try
                Dim colNothing As Collection

                ' A new empty Collection on every call, so callers can iterate it without a
                ' Nothing check.
                colNothing = New Collection

                GetFields = colNothing

            Catch
                RaiseError(CLASS_NAME, "GetFields", "")
            End Try

        End Function

        Public Function SerializeToXML() As String Implements IRelationshipsDiagramProvider.SerializeToXML

            Dim objDoc As New System.Xml.XmlDocument
            Dim objTriggerTag As System.Xml.XmlElement

            Try
                ' The element is never appended to the document; OuterXml yields just a
                ' self-contained element such as <Trigger Name="x" Owner="y" ServerType="1"
                ' ServerName="s" Database="d" />, whose attributes are the ones DeSerialize reads
                ' back.
                objTriggerTag = objDoc.CreateElement("Trigger")
                objTriggerTag.SetAttribute("Name", Me.Name)
                objTriggerTag.SetAttribute("Owner", Me.Owner)
                objTriggerTag.SetAttribute("ServerType", CStr(Me.DBManager.ServerType))
                objTriggerTag.SetAttribute("ServerName", Me.DBManager.ServerName)
                objTriggerTag.SetAttribute("Database", Me.DBManager.DatabaseName)

                SerializeToXML = objTriggerTag.OuterXml
            Catch
                RaiseError(CLASS_NAME, "SerializeToXML", "")
            Finally
                objDoc = Nothing
                objTriggerTag = Nothing
            End Try

        End Function

    End Class

End Namespace
