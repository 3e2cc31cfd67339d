Imports System.Reflection
Imports Infragistics.Win.UltraWinTree
Imports SQLDiagrams

Namespace App

    ''' <summary>
    ''' The user of frmMain in the App job tests: starts the program (closing the notices by their
    ''' OK buttons), chooses menu commands and answers the dialogs they open through their controls,
    ''' as told by the steps queued before. The stand-in server reads a copy of the sample servers,
    ''' so a test may change it.
    ''' </summary>
    Public MustInherit Class UserSession
        Implements IDisposable

        ''' <summary>What the user does next: given an open dialog, the action to take on it, or Nothing.</summary>
        Protected ReadOnly m_colSteps As New Queue(Of Func(Of Form, Action))
        ''' <summary>Every message box answered, as "caption|text".</summary>
        Protected ReadOnly m_colMessages As New List(Of String)
        ''' <summary>Every error frmException showed.</summary>
        Private ReadOnly m_colErrors As New List(Of String)
        Private ReadOnly m_colHandled As New HashSet(Of Form)
        Private ReadOnly m_colWaiting As New Dictionary(Of Form, Date)
        Private WithEvents m_tmrUser As New Timer With {.Interval = 150}
        Protected m_frm As frmMain
        Protected ReadOnly m_szFolder As String = Path.Combine(Path.GetTempPath(), "UserSession-" & Guid.NewGuid().ToString("N"))

        Protected Sub New()
            CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "servers"), m_szFolder)
            Environment.SetEnvironmentVariable("SQLDMO_SERVERS", m_szFolder)
        End Sub

        ''' <summary>Starts the program's main window, pressing OK on the notices as they allow it.</summary>
        Protected Sub Start()
            m_tmrUser.Start()
            m_frm = TrialNotice.Create(Function() New frmMain)
            m_frm.Show()
            ' A project left open by an earlier test is closed as the user would.
            If Tree.Nodes.Count > 0 Then Choose("File", "Close Project")
        End Sub

        ''' <summary>Starts the main window and a new project on SAMPLE.</summary>
        Protected Sub NewProject()
            Start()
            Register("SAMPLE", "diagrams", "diagrams2000")
            Hint()
            Choose("File", "New Project")
            Done()
        End Sub

        ''' <summary>Opens the menu (and submenus) and clicks the command, as shown (enabled) there.</summary>
        Protected Sub Choose(ByVal ParamArray arrPath() As String)
            Dim mnuItem As ToolStripItem = MenuItem(arrPath)
            Assert.True(mnuItem IsNot Nothing AndAlso mnuItem.Enabled, String.Join(" > ", arrPath) & " is offered")
            mnuItem.PerformClick()
        End Sub

        Protected Function MenuItem(ByVal arrPath() As String) As ToolStripItem
            Dim colItems As ToolStripItemCollection = CType(m_frm.Controls.Find("C1MainMenu", True)(0), MenuStrip).Items
            Dim mnuItem As ToolStripItem = Nothing
            For intLevel As Integer = 0 To arrPath.Length - 1
                Dim szText As String = arrPath(intLevel)
                mnuItem = colItems.Cast(Of ToolStripItem).FirstOrDefault(Function(i) i.Available AndAlso i.Text.Replace("&", "") = szText)
                If mnuItem Is Nothing OrElse intLevel = arrPath.Length - 1 Then Exit For
                CType(mnuItem, ToolStripMenuItem).ShowDropDown()
                colItems = CType(mnuItem, ToolStripMenuItem).DropDownItems
            Next
            For Each mnuTop As ToolStripMenuItem In CType(m_frm.Controls.Find("C1MainMenu", True)(0), MenuStrip).Items
                mnuTop.HideDropDown()
            Next
            Return mnuItem
        End Function

        Protected ReadOnly Property Tree() As UltraTree
            Get
                Return Find(Of UltraTree)(m_frm, "TreeView")
            End Get
        End Property

        Protected Function Node(ByVal ParamArray arrPath() As String) As UltraTreeNode
            Dim colNodes As IEnumerable = Tree.Nodes
            Dim ndFound As UltraTreeNode = Nothing
            For Each szText As String In arrPath
                ndFound = colNodes.Cast(Of UltraTreeNode).Single(Function(n) n.Text = szText)
                colNodes = ndFound.Nodes
            Next
            Return ndFound
        End Function

        ''' <summary>Expands each node on the path as a click on its plus sign does.</summary>
        Protected Function Expand(ByVal ParamArray arrPath() As String) As UltraTreeNode
            For intLength As Integer = 1 To arrPath.Length
                Node(arrPath.Take(intLength).ToArray()).Expanded = True
            Next
            Return Node(arrPath)
        End Function

        ''' <summary>Does the action on the next dialog that is up.</summary>
        Protected Sub Act(ByVal objAction As Action(Of Form))
            m_colSteps.Enqueue(Function(frm As Form) Sub() objAction(frm))
        End Sub

        ''' <summary>Fills the registration dialog: type, server name, SQL login, then OK.</summary>
        Protected Sub Register(ByVal szServer As String, ByVal szLogin As String, ByVal szPassword As String)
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
        Protected Sub Type(ByVal szText As String)
            m_colSteps.Enqueue(Function(frm As Form) If(IsInputBox(frm), _
                Sub()
                    All(Of TextBox)(frm).Single().Text = szText
                    All(Of Button)(frm).First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                End Sub, Nothing))
        End Sub

        ''' <summary>Notes the message box and presses the button.</summary>
        Protected Sub Reply(ByVal szButton As String)
            m_colSteps.Enqueue(Function(frm As Form) If(IsMessageBox(frm), _
                Sub()
                    m_colMessages.Add(frm.Text & "|" & MessageText(frm))
                    All(Of Button)(frm).First(Function(b) b.Text.Replace("&", "") = szButton).PerformClick()
                End Sub, Nothing))
        End Sub

        Protected Sub Hint()
            m_colSteps.Enqueue(Function(frm As Form) If(TypeOf frm Is frmPopUp_Hint, Sub() CType(frm.AcceptButton, Button).PerformClick(), Nothing))
        End Sub

        ''' <summary>Lets the program run until the user has done every step; no error was shown.</summary>
        Protected Sub Done()
            Dim dtEnd As Date = Now.AddSeconds(30)
            While (m_colSteps.Count > 0 OrElse m_colHandled.Count > 0) AndAlso Now < dtEnd
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Application.DoEvents()
            Assert.True(m_colErrors.Count = 0, String.Join(vbLf, m_colErrors))
            Assert.Equal(0, m_colSteps.Count)
        End Sub

        Private Sub m_tmrUser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_tmrUser.Tick
            For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If TypeOf frm Is frmMain OrElse frm.IsMdiChild OrElse Not frm.Visible OrElse frm.IsDisposed OrElse m_colHandled.Contains(frm) Then Continue For
                If TypeOf frm Is frmTrialAlert Then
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

        Protected Shared Function Find(Of T As Control)(ByVal ctl As Control, ByVal szName As String) As T
            Return CType(ctl.Controls.Find(szName, True)(0), T)
        End Function

        Protected Shared Function All(Of T As Control)(ByVal ctl As Control) As IEnumerable(Of T)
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
                For Each frmChild As Form In m_frm.MdiChildren
                    frmChild.Close()
                Next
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

    End Class

End Namespace
