' Turns a diagram reference (server type, server name, database name, object kind, object name and
' owner) into a live SQL Server 2000 object, and rebuilds such objects from their saved XML. Both
' paths depend on ResolveServer, which walks the tree view below a given root and returns the
' server object of the first database node whose server type, server name and database name all
' match. ResolveToDiagramProvider calls it directly. CreateTagObjectFromXML passes the root node
' to the object's XML constructor, and for Default that constructor resolves its server through
' ResolveServer in the same way. The class keeps no state, so an instance can be created and
' disposed for each call.
Option Strict On
Option Explicit On

Namespace Database.Servers

	Public Class DiagramResolver
		Implements IDisposable
		Implements Diagrams.IDiagramResolver

		Private Const CLASS_NAME As String = "Database.Servers.DiagramResolver"

		''' <summary>
		''' Does no work beyond the base constructor; the Try block is empty.
		''' </summary>
		Public Sub New()
			MyBase.New()

			Try
			Catch ex As Exception
				ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
			End Try
		End Sub

		''' <summary>
		''' Only suppresses finalization; the class holds no resources, so Default.DeSerialize can
		''' call this in its Finally block whatever happened before.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			Try
				GC.SuppressFinalize(Me)
			Catch ex As Exception
				ErrorHandlerHelper.RaiseError(CLASS_NAME, "Dispose", "")
			End Try
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Resolves database objects to relationships ones.
		''' </summary>
		''' <param name="enmServerType">Server type (SQL2k)</param>
		''' <param name="szServerName">Server name</param>
		''' <param name="szDatabaseName">Database name</param>
		''' <param name="enmObjectType">Objects to resolve type</param>
		''' <param name="szObjectName">Objects to resolve names</param>
		''' <param name="szObjectOwner">Objects owners</param>
		''' -----------------------------------------------------------------------------
		Public Function ResolveToDiagramProvider(ByVal objTreeRootNode As Infragistics.Win.UltraWinTree.UltraTreeNode, _
															ByVal enmServerType As Database.Servers.SERVER_TYPE, _
															ByVal szServerName As String, _
															ByVal szDatabaseName As String, _
															ByVal enmObjectType As Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE, _
															ByVal szObjectName As String, _
															ByVal szObjectOwner As String) _
												   As Diagrams.IDiagramProvider Implements Diagrams.IDiagramResolver.ResolveToDiagramProvider

			Dim objServer As Server

			Try
				' Only SQL2k is handled. Any other server type, or an object kind not listed
				' below, leaves both Select blocks without a Return, so the function ends with its
				' default value, Nothing. That is the same result as when no server matches.
				Select Case enmServerType
					Case Database.Servers.SERVER_TYPE.SQL2k

						' Each branch repeats the server lookup and then builds the matching
						' wrapper from name and owner. For example, USER_VIEW with name "vwSales"
						' and owner "dbo" yields a View bound to the matching DBManager.
						Select Case enmObjectType
							Case Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_TABLE
								' CType in the next lines needs the found Server to be a
								' SQL2k.DBManager, because every object constructor here takes
								' that type; any other Server type raises InvalidCastException,
								' which lands in the Catch below.
								objServer = ResolveServer(objTreeRootNode, enmServerType, szServerName, szDatabaseName)

								' Nothing here means no database node under the root matches, so
								' the caller gets Nothing rather than an object without a
								' connection.
								If Not IsNothing(objServer) Then
									Return New Database.Servers.SQL2k.Objects.Table(CType(objServer, Database.Servers.SQL2k.DBManager), szObjectName, szObjectOwner)
								Else
									Return Nothing
								End If

							Case Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_VIEW
								objServer = ResolveServer(objTreeRootNode, enmServerType, szServerName, szDatabaseName)

								If Not IsNothing(objServer) Then
									Return New Database.Servers.SQL2k.Objects.View(CType(objServer, Database.Servers.SQL2k.DBManager), szObjectName, szObjectOwner)
								Else
									Return Nothing
								End If

							Case Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_STOREDPROCEDURE
								objServer = ResolveServer(objTreeRootNode, enmServerType, szServerName, szDatabaseName)

								If Not IsNothing(objServer) Then
									Return New Database.Servers.SQL2k.Objects.StoredProcedure(CType(objServer, Database.Servers.SQL2k.DBManager), szObjectName, szObjectOwner)
								Else
									Return Nothing
								End If

							Case Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_TRIGGER
								objServer = ResolveServer(objTreeRootNode, enmServerType, szServerName, szDatabaseName)

								If Not IsNothing(objServer) Then
									Return New Database.Servers.SQL2k.Objects.Trigger(CType(objServer, Database.Servers.SQL2k.DBManager), szObjectName, szObjectOwner)
								Else
									Return Nothing
								End If

							Case Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_FUNCTION
								objServer = ResolveServer(objTreeRootNode, enmServerType, szServerName, szDatabaseName)

								If Not IsNothing(objServer) Then
									Return New Database.Servers.SQL2k.Objects.[Function](CType(objServer, Database.Servers.SQL2k.DBManager), szObjectName, szObjectOwner)
								Else
									Return Nothing
								End If
							Case Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_DATATYPE
								objServer = ResolveServer(objTreeRootNode, enmServerType, szServerName, szDatabaseName)

								If Not IsNothing(objServer) Then
									Return New Database.Servers.SQL2k.Objects.DataType(CType(objServer, Database.Servers.SQL2k.DBManager), szObjectName, szObjectOwner)
								Else
									Return Nothing
								End If

							Case Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_RULE
								objServer = ResolveServer(objTreeRootNode, enmServerType, szServerName, szDatabaseName)

								If Not IsNothing(objServer) Then
									Return New Database.Servers.SQL2k.Objects.Rule(CType(objServer, Database.Servers.SQL2k.DBManager), szObjectName, szObjectOwner)
								Else
									Return Nothing
								End If

							Case Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_DEFAULT
								objServer = ResolveServer(objTreeRootNode, enmServerType, szServerName, szDatabaseName)

								If Not IsNothing(objServer) Then
									Return New Database.Servers.SQL2k.Objects.[Default](CType(objServer, Database.Servers.SQL2k.DBManager), szObjectName, szObjectOwner)
								Else
									Return Nothing
								End If
						End Select
				End Select
			Catch ex As Exception
				' Failures are reported with the class and method names. This branch itself
				' returns no value.
				ErrorHandlerHelper.RaiseError(CLASS_NAME, "ResolveToDiagramProvider", "")
			End Try
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Tries to resolve the specified server, recursive function...
		''' </summary>
		''' <param name="objTreeRootNode">Root node to explode in search of servers.</param>
		''' <param name="enmServerType">Server type (SQL2k, Oracle9i, cMaps...)</param>
		''' <param name="szServerName">Connection to this server.</param>
		''' <param name="szDatabaseName">Database on this server.</param>
		''' <returns>Server object, nothing otherwise.</returns>
		''' -----------------------------------------------------------------------------
		Public Function ResolveServer(ByVal objTreeRootNode As Infragistics.Win.UltraWinTree.UltraTreeNode, _
										 ByVal enmServerType As Database.Servers.SERVER_TYPE, _
										 ByVal szServerName As String, _
										 ByVal szDatabaseName As String) As Server Implements Diagrams.IDiagramResolver.ResolveServer
			Dim objNode As Infragistics.Win.UltraWinTree.UltraTreeNode
			Dim objServer As Server

            Try
                '********************************************************
                'Need a null check on objTreeRootNode else an
                'ArgumentNullException is thrown.
                '********************************************************
                If Not IsNothing(objTreeRootNode) Then
                    ' Depth-first search in Nodes order that returns on the first match. If two
                    ' nodes describe the same server and database, the one reached earlier wins.
                    For Each objNode In objTreeRootNode.Nodes
                        ' A node whose Tag is a server-database container is tested but never
                        ' descended into. Every other node, with no Tag or with another node type,
                        ' is searched recursively. For example, with Root > Group (no Tag) >
                        ' ServerDB node, the call on Root recurses into Group and finds the
                        ' ServerDB node there.
                        If Not IsNothing(objNode.Tag) AndAlso CType(objNode.Tag, GUI.TreeViewNodeContainer).NodeType = GUI.TREEVIEW_NODE_TYPE.SERVER_DATABASE Then
                            objServer = CType(CType(objNode.Tag, GUI.TreeViewNodeContainer).ContainedObject, Server)

                            '***************************************************************************************************
                            ' No server mapping needed when objects are deserialized when loading diagrams for the same database
                            '***************************************************************************************************
                            With objServer
                                ' All three keys must be equal. A node for server "SRV1" and
                                ' database "Sales2" does not match a request for "SRV1" and
                                ' "Sales", so the loop moves on to the next sibling.
                                If .ServerType = enmServerType AndAlso .ServerName = szServerName AndAlso .DatabaseName = szDatabaseName Then
                                    Return objServer
                                End If
                            End With

                            ' Cleared so that a non-matching server left over from this iteration
                            ' is never taken as the result.
                            objServer = Nothing
                        Else
                            ' When the subtree has no match the result is Nothing, and the loop
                            ' continues with the next sibling.
                            objServer = ResolveServer(objNode, enmServerType, szServerName, szDatabaseName)
                            If Not IsNothing(objServer) Then Return objServer
                        End If
                    Next
                Else
                    Return Nothing
                End If

                Return Nothing
            Catch ex As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "ResolveServer", "")
            End Try
        End Function

        Public Function CreateTagObjectFromXML(ByVal szTagType As String, _
                                               ByVal szXML As String, _
                                               ByVal objRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode) As Diagrams.IRelationshipsDiagramProvider _
                                        Implements Diagrams.IDiagramResolver.CreateTagObjectFromXML

            Try
                ' The tag type must equal one of these full type names exactly as written. The
                ' chosen class builds itself from the XML and receives the root node, so it can
                ' attach to a server found in the tree.
                Select Case szTagType
                    Case "SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.Table"
                        Return New Database.Servers.SQL2k.Objects.Table(szXML, objRootTreeNode)

                    Case "SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.View"
                        Return New Database.Servers.SQL2k.Objects.View(szXML, objRootTreeNode)

                    Case "SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.StoredProcedure"
                        Return New Database.Servers.SQL2k.Objects.StoredProcedure(szXML, objRootTreeNode)

                    Case "SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.Function"
                        Return New Database.Servers.SQL2k.Objects.[Function](szXML, objRootTreeNode)

                    Case "SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.Trigger"
                        Return New Database.Servers.SQL2k.Objects.Trigger(szXML, objRootTreeNode)

                    Case "SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.DataType"
                        Return New Database.Servers.SQL2k.Objects.DataType(szXML, objRootTreeNode)

                    Case "SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.Rule"
                        Return New Database.Servers.SQL2k.Objects.Rule(szXML, objRootTreeNode)

                    Case "SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects.Default"
                        Return New Database.Servers.SQL2k.Objects.[Default](szXML, objRootTreeNode)

                    Case Else
                        ' Unknown tag types are reported with the type text in the message. No
                        ' object is returned from this branch.
                        ErrorHandlerHelper.RaiseError(szTagType & " Tag type object not yet implemented", "CreateTagObjectFromXML", "")
                End Select
            Catch ex As Exception
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "CreateTagObjectFromXML", "")
            End Try
        End Function
    End Class
End Namespace
