' Exercises the Project model from first edit to a saved and reopened file. Groups, servers and
' diagrams are built in memory, then renamed, edited and deleted by name, with a "Nowhere" name
' mixed in at each step. The Groups helper flattens the project's typed DataSet into one string
' per group, so the same expected array is checked after the edits, after Save and after Open into
' a new Project.
Imports SQLDiagrams_Class_Library
Imports SQLDiagrams_Class_Library.Database.Servers
Imports SQLDiagrams_Class_Library.General

Namespace Library

    <Collection("Library")>
    Public Class ProjectTests

        Private Shared Function Groups(ByVal objProject As Project) As String()
            ' Renders "Group:Server=User/Password[Database.Diagram,...]" using the first SQL2k row
            ' of each server; a null password shows as "(null)", e.g. SRV4 added with Nothing
            ' gives "SRV4=u4/(null)[]".
            Return objProject.DataSet.ServerGroup.Cast(Of dsSQLDProject.ServerGroupRow)().Select(Function(g) g.Name & ":" & String.Join(",", g.GetServerRows().Select(Function(s) s.DisplayName & "=" & s.GetSQL2kRows()(0).UserName & "/" & If(s.GetSQL2kRows()(0).IsPasswordNull, "(null)", s.GetSQL2kRows()(0).Password) & "[" & String.Join(",", s.GetDatabaseDiagramRows().Select(Function(d) d.Database & "." & d.Name)) & "]"))).ToArray()
        End Function

        ''' <summary>
        ''' Groups, servers and diagrams are added, edited and deleted by name (a name that is not
        ''' there changes nothing); Save writes the .sdg file with the password encrypted and Open
        ''' reads the same project back with the password in plain text again.
        ''' </summary>
        <Fact>
        Public Sub Project_EditsGroupsServersAndDiagramsAndSavesThemEncrypted()
            ' A GUID in "N" form makes the file name unique per run.
            Dim szPath As String = Path.Combine(Path.GetTempPath(), "library_" & Guid.NewGuid().ToString("N") & ".sdg")
            Dim objProject As New Project
            objProject.AddServersGroup("Local")
            objProject.AddServersGroup("Remote")
            objProject.AddServersGroup("Spare")
            objProject.AddServer("Local", SERVER_TYPE.SQL2k, "SRV1", "sa", "topsecret")
            objProject.AddServer("Local", SERVER_TYPE.SQL2k, "SRV2", "", "")
            objProject.AddServer("Remote", SERVER_TYPE.SQL2k, "SRV3", "u3", "p3")
            ' The third argument is the diagram name and the fourth its database, as "Shop.Stock"
            ' in the expected text shows.
            objProject.AddDiagram("Local", "SRV1", "Sales", "Shop", Diagrams.DIAGRAM_TYPE.RELATIONSHIPS, "<Model>sales</Model>")
            objProject.AddDiagram("Local", "SRV1", "Stock", "Shop", Diagrams.DIAGRAM_TYPE.RELATIONSHIPS, "<Model>stock</Model>")

            ' Renaming keeps the group's servers: SRV3 is later deleted from "Far".
            objProject.EditServersGroup("Remote", "Far")
            objProject.EditServersGroup("Nowhere", "Lost")
            objProject.EditServer("Local", SERVER_TYPE.SQL2k, "SRV2", "u2", "p2")
            objProject.EditServer("Local", SERVER_TYPE.SQL2k, "Nowhere", "x", "x")
            objProject.DeleteDiagram("Local", "SRV1", "Sales", "Shop")
            objProject.DeleteDiagram("Local", "SRV1", "Nowhere", "Shop")
            objProject.DeleteServersGroup("Nowhere")
            ' Spare has no servers.
            objProject.DeleteServersGroup("Spare")
            objProject.AddServer("Far", SERVER_TYPE.SQL2k, "SRV4", "u4", Nothing)
            objProject.DeleteServer("Far", "SRV3")
            objProject.DeleteServer("Far", "Nowhere")
            Dim szExpected As String() = {"Local:SRV1=sa/topsecret[Shop.Stock],SRV2=u2/p2[]", "Far:SRV4=u4/(null)[]"}
            Assert.Equal(szExpected, Groups(objProject))

            objProject.Save(szPath)
            ' Saving leaves the in-memory password readable; only the file holds it encrypted.
            Assert.Equal(szExpected, Groups(objProject))
            Dim szFile As String = File.ReadAllText(szPath)
            Assert.DoesNotContain("topsecret", szFile)
            ' The diagram XML is stored as escaped text inside its element.
            Assert.Contains("<SerializedXML>&lt;Model&gt;stock&lt;/Model&gt;</SerializedXML>", szFile)

            Dim objOpened As New Project
            objOpened.Open(szPath)
            Assert.Equal(szPath, objOpened.Path)
            Assert.Equal(szExpected, Groups(objOpened))
            ' The first four columns of the Version row read 1, 0, 0, 0.
            Assert.Equal({1, 0, 0, 0}, objOpened.DataSet.Version(0).ItemArray.Take(4).Cast(Of Integer)().ToArray())
            Dim objDiagram As dsSQLDProject.DatabaseDiagramRow = objOpened.DataSet.DatabaseDiagram(0)
            Assert.Equal({"Stock", "<Model>stock</Model>", "SRV1"}, {objDiagram.Name, objDiagram.SerializedXML, objDiagram.ServerRow.DisplayName})
            ' Reached only when every assertion passes.
            File.Delete(szPath)
        End Sub

    End Class

End Namespace
