' Represents a SQL Server 2000 default for diagrams. It is built either live, from a DBManager
' plus name and owner, or from the XML that SerializeToXML writes. That XML holds the name, the
' owner and the server connection keys. DeSerialize reads them back and reattaches a DBManager by
' searching the tree through DiagramResolver.ResolveServer. With a DBManager set, GetRelationships
' turns the default's SQL-DMO child dependencies into a dsRelationshipsResultset, and GetSQLScript
' and the connection properties read through that DBManager.
Option Strict On
Option Explicit On 

Imports Infragistics.Win.UltraWinTree
Imports System.Xml
Imports SQLDiagrams_Class_Library.Diagrams
Imports SQLDiagrams_Class_Library.Diagrams.ERM

Namespace Database.Servers.SQL2k.Objects

	Public Class [Default]
		Inherits DatabaseObject
		Implements GUI.ITreeViewNodeContainable, Diagrams.IRelationshipsDiagramProvider

		Private Const CLASS_NAME As String = "SQL2k.Objects.Default"

		''' <summary>
		''' Live construction: the base class receives the DBManager, and only name and owner are
		''' set here.
		''' </summary>
		Public Sub New(ByVal objDBManager As DBManager, _
				  ByVal szName As String, _
				  ByVal szOwner As String)
			MyBase.New(objDBManager)

			Try
				'Set required properties
				Name = szName
				Owner = szOwner
			Catch ex As Exception
				ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
			End Try
		End Sub

		''' <summary>
		''' XML construction: DeSerialize sets the DBManager. If no tree node matches the saved
		''' server, CType(Nothing) leaves DBManager as Nothing, and the members that read through it
		''' cannot work.
		''' </summary>
		Public Sub New(ByVal szXML As String, _
				ByVal objRootTreeNode As UltraTreeNode)
			Try
				DeSerialize(szXML, objRootTreeNode)
			Catch ex As Exception
				ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "XML version")
			End Try
		End Sub

		Private Sub DeSerialize(ByVal szXML As String, _
					   ByVal objRootTreeNode As UltraTreeNode)

			Dim objXMLDoc As XmlDocument = New XmlDocument
			Dim objDiagramResolver As New DiagramResolver
			Dim objRoot As XmlNode

			Try
				' Stops LoadXml from resolving external resources such as DTDs or entities that
				' the XML refers to.
				objXMLDoc.XmlResolver = Nothing
				objXMLDoc.LoadXml(szXML)

				' Takes the first Default element anywhere in the document. SerializeToXML writes
				' it as the only element, with the attribute names read below.
				objRoot = objXMLDoc.SelectSingleNode("//Default")
				Me.Name = objRoot.Attributes.GetNamedItem("Name").InnerText
				Me.Owner = objRoot.Attributes.GetNamedItem("Owner").InnerText

				' ServerType is stored as the enum's numeric text, written by CStr in
				' SerializeToXML, and CType turns it back into SERVER_TYPE. The round trip
				' therefore relies on the enum's numbers staying the same.
				Me.DBManager = CType(objDiagramResolver.ResolveServer(objRootTreeNode, _
																	 CType(objRoot.Attributes.GetNamedItem("ServerType").InnerText, SERVER_TYPE), _
																	 objRoot.Attributes.GetNamedItem("ServerName").InnerText, _
																	 objRoot.Attributes.GetNamedItem("Database").InnerText), DBManager)
			Catch ex As Exception
				ErrorHandlerHelper.RaiseError(CLASS_NAME, "DeSerialize", szXML)
			Finally
				objRoot = Nothing
				objXMLDoc = Nothing
				' Runs on success and on failure; the resolver holds nothing.
				objDiagramResolver.Dispose()
			End Try
		End Sub

#Region "ITreeViewNodeContainable Members"

		''' <summary>
		''' Always reports DEFAULT; assigning a value has no effect.
		''' </summary>
		Public Property NodeType() As Integer Implements GUI.ITreeViewNodeContainable.NodeType
			Get
				Return TREEVIEW_NODE_TYPE.DEFAULT
			End Get

			Set(ByVal Value As Integer)

			End Set
		End Property

		''' <summary>
		''' Adds nothing, so a default's tree node gets no child nodes.
		''' </summary>
		Public Sub TreeView_Populate(ByRef objNode As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements GUI.ITreeViewNodeContainable.TreeView_Populate

		End Sub

#End Region

#Region "Connection properties"

		Public ReadOnly Property DatabaseName() As String Implements Diagrams.IDiagramProvider.DatabaseName
			Get
				' Reads through DBManager, so it needs a constructor or DeSerialize to have set
				' it.
				Return Me.DBManager.DatabaseName
			End Get
		End Property

		Public ReadOnly Property ServerName() As String Implements Diagrams.IDiagramProvider.ServerName
			Get
				Return Me.DBManager.ServerName()
			End Get
		End Property

#End Region

#Region "SQL script support"

		Public Function GetSQLScript() As String Implements Diagrams.IRelationshipsDiagramProvider.GetSQLScript
			Try
				' Delegates script generation to DBManager, passing the name, the owner, the
				' default object kind and fixed option arguments.
				Return Me.DBManager.GetObjectTSQLScript(Me.Name, _
																		  Me.Owner, _
																		  DBManager.DBOBJECT_TYPE.DBOBJECT_DEFAULT, _
																		  True, _
																		  True, _
																		  CType(0, SQLDMO.SQLDMO_SCRIPT_TYPE))
			Catch ex As Exception
				ErrorHandlerHelper.RaiseError(Me.Name, "GetSQLScript", "")
			End Try
		End Function

#End Region

#Region "IRelationshipsDiagramProvider Members"

		Public Function GetRelationships() As dsRelationshipsResultset Implements Diagrams.IRelationshipsDiagramProvider.GetRelationships
			Dim objDependenciesResultset As SQLDMO.QueryResults2
			Dim objRelationships As dsRelationshipsResultset
			Dim lngNumberOfDependencies As Integer
			Dim lngIndex As Integer
			Dim objRelationshipRow As dsRelationshipsResultset.RelationshipRow
			Dim enmRelationshipType As Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE
			Dim enmStereotype As Diagrams.ERM.RelationshipsLine.STEREOTYPE_TYPE

			Try
				' Filled from the SQL-DMO children dependencies of this default, with three linked
				' rows per dependency.
				objRelationships = New dsRelationshipsResultset


				'Get dependencies
				objDependenciesResultset = Me.DBManager.Default_GetDependencies(Me.Name, _
																				   Me.Owner, _
																			SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children)

				'Convert to dsRelationshipsResultset
				If Not IsNothing(objDependenciesResultset) Then
					' If SQL-DMO returns Nothing, no rows are added and an empty dataset is
					' returned.
					lngNumberOfDependencies = objDependenciesResultset.Rows

					' SQL-DMO result rows and columns are 1-based: column 1 is the dependent
					' object's type, 2 its name and 3 its owner.
					For lngIndex = 1 To lngNumberOfDependencies
						With objDependenciesResultset
							' The relationship type and stereotype passed here, computed from the
							' dependent object's type with this default as the other side, are the
							' values stored in the row below.
							Me.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(CType(.GetColumnBigInt(lngIndex, 1), SQLDMO.SQLDMO_OBJECT_TYPE), _
																					  SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_Default, _
																					  .GetColumnString(lngIndex, 2), _
																					  .GetColumnString(lngIndex, 3), _
																					  Me.Name, _
																					  Me.Owner, _
																					  Me.DBManager, _
																					  enmRelationshipType, _
																					  enmStereotype)
							' Each dependency gives one relationship row with an empty name,
							' direction from object B and one-to-one multiplicity, and the ObjectA
							' and ObjectB rows point to it. For example, 3 dependencies give 3
							' relationship rows, 3 ObjectA rows that are all this default, and 3
							' ObjectB rows, one for each dependency.
							objRelationshipRow = objRelationships.Relationship.AddRelationshipRow("", _
																											  enmRelationshipType, _
																										  enmStereotype, _
																										  CInt(dsRelationshipsResultset.RELATIONSHIP_DIRECTION_TYPES.RELATIONSHIP_DIRECTION_FROM_OBJECT_B), _
																										  CInt(dsRelationshipsResultset.RELATIONSHIP_MULTIPLICITY_TYPES.RELATIONSHIP_MULTIPLICITY_ONE_TO_ONE))
							'Add row to Table - ObjectA parameter (this)
							objRelationships.ObjectA.AddObjectARow(Me.Name, _
																		   Me.Owner, _
																		   Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_DEFAULT, _
																		   Me.DBManager.ServerName, _
																		   Me.DBManager.ServerType, _
																		   Me.DBManager.DatabaseName, _
																		   objRelationshipRow)
							'Add row to Table - ObjectB parameter (dependency)
							objRelationships.ObjectB.AddObjectBRow(.GetColumnString(lngIndex, 2), _
																		   .GetColumnString(lngIndex, 3), _
																			Me.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(.GetColumnString(lngIndex, 1), SQLDMO.SQLDMO_OBJECT_TYPE)), _
																		   Me.DBManager.ServerName, _
																		   Me.DBManager.ServerType, _
																		   Me.DBManager.DatabaseName, _
																		   objRelationshipRow)
						End With
					Next
				End If

				' The return value is taken before the Finally block clears the local variable, so
				' the caller still receives the dataset.
				Return objRelationships
			Catch ex As Exception
				ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetRelationships", "IRelationshipsDiagramProvider")
			Finally
				objDependenciesResultset = Nothing
				objRelationships = Nothing
			End Try
		End Function

		''' <summary>
		''' Always returns an empty Collection; no column data is gathered.
		''' </summary>
		Public Function GetFields() As Collection Implements Diagrams.IRelationshipsDiagramProvider.GetFields
			Dim objColumns As New Collection

			Try
				Return objColumns
			Catch ex As Exception
				ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetFields", "")
			End Try
		End Function

