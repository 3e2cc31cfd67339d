Option Strict Off
Option Explicit On 

Imports System.Data.SqlClient



Imports System.ComponentModel

Imports C1.Win.C1Command

Imports SQLDiagrams.Forms
Imports SQLDiagrams.ClassLibrary


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "NOTES - "
    'http://www.codeproject.com/KB/database/Connection_Strings.aspx
#End Region


#Region "Constructors, Dispose"

    Private m_bFlag_AddRelatioships As Boolean = True

    ''' <summary>
    ''' The licence is applied before InitializeComponent so it is already in place when the
    ''' designer code creates the diagram controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Try
            Dim lic As New Aldeno.ERM.License
            ' A key of Nothing also compares equal to "" in VB, so the licence is applied whenever
            ' no key is set.
            If CStr(lic.LicenseKey) = "" Then
                lic.License("YOUR-LICENSE-KEY", LicenseUsageMode.Runtime)
                lic.Dispose()
            End If
        Catch ex As Exception
            ' Construction carries on after this message, so InitializeComponent and the steps
            ' below still run.
            MsgBox("Unable to apply licensing information.", MsgBoxStyle.Critical, System.Windows.Forms.Application.ProductName)
            Me.Close()
        End Try


        'This call is required by the Windows Form Designer.
        InitializeComponent()


        ' The suffix is added only after InitializeComponent, because the designer code sets Text
        ' and would replace an earlier value.
        Me.Text = Me.Text & " - Evaluation Version"
        'Add any initialization after the InitializeComponent() call

        Dim TrialAlertForm As New frmTrialAlert
        ' ShowDialog blocks the constructor until the trial notice is dismissed.
        TrialAlertForm.ShowDialog()
        TrialAlertForm = Nothing

        'Be REALLLY carefull about this
        ' Avoid the Diagram Canvas showing BLANK

        Try
            ' The panes exist only after InitializeComponent. Any error on closing them is ignored
            ' so startup still finishes.
            DockControl_DiagramOverview.Close()
            DockControl_CodePreview.Close()
        Catch
        End Try

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose, not when called from the
        ' finalizer.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Form Basic Events"


#End Region

End Class
