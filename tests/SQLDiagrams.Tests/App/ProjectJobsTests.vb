Imports Infragistics.Win.UltraWinTree
Imports SQLDiagrams
Imports SQLDiagrams_Class_Library

Namespace App

    ''' <summary>
    ''' The project and server jobs of the main window (issue 11), each run as a user runs it: from
    ''' the menus and the tree of frmMain, answering the dialogs the commands open through their
    ''' controls. The server is the stand-in's sample server SAMPLE with its SQL login.
    ''' </summary>
    Public Class ProjectJobsTests
        Inherits UserSession

        Private Const EVALUATION As String = "This functionality is unavaliable in Evaluation version."

#Region " The jobs "

        ''' <summary>
        ''' New Project: "Server Groups" > "Main Group" and the registration dialog. A wrong password is
        ''' refused with a message and adds nothing; with the right one the server joins Main Group
        ''' with its Databases folder; then the hint.
        ''' </summary>
        <Fact>
        Public Sub NewProjectRegistersTheFirstServer()
            Start()
            Register("SAMPLE", "diagrams", "wrong")
            Reply("OK")
            Act(AddressOf AssertNothingAdded)
            Register("SAMPLE", "diagrams", "diagrams2000")
            Hint()
            Choose("File", "New Project")
            Done()

            Assert.Equal({"SQL Server connection|Cannot connect to SQL Server using data specified."}, m_colMessages.ToArray())
            Assert.Equal({"Server Groups", "Main Group", "SAMPLE [MSSQL 2000]", "Databases"}, Texts(Tree.Nodes(0), Tree.Nodes(0).Nodes(0), Tree.Nodes(0).Nodes(0).Nodes(0), Tree.Nodes(0).Nodes(0).Nodes(0).Nodes(0)))
        End Sub

        ''' <summary>
        ''' Add Item on the root adds a servers group through its name box (an empty name adds
        ''' nothing); on a group it registers a server there.
        ''' </summary>
        <Fact>
        Public Sub AddItemAddsAGroupAndAServerInIt()
            NewProject()
            Node("Server Groups").Selected = True
            Type("")
            Choose("File", "Add Servers Group")
            Type("Sales")
            Choose("File", "Add Servers Group")
            Node("Server Groups", "Sales").Selected = True
            Register("SAMPLE", "diagrams", "diagrams2000")
            Choose("File", "Add New Server")
            Done()

            Assert.Equal({"Main Group", "Sales"}, Texts(Tree.Nodes(0).Nodes.Cast(Of UltraTreeNode).ToArray()))
            Assert.Equal("SAMPLE [MSSQL 2000]", Node("Server Groups", "Sales").Nodes(0).Text)
            Assert.Equal({"Main Group|SAMPLE", "Sales|SAMPLE"}, SavedGroups())
        End Sub

        ''' <summary>
        ''' Item Properties renames a group (in the tree and the project) and edits the selected
        ''' server's registration: the new login reaches the server's connection and the project.
        ''' </summary>
        <Fact>
        Public Sub ItemPropertiesRenamesAGroupAndEditsAServer()
            NewProject()
            Node("Server Groups", "Main Group").Selected = True
            Type("Production")
            Choose("File", "Rename Servers Group")
            Node("Server Groups", "Production", "SAMPLE [MSSQL 2000]").Selected = True
            Act(Sub(frm As Form)
                    Assert.False(Find(Of ComboBox)(frm, "cbServerName").Enabled)
                    Find(Of RadioButton)(frm, "rbAuthenticationMethod_Windows").Checked = True
                    Find(Of Button)(frm, "cmdOK").PerformClick()
                End Sub)
            Choose("File", "Server Properties")
            Done()

            Assert.Equal({"Production|SAMPLE"}, SavedGroups())
            Dim objServer As Database.Servers.SQL2k.DBManager = CType(CType(Node("Server Groups", "Production", "SAMPLE [MSSQL 2000]").Tag, GUI.TreeViewNodeContainer).ContainedObject, Database.Servers.SQL2k.DBManager)
            Assert.Equal("", objServer.Login)
            Assert.Equal("", SavedProject().SQL2k(0).UserName)
        End Sub

        ''' <summary>
        ''' Expanding a server shows its databases, a database its nine folders, a folder its objects
        ''' as "name (owner)" with their icons; Refresh picks up a table added to the server's script.
        ''' </summary>
        <Fact>
        Public Sub ExpandingBrowsesTheServerAndRefreshReadsItAgain()
            NewProject()
            Dim ndDatabase As UltraTreeNode = Expand("Server Groups", "Main Group", "SAMPLE [MSSQL 2000]", "Databases", "Shop")
            Assert.Equal({"Diagrams", "Tables", "Views", "Stored Procedures", "Functions", "Triggers", "Data Types", "Rules", "Defaults"}, Texts(ndDatabase.Nodes.Cast(Of UltraTreeNode).ToArray()))
            Dim ndTables As UltraTreeNode = Expand("Server Groups", "Main Group", "SAMPLE [MSSQL 2000]", "Databases", "Shop", "Tables")
            Assert.Equal({"Customers (dbo)", "Products (dbo)", "Orders (dbo)", "OrderLines (dbo)"}, Texts(ndTables.Nodes.Cast(Of UltraTreeNode).ToArray()))
            Assert.Equal(CInt(GUI.TREEVIEW_ICON.TABLE), ndTables.Nodes(0).ImageIndex)

            File.AppendAllText(Path.Combine(m_szFolder, "SAMPLE", "Shop.sql"), vbCrLf & "CREATE TABLE dbo.Suppliers (SupplierID int NOT NULL PRIMARY KEY)" & vbCrLf & "GO" & vbCrLf)
            ndTables.Selected = True
            Choose("View", "Refresh")
            Done()
            Assert.Contains("Suppliers (dbo)", Texts(ndTables.Nodes.Cast(Of UltraTreeNode).ToArray()))
        End Sub

        ''' <summary>
        ''' Delete removes a saved diagram, a server and a group from the tree and the project.
        ''' </summary>
        <Fact>
        Public Sub DeleteRemovesADiagramAServerAndAGroup()
            OpenProject(WriteProject())
            Dim ndDiagrams As UltraTreeNode = Expand("Server Groups", "Main Group", "SAMPLE [MSSQL 2000]", "Databases", "Shop", "Diagrams")
            Assert.Equal({"Orders"}, Texts(ndDiagrams.Nodes.Cast(Of UltraTreeNode).ToArray()))

            Tree.Focus()
            ndDiagrams.Nodes(0).Selected = True
            Choose("Edit", "Remove Diagram")
            Assert.Equal(0, ndDiagrams.Nodes.Count)
            Assert.Equal(0, SavedProject().DatabaseDiagram.Count)

            Node("Server Groups", "Main Group", "SAMPLE [MSSQL 2000]").Selected = True
            Choose("Edit", "Remove Server")
            Node("Server Groups", "Sales").Selected = True
            Choose("Edit", "Delete Servers Group")
            Done()
            Assert.Equal({"Main Group|"}, SavedGroups())
            Assert.Equal({"Main Group"}, Texts(Tree.Nodes(0).Nodes.Cast(Of UltraTreeNode).ToArray()))
        End Sub

        ''' <summary>
        ''' Open Project rebuilds groups, servers and saved diagrams from a file 003's Project.Save
        ''' wrote (one server with no password), without the New Project dialogs; Close Project
        ''' empties the tree.
        ''' </summary>
        <Fact>
        Public Sub OpenProjectRebuildsTheFileAndCloseProjectEmptiesTheTree()
            OpenProject(WriteProject())
            Done()
            Assert.Equal({"Main Group|SAMPLE", "Sales|SAMPLE"}, SavedGroups())
            Assert.Equal({"Server Groups", "Main Group", "Sales"}, Texts(Tree.Nodes(0), Tree.Nodes(0).Nodes(0), Tree.Nodes(0).Nodes(1)))
            Assert.Equal("SAMPLE [MSSQL 2000]", Node("Server Groups", "Sales").Nodes(0).Text)
            Assert.Equal({"Orders"}, Texts(Expand("Server Groups", "Main Group", "SAMPLE [MSSQL 2000]", "Databases", "Shop", "Diagrams").Nodes.Cast(Of UltraTreeNode).ToArray()))
            Assert.Empty(m_colMessages)

            Choose("File", "Close Project")
            Assert.Equal(0, Tree.Nodes.Count)
        End Sub

        ''' <summary>
        ''' Save Project, Save Project As and Save All only say that the evaluation version cannot.
        ''' </summary>
        <Fact>
        Public Sub SaveCommandsShowTheEvaluationMessage()
            NewProject()
            For Each szCommand As String In {"Save Project", "Save Project As...", "Save All"}
                Reply("OK")
                Choose("File", szCommand)
            Next
            Done()
            Assert.Equal(Enumerable.Repeat(EVALUATION, 3).ToArray(), m_colMessages.Select(Function(m) m.Substring(m.IndexOf("|") + 1)).ToArray())
        End Sub

        ''' <summary>
        ''' With a relationships diagram open, the Window menu lists it and Print only says that the
        ''' evaluation version cannot.
        ''' </summary>
        <Fact>
        Public Sub WindowListsTheOpenDiagramAndPrintShowsTheEvaluationMessage()
            NewProject()
            Expand("Server Groups", "Main Group", "SAMPLE [MSSQL 2000]", "Databases", "Shop", "Tables")
            Node("Server Groups", "Main Group", "SAMPLE [MSSQL 2000]", "Databases", "Shop", "Tables", "Customers (dbo)").Selected = True
            Choose("View", "Open Relationships Diagram")
            Reply("OK")
            Choose("File", "Print...")
            Done()
            Assert.Equal({EVALUATION}, m_colMessages.Select(Function(m) m.Substring(m.IndexOf("|") + 1)).ToArray())

            Dim mnuWindow As ToolStripMenuItem = CType(m_frm.Controls.Find("C1MainMenu", True)(0), MenuStrip).Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text.Replace("&", "") = "Window")
            mnuWindow.ShowDropDown()
            Assert.Equal({"1 SAMPLE.Shop.Customers (dbo)"}, mnuWindow.DropDownItems.Cast(Of ToolStripItem).Where(Function(i) i.Available).Select(Function(i) i.Text).ToArray())
            mnuWindow.HideDropDown()
        End Sub

        ''' <summary>
        ''' Help shows its message, About opens frmAbout, Exit closes the main window.
        ''' </summary>
        <Fact>
        Public Sub HelpAboutAndExit()
            Start()
            Reply("OK")
            Choose("Help", "Help")
            Act(Sub(frm As Form)
                    Assert.IsType(Of frmAbout)(frm)
                    frm.Close()
                End Sub)
            Choose("Help", "About")
            Done()
            Assert.Equal({"Help|Help file not yet avaliable. Please post your questions to Fabrikam Tools."}, m_colMessages.ToArray())

            Choose("File", "Exit")
            Assert.True(m_frm.IsDisposed OrElse Not m_frm.Visible)
        End Sub

#End Region

#Region " The user "

        Private Sub OpenProject(ByVal szFile As String)
            Start()
            Act(Sub(frm As Form)
                    ' The file dialog: the path goes into its file name box, then Open.
                    Dim cbFileName As ComboBox = All(Of ComboBox)(frm).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                    cbFileName.Text = szFile
                    All(Of Button)(frm).First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
                End Sub)
            Choose("File", "Open Project")
        End Sub

        ''' <summary>A project file as 003's Project.Save writes it, SAMPLE in two groups, one with no password, and a diagram.</summary>
        Private Function WriteProject() As String
            Dim szFile As String = Path.Combine(m_szFolder, "Shop.sdg")
            Dim objProject As New General.Project
            objProject.AddServersGroup("Main Group")
            objProject.AddServer("Main Group", Database.Servers.SERVER_TYPE.SQL2k, "SAMPLE", "diagrams", "diagrams2000")
            objProject.AddDiagram("Main Group", "SAMPLE", "Orders", "Shop", Diagrams.DIAGRAM_TYPE.RELATIONSHIPS, "<Diagram />")
            objProject.AddServersGroup("Sales")
            objProject.AddServer("Sales", Database.Servers.SERVER_TYPE.SQL2k, "SAMPLE", "", Nothing)
            objProject.Save(szFile)
            Return szFile
        End Function

        Private Shared Function Texts(ByVal ParamArray arrNodes() As UltraTreeNode) As String()
            Return arrNodes.Select(Function(n) n.Text).ToArray()
        End Function

        ''' <summary>The project as File > Save would write it: saved through the root node's project.</summary>
        Private Function SavedProject() As dsSQLDProject
            Return CType(CType(Tree.Nodes(0).Tag, GUI.TreeViewNodeContainer).ContainedObject, General.Project).DataSet
        End Function

        ''' <summary>Each group of the project as "group|server,server".</summary>
        Private Function SavedGroups() As String()
            Return SavedProject().ServerGroup.Cast(Of dsSQLDProject.ServerGroupRow).Select(Function(g) g.Name & "|" & String.Join(",", g.GetServerRows().Select(Function(s) s.DisplayName))).ToArray()
        End Function

        Private Sub AssertNothingAdded(ByVal frm As Form)
            Assert.Equal(0, Node("Server Groups", "Main Group").Nodes.Count)
        End Sub

#End Region

    End Class

End Namespace
