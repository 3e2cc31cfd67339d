Namespace FlowCharting

    Partial Class FlowChart
        Inherits Model

        Private Sub InitializeComponent()

            Me.SuspendLayout()
            '
            'FlowChart
            '
            Me.Name = "FlowChart"
            ActionStyle = Model.ActionStyleEnum.Realtime
            ShowShadows = True
            SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
