Imports System.Reflection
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
        Implements IDisposable

        Private Const EVALUATION As String = "This functionality is unavaliable in Evaluation version."

        ''' <summary>What the user does next: given an open dialog, the action to take on it, or Nothing.</summary>
        Private ReadOnly m_colSteps As New Queue(Of Func(Of Form, Action))
        ''' <summary>Every message box answered, as "caption|text".</summary>
        Private ReadOnly m_colMessages As New List(Of String)
        ''' <summary>Every error frmException showed.</summary>
        Private ReadOnly m_colErrors As New List(Of String)
        Private ReadOnly m_colHandled As New HashSet(Of Form)
        Private ReadOnly m_colWaiting As New Dictionary(Of Form, Date)
        Private WithEvents m_tmrUser As New Timer With {.Interval = 150}
        Private m_frm As frmMain
        Private ReadOnly m_szFolder As String = Path.Combine(Path.GetTempPath(), "ProjectJobs-" & Guid.NewGuid().ToString("N"))

        ''' <summary>The stand-in server reads a copy of the sample servers, so a test may change it.</summary>
        Public Sub New()
            CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "servers"), m_szFolder)
            Environment.SetEnvironmentVariable("SQLDMO_SERVERS", m_szFolder)
        End Sub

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

        ''' <summary>Starts the program's main window, pressing OK on the notices as they allow it.</summary>
        Private Sub Start()
            m_tmrUser.Start()
            m_frm = New frmMain
            m_frm.Show()
            ' A project left open by an earlier test is closed as the user would.
            If Tree.Nodes.Count > 0 Then Choose("File", "Close Project")
        End Sub

        Private Sub NewProject()
            Start()
            Register("SAMPLE", "diagrams", "diagrams2000")
            Hint()
            Choose("File", "New Project")
            Done()
        End Sub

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

        ''' <summary>Opens the menu and clicks the command, as shown (enabled) there.</summary>
        Private Sub Choose(ByVal szMenu As String, ByVal szCommand As String)
            Dim mnuTop As ToolStripMenuItem = CType(m_frm.Controls.Find("C1MainMenu", True)(0), MenuStrip).Items.OfType(Of ToolStripMenuItem).First(Function(i) i.Text.Replace("&", "") = szMenu)
            mnuTop.ShowDropDown()
            Dim mnuItem As ToolStripItem = mnuTop.DropDownItems.Cast(Of ToolStripItem).FirstOrDefault(Function(i) i.Available AndAlso i.Text.Replace("&", "") = szCommand)
            mnuTop.HideDropDown()
            Assert.True(mnuItem IsNot Nothing AndAlso mnuItem.Enabled, szMenu & " > " & szCommand & " is offered")
            mnuItem.PerformClick()
        End Sub

        Private ReadOnly Property Tree() As UltraTree
            Get
                Return CType(m_frm.Controls.Find("TreeView", True)(0), UltraTree)
            End Get
        End Property

        Private Function Node(ByVal ParamArray arrPath() As String) As UltraTreeNode
            Dim colNodes As IEnumerable = Tree.Nodes
            Dim ndFound As UltraTreeNode = Nothing
            For Each szText As String In arrPath
                ndFound = colNodes.Cast(Of UltraTreeNode).Single(Function(n) n.Text = szText)
                colNodes = ndFound.Nodes
            Next
            Return ndFound
        End Function

        ''' <summary>Expands each node on the path as a click on its plus sign does.</summary>
        Private Function Expand(ByVal ParamArray arrPath() As String) As UltraTreeNode
            For intLength As Integer = 1 To arrPath.Length
                Node(arrPath.Take(intLength).ToArray()).Expanded = True
            Next
            Return Node(arrPath)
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

        ''' <summary>Does the action on the next dialog that is up.</summary>
        Private Sub Act(ByVal objAction As Action(Of Form))
            m_colSteps.Enqueue(Function(frm As Form) Sub() objAction(frm))
        End Sub

        ''' <summary>Fills the registration dialog: type, server name, SQL login, then OK.</summary>
        Private Sub Register(ByVal szServer As String, ByVal szLogin As String, ByVal szPassword As String)
            m_colSteps.Enqueue(Function(frm As Form) If(TypeOf frm Is frmServer_NewRegistration, _
                Sub()
                    Find(Of ComboBox)(frm, "cbServerType").SelectedIndex = 0
                    Find(Of ComboBox)(frm, "cbServerName").Text = szServer
                    Find(Of RadioButton)(frm, "rbAuthenticationMethod_SQL").Checked = True
                    Find(Of TextBox)(frm, "txtUsername").Text = szLogin
                    Find(Of TextBox)(frm, "txtPassword").Text = szPassword
                    Find(Of Button)(frm, "cmdOK").PerformClick()
                End Sub, Nothing))
        End Sub

        ''' <summary>Types into the name box (InputBox) and presses OK.</summary>
        Private Sub Type(ByVal szText As String)
            m_colSteps.Enqueue(Function(frm As Form) If(IsInputBox(frm), _
                Sub()
                    All(Of TextBox)(frm).Single().Text = szText
                    All(Of Button)(frm).First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                End Sub, Nothing))
        End Sub

        ''' <summary>Notes the message box and presses the button.</summary>
        Private Sub Reply(ByVal szButton As String)
            m_colSteps.Enqueue(Function(frm As Form) If(IsMessageBox(frm), _
                Sub()
                    m_colMessages.Add(frm.Text & "|" & MessageText(frm))
                    All(Of Button)(frm).First(Function(b) b.Text.Replace("&", "") = szButton).PerformClick()
                End Sub, Nothing))
        End Sub

        Private Sub Hint()
            m_colSteps.Enqueue(Function(frm As Form) If(TypeOf frm Is frmPopUp_Hint, Sub() All(Of Button)(frm).Single().PerformClick(), Nothing))
        End Sub

        ''' <summary>Lets the program run until the user has done every step.</summary>
        Private Sub Done()
            Dim dtEnd As Date = Now.AddSeconds(30)
            While (m_colSteps.Count > 0 OrElse m_colHandled.Count > 0) AndAlso Now < dtEnd
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Assert.True(m_colErrors.Count = 0, String.Join(vbLf, m_colErrors))
            Assert.Equal(0, m_colSteps.Count)
        End Sub

        Private Sub m_tmrUser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tmrUser.Tick
            For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If TypeOf frm Is frmMain OrElse Not frm.Visible OrElse frm.IsDisposed OrElse m_colHandled.Contains(frm) Then Continue For
                If frm.GetType().Name = "LicenseForm" Then
                    Handle(frm, Sub() CType(frm.AcceptButton, Button).PerformClick())
                ElseIf TypeOf frm Is frmTrialAlert Then
                    If Find(Of Button)(frm, "cmdOK").Enabled Then Handle(frm, Sub() Find(Of Button)(frm, "cmdOK").PerformClick())
                ElseIf TypeOf frm Is frmException Then
                    Handle(frm, Sub()
                                    m_colErrors.Add(Find(Of TextBox)(frm, "txtErrorDetails").Text)
                                    frm.Close()
                                End Sub)
                Else
                    Dim objAction As Action = If(m_colSteps.Count > 0, m_colSteps.Peek()(frm), Nothing)
                    If objAction IsNot Nothing Then
                        m_colSteps.Dequeue()
                        Handle(frm, objAction)
                    ElseIf Not m_colWaiting.ContainsKey(frm) Then
                        m_colWaiting.Add(frm, Now)
                    ElseIf Now > m_colWaiting(frm).AddSeconds(15) Then
                        ' A dialog the user was not told to expect: noted and closed, so the test ends.
                        m_colErrors.Add("Unexpected " & frm.GetType().Name & " " & frm.Text & If(IsMessageBox(frm), ": " & MessageText(frm), ""))
                        m_colWaiting.Remove(frm)
                        frm.Close()
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Runs the action on the dialog once, from the message loop rather than inside the tick, so
        ''' that the timer goes on answering the dialogs the action opens.
        ''' </summary>
        Private Sub Handle(ByVal frm As Form, ByVal objAction As Action)
            m_colHandled.Add(frm)
            frm.BeginInvoke(New MethodInvoker(Sub()
                                                  Try
                                                      objAction()
                                                  Catch ex As Exception
                                                      m_colErrors.Add(ex.ToString())
                                                  Finally
                                                      m_colHandled.Remove(frm)
                                                  End Try
                                              End Sub))
        End Sub

        Private Shared Function IsMessageBox(ByVal frm As Form) As Boolean
            Return frm.GetType().Name = "MessageBoxForm"
        End Function

        ''' <summary>InputBox's name box: a plain form with one text box and OK.</summary>
        Private Shared Function IsInputBox(ByVal frm As Form) As Boolean
            Return (frm.GetType() Is GetType(Form) OrElse frm.GetType().Assembly Is GetType(Microsoft.VisualBasic.Interaction).Assembly) AndAlso All(Of TextBox)(frm).Count() = 1
        End Function

        Private Shared Function MessageText(ByVal frm As Form) As String
            Return CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm))
        End Function

        Private Shared Function Find(Of T As Control)(ByVal frm As Control, ByVal szName As String) As T
            Return CType(frm.Controls.Find(szName, True)(0), T)
        End Function

        Private Shared Function All(Of T As Control)(ByVal ctl As Control) As IEnumerable(Of T)
            Return ctl.Controls.Cast(Of Control).SelectMany(Function(c) All(Of T)(c).Concat(If(TypeOf c Is T, {CType(c, T)}, {})))
        End Function

        Private Shared Sub CopyFolder(ByVal szFrom As String, ByVal szTo As String)
            Directory.CreateDirectory(szTo)
            For Each szFile As String In Directory.GetFiles(szFrom)
                File.Copy(szFile, Path.Combine(szTo, Path.GetFileName(szFile)))
            Next
            For Each szDir As String In Directory.GetDirectories(szFrom)
                CopyFolder(szDir, Path.Combine(szTo, Path.GetFileName(szDir)))
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_frm IsNot Nothing AndAlso Not m_frm.IsDisposed Then
                If Tree.Nodes.Count > 0 Then Choose("File", "Close Project")
                m_frm.Close()
                m_frm.Dispose()
            End If
            For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray()
                frm.Close()
            Next
            m_tmrUser.Stop()
            m_tmrUser.Dispose()
            Environment.SetEnvironmentVariable("SQLDMO_SERVERS", Nothing)
            Directory.Delete(m_szFolder, True)
        End Sub

#End Region

    End Class

End Namespace
