' Stand-in for the web service that received the error reports frmException posts (the address
' written in frmException.SendErrorReport, which cannot be reached here). It listens on
' http://127.0.0.1:<port>/, takes each POST of form fields (Step, Short, EMail, StepsToRecreate,
' Description, StackTrace, ...), stores every field url-decoded in one XML file per report and
' answers with a short plain-text reply.
'
' Usage: ErrorReportReceiver <port> [folder]
'   folder: where the reports go; by default "reports" beside this program.

Module Program

    Sub Main(ByVal args() As String)

        Dim intPort As Integer = Integer.Parse(args(0))
        Dim szFolder As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "reports"))
        Dim intCount As Integer = 0

        Directory.CreateDirectory(szFolder)

        Dim objListener As New HttpListener()
        objListener.Prefixes.Add("http://127.0.0.1:" & intPort & "/")
        objListener.Start()

        Console.WriteLine("Listening on http://127.0.0.1:" & intPort & "/ ; reports go to " & szFolder)

        Do
            Dim objContext As HttpListenerContext = objListener.GetContext()
            Dim szBody As String

            Using objReader As New StreamReader(objContext.Request.InputStream, Encoding.ASCII)
                szBody = objReader.ReadToEnd()
            End Using

            ' The body is application/x-www-form-urlencoded: name=value pairs joined by "&".
            Dim objReport As New XElement("Report",
                New XAttribute("Received", DateTime.Now.ToString("s")),
                New XAttribute("Path", objContext.Request.Url.AbsolutePath))

            For Each szPair As String In szBody.Split("&"c).Where(Function(s) s <> "")
                Dim szParts() As String = szPair.Split("="c)
                objReport.Add(New XElement("Field",
                    New XAttribute("Name", UrlDecode(szParts(0))),
                    If(szParts.Length > 1, UrlDecode(szParts(1)), "")))
            Next

            intCount += 1
            Dim szFile As String = Path.Combine(szFolder, "report-" & DateTime.Now.ToString("yyyyMMdd-HHmmss") & "-" & intCount & ".xml")
            objReport.Save(szFile)

            Console.WriteLine("Stored " & szFile)

            Dim btaReply() As Byte = Encoding.ASCII.GetBytes("Report stored.")
            objContext.Response.ContentType = "text/plain"
            objContext.Response.ContentLength64 = btaReply.Length
            objContext.Response.OutputStream.Write(btaReply, 0, btaReply.Length)
            objContext.Response.Close()
        Loop

    End Sub

    Private Function UrlDecode(ByVal szText As String) As String
        Return Uri.UnescapeDataString(szText.Replace("+", " "))
    End Function

End Module
