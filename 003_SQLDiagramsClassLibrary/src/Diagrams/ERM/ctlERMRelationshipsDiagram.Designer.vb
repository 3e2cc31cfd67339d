Option Explicit On
Option Strict On

Namespace Diagrams.ERM
Partial Class ctlERMRelationshipsDiagram
    Inherits Aldeno.ERM.FlowCharting.FlowChart

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        ' 
        ' ctlERMRelationshipsDiagram
        ' 
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(360, 232)
        Me.ModelSize = New System.Drawing.Size(360, 232)
        Me.Name = "ctlERMRelationshipsDiagram"
        Me.Size = New System.Drawing.Size(360, 232)

    End Sub
End Class
End Namespace
