Namespace Palettes

    Partial Class Palette

        Private components As System.ComponentModel.IContainer

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            '
            'Palette
            '
            Me.ActionStyle = Model.ActionStyleEnum.Realtime
            Me.AlphaCorrection = False
            Me.AutoScroll = False
            Me.Name = "Palette"
            Me.ShadowOffset = New System.Drawing.Point(4, 3)
            Me.ShowSelection = False
            Me.DragScroll = False
            Me.DragSelect = False
            Me.ShowShadows = False
            Me.Size = New System.Drawing.Size(207, 291)
            Me.ShowGrid = False
            Me.AllowDrop = True

        End Sub

    End Class

End Namespace