#End Region

#Region "XML serialization"

		Public Function SerializeToXML() As String Implements Diagrams.IRelationshipsDiagramProvider.SerializeToXML
			Dim objXMLDoc As XmlDocument = New XmlDocument
			Dim objRoot As XmlElement

			Try
				' The element is never appended to objXMLDoc; OuterXml still gives its markup. The
				' attribute names must stay in step with those DeSerialize reads.
				objRoot = objXMLDoc.CreateElement("Default")
				objRoot.SetAttribute("Name", Me.Name)
				objRoot.SetAttribute("Owner", Me.Owner)

				'Server connection parameters
				objRoot.SetAttribute("ServerType", CStr(Me.DBManager.ServerType))
				objRoot.SetAttribute("ServerName", Me.DBManager.ServerName)
				objRoot.SetAttribute("Database", Me.DBManager.DatabaseName)

				' Returns only the element markup, such as <Default Name=".." Owner=".."
				' ServerType=".." ServerName=".." Database=".."/>, with no XML declaration.
				Return objRoot.OuterXml
			Catch ex As Exception
				ErrorHandlerHelper.RaiseError(CLASS_NAME, "SerializeToXML", "")
			Finally
				objXMLDoc = Nothing
				objRoot = Nothing
			End Try
		End Function

#End Region

	End Class

End Namespace
