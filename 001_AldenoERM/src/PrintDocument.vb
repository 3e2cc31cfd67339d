' Prints or previews a Model by driving its Render onto each printer page. OnBeginPrint resets the
' page counter. Each OnPrintPage call then gathers the visible shapes and lines and works out,
' from the model's extent, how many margin-sized pages it needs across and down. It swaps those
' lists into the Render, draws its own tile through RenderPage and puts the Render's lists back.
' The page counter is the only state carried between calls, and it also picks which tile of the
' model is printed next.
Imports System.ComponentModel
Imports System.Drawing.Printing

''' <summary>
''' Prints a model through its Render: at Render.Zoom 1 one model unit is one hundredth of an
''' inch. A model larger than the margin bounds is split into pages across, then down; each page
''' gets the border and page number the styles ask for.
''' </summary>
Public Class PrintDocument
    Inherits System.Drawing.Printing.PrintDocument

#Region " Declarations "

    Public Enum BorderStyleEnum
        None = 0
        Solid = 1
    End Enum

    Public Enum PageNumberStyleEnum
        None = 0
        BottomRight = 1
    End Enum

    Private mobjModel As Model
    Private mintBorderStyle As BorderStyleEnum = BorderStyleEnum.None
    Private mintPageNumberStyle As PageNumberStyleEnum = PageNumberStyleEnum.None
    Private mintPage As Integer

#End Region

#Region " Constructors "

    Public Sub New(ByVal Model As Model)
        MyBase.New()
        mobjModel = Model
    End Sub

#End Region

#Region " Properties "

    <Description("Sets or retrieves the border drawn around the margin bounds of each page.")> _
    Public Property BorderStyle() As BorderStyleEnum
        Get
            Return mintBorderStyle
        End Get
        Set(ByVal Value As BorderStyleEnum)
            mintBorderStyle = Value
        End Set
    End Property

    <Description("Sets or retrieves where the page number is printed.")> _
    Public Property PageNumberStyle() As PageNumberStyleEnum
        Get
            Return mintPageNumberStyle
        End Get
        Set(ByVal Value As PageNumberStyleEnum)
            mintPageNumberStyle = Value
        End Set
    End Property

    <Description("Returns the render used to draw the model, the model's own.")> _
    Public ReadOnly Property Render() As Render
        Get
            Return mobjModel.Render
        End Get
    End Property

#End Region

#Region " Methods "

    <Description("Shows the document in a print preview dialog.")> _
    Public Sub PrintPreview()
        Dim objDialog As New PrintPreviewDialog
        objDialog.Document = Me
        objDialog.ShowDialog()
        objDialog.Dispose()
    End Sub

    Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
        ' The counter carries over from page to page, so it has to start again at zero for every
        ' print job, including each run of the preview dialog.
        mintPage = 0
        MyBase.OnBeginPrint(e)
    End Sub

    ''' <summary>
    ''' Draws the part of the model that falls on the current page, every visible shape and line
    ''' included whatever the model has in view.
    ''' </summary>
    Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
        Dim objRender As Render = Me.Render
        Dim rctMargin As Rectangle = e.MarginBounds
        Dim objShapes As New RenderList(RenderList.RenderListType.Shapes)
        Dim objLines As New RenderList(RenderList.RenderListType.Lines)
        Dim rctModel As Rectangle
        Dim objEntry As DictionaryEntry

        ' Hidden shapes and lines still widen rctModel, so the page count does not depend on
        ' visibility; rctModel starts as an empty rectangle at the origin, so the extent always
        ' reaches back to 0,0.
        For Each objEntry In mobjModel.Shapes
            If CType(objEntry.Value, Shape).Visible Then objShapes.AddShape(CType(objEntry.Value, Shape))
            rctModel = Rectangle.Union(rctModel, CType(objEntry.Value, Shape).Rectangle)
        Next
        objShapes.Sort()
        For Each objEntry In mobjModel.Lines
            If CType(objEntry.Value, Line).Visible Then objLines.AddLine(CType(objEntry.Value, Line))
            rctModel = Rectangle.Union(rctModel, CType(objEntry.Value, Line).Rectangle)
        Next

        ' Pages across and down needed for the model at the render's zoom.
        Dim intAcross As Integer = Math.Max(1, CInt(Math.Ceiling((rctModel.Right + objRender.ShadowOffset.X) * objRender.Zoom / rctMargin.Width)))
        ' Worked example across: margins 650 wide, a model right edge of 1200, shadow offset 4 and
        ' zoom 1 give Ceiling(1204 / 650) = 2 pages; an empty model still gets one page each way.
        Dim intDown As Integer = Math.Max(1, CInt(Math.Ceiling((rctModel.Bottom + objRender.ShadowOffset.Y) * objRender.Zoom / rctMargin.Height)))
        ' Pages run across, then down: with 2 across, page index 3 is column 1, row 1, so rctPage
        ' starts at (650, margin height) in rendered pixels.
        Dim rctPage As New Rectangle((mintPage Mod intAcross) * rctMargin.Width, (mintPage \ intAcross) * rctMargin.Height, rctMargin.Width, rctMargin.Height)

        Dim objShapeList As RenderList = objRender.ShapeRenderList
        Dim objLineList As RenderList = objRender.LineRenderList
        ' The state is saved so the clip and translation apply only to the model drawing; the
        ' border and page number drawn after Restore are not clipped to the margins.
        Dim objState As Drawing2D.GraphicsState = e.Graphics.Save()
        e.Graphics.SetClip(rctMargin)
        e.Graphics.TranslateTransform(rctMargin.X, rctMargin.Y)
        ' The Render draws whatever lists it holds, so the print lists replace the on-screen ones
        ' for this call, and the Finally puts them back even when drawing throws.
        objRender.ShapeRenderList = objShapes
        objRender.LineRenderList = objLines
        Try
            ' RenderLayer subtracts rctPage's location and scales by Zoom, so model point p lands
            ' at the margin origin plus p * Zoom - rctPage.Location.
            objRender.RenderPage(e.Graphics, rctPage)
        Finally
            objRender.ShapeRenderList = objShapeList
            objRender.LineRenderList = objLineList
            e.Graphics.Restore(objState)
        End Try

        ' Incremented before drawing, so the printed page number is 1-based.
        mintPage += 1
        If mintBorderStyle = BorderStyleEnum.Solid Then e.Graphics.DrawRectangle(Pens.Black, rctMargin)
        If mintPageNumberStyle = PageNumberStyleEnum.BottomRight Then
            Dim objFormat As New StringFormat
            objFormat.Alignment = StringAlignment.Far
            e.Graphics.DrawString(mintPage.ToString(), Control.DefaultFont, Brushes.Black, New PointF(rctMargin.Right, rctMargin.Bottom + 4), objFormat)
        End If

        ' Stops once every tile has printed: 2 across by 2 down ends after the fourth page, when
        ' mintPage reaches 4.
        e.HasMorePages = mintPage < intAcross * intDown
        MyBase.OnPrintPage(e)
    End Sub

#End Region

End Class
