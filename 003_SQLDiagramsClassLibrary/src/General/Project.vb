' Holds one project as a typed dataset. The tree runs from a single SQLDProject row with its
' manifest and version, through ProjectData, to ServerGroup rows, then Server rows, and finally
' SQL2k credential and DatabaseDiagram child rows. The edit methods locate rows by walking this
' tree by name: group name, then server DisplayName, then diagram database plus name. Deletions
' are committed at once with AcceptChanges. Save encrypts SQL2k passwords, writes the XML and then
' decrypts them back in memory. Open loads the XML and decrypts, so passwords are always plain in
' memory and encrypted only in the file.
Namespace General

    Public Class Project
        Implements IDisposable
        Implements SQLDiagrams_Class_Library.GUI.ITreeViewNodeContainable

        Private Const CLASS_NAME As String = "Project"

        ''' <summary>
        ''' A ProjectData row must exist before groups can be added, because AddServersGroup always
        ''' attaches to ProjectData(0).
        ''' </summary>
        Private m_dsProject As dsSQLDProject
        ''' <summary>
        ''' EnDeCrypt is used in both directions. The code relies on a second call restoring the
        ''' text produced by the first.
        ''' </summary>
        Private m_objCryptography As Cryptography

        ''' <summary>
        ''' This is set by Open, or by Save when Save is given a non-empty path. A Save with no
        ''' argument writes back to it.
        ''' </summary>
        Private m_szProjectFilePath As String

        Public ReadOnly Property DataSet() As dsSQLDProject
            Get
                DataSet = m_dsProject
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Path = m_szProjectFilePath
            End Get
        End Property

        Public Sub New()
            Try
                m_objCryptography = New Cryptography
                m_dsProject = New dsSQLDProject
                'create one file per project
                m_dsProject.SQLDProject.AddSQLDProjectRow()
                m_dsProject.ProjectManifest.AddProjectManifestRow(m_dsProject.SQLDProject(0))
                m_dsProject.Version.AddVersionRow(1, 0, 0, 0, m_dsProject.ProjectManifest(0))
                m_dsProject.ProjectData.AddProjectDataRow(m_dsProject.SQLDProject(0))
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                System.GC.SuppressFinalize(Me)
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "Dispose", "")
            End Try
        End Sub

        Public Sub AddServersGroup(ByVal szName As String)
            Try
                ' The group hangs under the single ProjectData row. Duplicate names are not
                ' checked here, and the lookups below take the first match.
                m_dsProject.ServerGroup.AddServerGroupRow(szName, m_dsProject.ProjectData(0))
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "AddServersGroup", "")
            End Try
        End Sub

        Public Sub EditServersGroup(ByVal szServerGroupName As String, ByVal szNewName As String)
            Dim rowServerGroup As dsSQLDProject.ServerGroupRow

            Try

                ' The found-or-Nothing pattern: a match exits with the row, and otherwise the
                ' Nothing set at the end of each pass, or the unassigned variable for an empty
                ' table, remains.
                For Each rowServerGroup In m_dsProject.ServerGroup
                    If rowServerGroup.Name = szServerGroupName Then
                        Exit For
                    End If
                    rowServerGroup = Nothing
                Next

                ' An unknown group name changes nothing and raises no error.
                If Not IsNothing(rowServerGroup) Then
                    rowServerGroup.Name = szNewName
                End If
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "EditServersGroup", "")
            Finally
                rowServerGroup = Nothing
            End Try
        End Sub

        Public Sub DeleteServersGroup(ByVal szServerGroupName As String)
            Dim rowServerGroup As dsSQLDProject.ServerGroupRow

            Try

                For Each rowServerGroup In m_dsProject.ServerGroup
                    If rowServerGroup.Name = szServerGroupName Then
                        Exit For
                    End If
                    rowServerGroup = Nothing
                Next

                If Not IsNothing(rowServerGroup) Then
                    rowServerGroup.Delete()
                    ' AcceptChanges removes the Deleted row from the table at once. It also marks
                    ' every other pending change in the dataset as accepted.
                    m_dsProject.AcceptChanges()
                End If
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "DeleteServersGroup", "")
            Finally
                rowServerGroup = Nothing
            End Try
        End Sub

        Public Sub AddServer(ByVal szServerGroupName As String, ByVal enmType As Database.Servers.SERVER_TYPE, ByVal szName As String, ByVal szLogin As String, ByVal szPassword As String)
            Dim rowServer As dsSQLDProject.ServerRow
            Dim rowServerGroup As dsSQLDProject.ServerGroupRow

            Try

                For Each rowServerGroup In m_dsProject.ServerGroup
                    If rowServerGroup.Name = szServerGroupName Then
                        Exit For
                    End If
                    rowServerGroup = Nothing
                Next

                ' The server is created under the group found above. If no group matched, that
                ' parent argument is Nothing.
                rowServer = m_dsProject.Server.AddServerRow(szName, enmType, rowServerGroup)

                ' Only SQL2k servers get a credentials child row; other types get only the Server
                ' row.
                Select Case enmType
                    Case Database.Servers.SERVER_TYPE.SQL2k
                        ' The password is stored as given. Encryption happens only when Save
                        ' writes the file.
                        m_dsProject.SQL2k.AddSQL2kRow(szName, szLogin, szPassword, rowServer)
                End Select
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "AddServersGroup", "")
            Finally
                rowServer = Nothing
                rowServerGroup = Nothing
            End Try
        End Sub

        Public Sub EditServer(ByVal szServerGroupName As String, ByVal enmType As Database.Servers.SERVER_TYPE, _
                        ByVal szServerName As String, ByVal szLogin As String, ByVal szPassword As String)
            Dim rowServer As dsSQLDProject.ServerRow
            Dim rowServerGroup As dsSQLDProject.ServerGroupRow

            Try

                For Each rowServerGroup In m_dsProject.ServerGroup
                    If rowServerGroup.Name = szServerGroupName Then
                        Exit For
                    End If
                    rowServerGroup = Nothing
                Next

                ' If no group matched, rowServerGroup is Nothing, so this call throws and the
                ' Catch reports it.
                For Each rowServer In rowServerGroup.GetServerRows
                    If rowServer.DisplayName = szServerName Then
                        Exit For
                    End If
                    rowServer = Nothing
                Next

                ' An unknown server name leaves everything unchanged.
                If Not IsNothing(rowServer) Then
                    Dim rowSQL2k As dsSQLDProject.SQL2kRow

                    Select Case enmType
                        ' since they have to be the same type
                        Case Database.Servers.SERVER_TYPE.SQL2k
                            ' This takes the first SQL2k child, the one AddServer creates for a
                            ' SQL2k server. enmType must match the server's stored type, because a
                            ' server without such a row makes the (0) index throw.
                            rowSQL2k = rowServer.GetSQL2kRows()(0)
                            rowSQL2k.UserName = szLogin
                            rowSQL2k.Password = szPassword
                            rowSQL2k = Nothing
                    End Select
                End If

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "EditServer", "")
            Finally
                rowServer = Nothing
                rowServerGroup = Nothing
            End Try
        End Sub

        Public Sub DeleteServer(ByVal szServerGroupName As String, ByVal szServerName As String)
            Dim rowServer As dsSQLDProject.ServerRow
            Dim rowServerGroup As dsSQLDProject.ServerGroupRow

            Try

                For Each rowServerGroup In m_dsProject.ServerGroup
                    If rowServerGroup.Name = szServerGroupName Then
                        Exit For
                    End If
                    rowServerGroup = Nothing
                Next

                For Each rowServer In rowServerGroup.GetServerRows
                    If rowServer.DisplayName = szServerName Then
                        Exit For
                    End If
                    rowServer = Nothing
                Next

                If Not IsNothing(rowServer) Then
                    rowServer.Delete()
                    m_dsProject.AcceptChanges()
                End If

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "DeleteServer", "")
            Finally
                rowServer = Nothing
                rowServerGroup = Nothing
            End Try
        End Sub

        Public Sub AddDiagram(ByVal szServerGroupName As String, ByVal szServerName As String, ByVal szDiagramName As String, ByVal szDiagramDatabase As String, ByVal enmDiagramType As Diagrams.DIAGRAM_TYPE, ByVal szDiagramXML As String)
            Dim rowServer As dsSQLDProject.ServerRow
            Dim rowServerGroup As dsSQLDProject.ServerGroupRow

            Try

                For Each rowServerGroup In m_dsProject.ServerGroup
                    If rowServerGroup.Name = szServerGroupName Then
                        Exit For
                    End If
                    rowServerGroup = Nothing
                Next

                For Each rowServer In rowServerGroup.GetServerRows
                    If rowServer.DisplayName = szServerName Then
                        Exit For
                    End If
                    rowServer = Nothing
                Next

                Dim rowExistingDiag As dsSQLDProject.DatabaseDiagramRow
                Dim i As Integer
                ' The duplicate test uses the database and name together, so the same diagram name
                ' may exist once per database.
                Dim colDiagrams() As dsSQLDProject.DatabaseDiagramRow = rowServer.GetDatabaseDiagramRows

                For i = 0 To colDiagrams.Length - 1
                    rowExistingDiag = colDiagrams(i)
                    If rowExistingDiag.Database = szDiagramDatabase AndAlso rowExistingDiag.Name = szDiagramName Then
                        ' Answering No leaves the method before anything is added; the Finally
                        ' block still clears the locals. Each further match triggers its own
                        ' prompt.
                        If (MsgBox("Diagram " & szDiagramName & " already exists. Do you want to overwrite?", vbYesNo Or vbQuestion, "Save diagram") = MsgBoxResult.No) Then
                            Exit Sub
                        End If

                        ' remove the diagram so it can be added
                        rowExistingDiag.Delete()
                        m_dsProject.AcceptChanges()
                    End If
                Next

                ' The diagram XML is stored as given, alongside its database, type and parent
                ' server.
                m_dsProject.DatabaseDiagram.AddDatabaseDiagramRow(szDiagramName, szDiagramXML, szDiagramDatabase, enmDiagramType, rowServer)
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "AddDiagram", "")
            Finally
                rowServer = Nothing
                rowServerGroup = Nothing
            End Try
        End Sub

        Public Sub DeleteDiagram(ByVal szServerGroupName As String, ByVal szServerName As String, ByVal szDiagramName As String, ByVal szDiagramDatabase As String)
            Dim rowServer As dsSQLDProject.ServerRow
            Dim rowServerGroup As dsSQLDProject.ServerGroupRow
            Dim rowExistingDiag As dsSQLDProject.DatabaseDiagramRow

            Try

                For Each rowServerGroup In m_dsProject.ServerGroup
                    If rowServerGroup.Name = szServerGroupName Then
                        Exit For
                    End If
                    rowServerGroup = Nothing
                Next

                For Each rowServer In rowServerGroup.GetServerRows
                    If rowServer.DisplayName = szServerName Then
                        Exit For
                    End If
                    rowServer = Nothing
                Next

                Dim i As Integer
                Dim colDiagrams() As dsSQLDProject.DatabaseDiagramRow = rowServer.GetDatabaseDiagramRows

                For i = 0 To colDiagrams.Length - 1
                    rowExistingDiag = colDiagrams(i)

                    If rowExistingDiag.Database = szDiagramDatabase AndAlso rowExistingDiag.Name = szDiagramName Then
                        Exit For
                    End If
                    rowExistingDiag = Nothing
                Next

                ' AcceptChanges runs whether or not a diagram was found, so any other pending
                ' edits are committed here too.
                If Not IsNothing(rowExistingDiag) Then rowExistingDiag.Delete()
                m_dsProject.AcceptChanges()
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "DeleteDiagram", "")
            Finally
                rowServer = Nothing
                rowServerGroup = Nothing
                rowExistingDiag = Nothing
            End Try
        End Sub

        Public Sub Save(Optional ByVal szProjectFileNamePath As String = "")
            Dim rowSQL2k As dsSQLDProject.SQL2kRow

            Try

                ' An empty argument keeps the current path, so the project is written wherever it
                ' was last opened or saved.
                If szProjectFileNamePath <> "" Then
                    m_szProjectFilePath = szProjectFileNamePath
                End If

                ' Null or empty passwords are skipped, so they stay empty in the file.
                For Each rowSQL2k In DataSet.SQL2k
                    If Not rowSQL2k.IsPasswordNull AndAlso rowSQL2k.Password <> "" Then
                        rowSQL2k.Password = m_objCryptography.EnDeCrypt(rowSQL2k.Password)
                    End If

                    rowSQL2k = Nothing
                Next

                ' The whole dataset is written, including the encrypted passwords.
                DataSet.WriteXml(Path)

                'restore the plain passwords in memory
                For Each rowSQL2k In DataSet.SQL2k
                    If Not rowSQL2k.IsPasswordNull AndAlso rowSQL2k.Password <> "" Then
                        rowSQL2k.Password = m_objCryptography.EnDeCrypt(rowSQL2k.Password)
                    End If
                Next

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "Save", "")
            End Try
        End Sub

        Public Sub Open(ByVal szProjectFileNamePath As String)
            Dim rowSQL2k As dsSQLDProject.SQL2kRow

            Try

                m_szProjectFilePath = szProjectFileNamePath

                ' Clear also removes the skeleton rows made by the constructor. After this,
                ' ProjectData(0) and the other (0) lookups refer to rows read from the file.
                DataSet.Clear()

                Dim xmlReader As New System.Xml.XmlTextReader(szProjectFileNamePath)
                Try
                    ' With no resolver, reading fetches no external DTDs or entities.
                    xmlReader.XmlResolver = Nothing
                    ' IgnoreSchema loads the data into the typed dataset's existing tables and
                    ' discards any inline schema; data that fits no table is not loaded.
                    DataSet.ReadXml(xmlReader, System.Data.XmlReadMode.IgnoreSchema)
                Finally
                    ' The reader is closed even when parsing fails, so the file is not left open.
                    xmlReader.Close()
                End Try

                ' Passwords were encrypted by Save, so this pass restores them to plain text in
                ' memory.
                For Each rowSQL2k In DataSet.SQL2k
                    If Not rowSQL2k.IsPasswordNull AndAlso rowSQL2k.Password <> "" Then
                        rowSQL2k.Password = m_objCryptography.EnDeCrypt(rowSQL2k.Password)
                    End If

                    rowSQL2k = Nothing
                Next

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "Open", "")
            End Try
        End Sub

        ''' <summary>
        ''' The getter always returns 1 and the setter discards its value.
        ''' </summary>
        Public Property NodeType() As Integer Implements GUI.ITreeViewNodeContainable.NodeType
            Get
                NodeType = 1
            End Get

            Set(ByVal Value As Integer)
            End Set
        End Property

        Public Sub TreeView_Populate(ByRef objNode As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements GUI.ITreeViewNodeContainable.TreeView_Populate
        End Sub

    End Class

End Namespace
