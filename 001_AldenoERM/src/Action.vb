' Launches external programs through Process.Start, which this class inherits. A hyperlink or
' document opens either in the handler Windows associates with it or in a program given by path. A
' browser opens either by executable name or from a path. The constructor asks the license manager
' to validate this type and stores the license it returns in _License.
Imports Microsoft.VisualBasic

<System.ComponentModel.ToolboxItem(False), System.ComponentModel.LicenseProvider(GetType(LicenseProvider))> _
Public Class Action
    Inherits System.Diagnostics.Process

    'Declare the license
    Private _License As License

#Region " Constructors "

    Public Sub New()
        MyBase.New()

        'Validate the license
        System.ComponentModel.LicenseManager.IsValid(GetType(Action), Me, _License)
    End Sub

#End Region

#Region " Public Methods "

    Public Overridable Sub OpenHyperlink(ByVal Hyperlink As String)
        Dim process As Process = Process.Start(Hyperlink)
    End Sub

    ''' <summary>
    ''' The browser path becomes the program to start, and the hyperlink becomes its argument
    ''' string.
    ''' </summary>
    Public Overridable Sub OpenHyperlink(ByVal Hyperlink As String, ByVal BrowserPath As String)
        Dim process As Process = Process.Start(BrowserPath, Hyperlink)
    End Sub

    Public Overridable Sub OpenDocument(ByVal DocumentPath As String)
        Dim process As Process = Process.Start(DocumentPath)
    End Sub

    Public Overridable Sub OpenDocument(ByVal DocumentPath As String, ByVal ProgramPath As String)
        ' The program path is started and receives the document path as its argument string.
        Dim process As Process = Process.Start(ProgramPath, DocumentPath)
    End Sub

    Public Overridable Sub OpenBrowser()
        Dim process As Process = Process.Start("IExplore.exe")
    End Sub

    Public Overridable Sub OpenBrowser(ByVal BrowserPath As String)
        Dim process As Process = Process.Start(BrowserPath)
    End Sub

#End Region

End Class
