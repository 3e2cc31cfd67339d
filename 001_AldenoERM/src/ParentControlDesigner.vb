' Designer that hides the design-time grid and, for a Model control, sets the grid size to the
' model's grid size scaled by its zoom.
Imports System.Drawing
Imports System.ComponentModel

Friend Class ParentControlDesigner
    Inherits System.Windows.Forms.Design.ParentControlDesigner

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnCreateHandle()
        MyBase.OnCreateHandle()

        MyBase.DrawGrid = False

        Try
            Dim objModel As Model = CType(Control, Model)
            ' Zoom is a percentage: at 150 a 10 by 10 grid becomes 15 by 15. Any failure here
            ' leaves the base grid size as it was.
            Dim sngZoom As Single = CType(objModel.Zoom / 100, Single)
            Dim objGridSize As New Size(CType(objModel.GridSize.Width * sngZoom, Int32), CType(objModel.GridSize.Height * sngZoom, Int32))
            MyBase.GridSize = objGridSize
        Catch
        End Try

    End Sub

    <Browsable(False)> Protected Overrides Property DrawGrid() As Boolean
        Get
            Return MyBase.DrawGrid
        End Get
        Set(ByVal Value As Boolean)
            MyBase.DrawGrid = Value
        End Set
    End Property

End Class
