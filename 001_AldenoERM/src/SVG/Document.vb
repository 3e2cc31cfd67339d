' Turns the models added to it into one SVG file, and can open that file in the default viewer.
' Save sizes the canvas from the combined bounds of all shapes and lines. It then writes one
' shared set of cap markers, and after that each model's lines followed by its shapes, so shapes
' paint over lines and later models over earlier ones. Each element's geometry comes from its
' GraphicsPath, converted point by point into path data. Every number goes through one
' culture-independent formatter. Save records the path that View reuses; View saves to a temporary
' file only when nothing has been saved yet.
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Xml

Namespace SVG

    ''' <summary>
    ''' An SVG picture of one or more models: per model a group holding each visible line as a
    ''' path (with markers for its caps) and each visible shape, back to front, as a group of its
    ''' outline path and annotation texts, all at their model positions.
    ''' </summary>
    Public Class Document

#Region " Declarations "

        ''' <summary>
        ''' Passed to every WriteStartElement, so the root declares it as the default namespace and
        ''' the child elements inherit it without a prefix.
        ''' </summary>
        Private Const SVG_NAMESPACE As String = "http://www.w3.org/2000/svg"

        ''' <summary>
        ''' Models in the order they were added; Save writes them in this order, so later models are
        ''' drawn on top of earlier ones.
        ''' </summary>
        Private mcolModels As New ArrayList
        ''' <summary>
        ''' Nothing until a Save has finished; View opens this file instead of saving again.
        ''' </summary>
        Private mstrPath As String

#End Region

#Region " Public Methods "

        <System.ComponentModel.Description("Adds a model to the document.")> _
        Public Sub AddModel(ByVal Model As Model)
            mcolModels.Add(Model)
        End Sub

        <System.ComponentModel.Description("Writes the document to an SVG file.")> _
        Public Sub Save(ByVal Path As String)
            Dim objSettings As New XmlWriterSettings
            objSettings.Indent = True
            Dim objWriter As XmlWriter = XmlWriter.Create(Path, objSettings)
            Dim rctBounds As Rectangle = GetBounds()

            objWriter.WriteStartElement("svg", SVG_NAMESPACE)
            objWriter.WriteAttributeString("version", "1.1")
            ' Right and Bottom are used rather than Width and Height because elements keep their
            ' model coordinates with no translation, so the canvas must reach from 0,0 to the far
            ' edges.
            objWriter.WriteAttributeString("width", rctBounds.Right.ToString(CultureInfo.InvariantCulture))
            objWriter.WriteAttributeString("height", rctBounds.Bottom.ToString(CultureInfo.InvariantCulture))
            ' The markers are written once per document in defs and are shared by every model's
            ' lines through their ids.
            WriteMarkers(objWriter)

            Dim objModel As Model
            For Each objModel In mcolModels
                objWriter.WriteStartElement("g", SVG_NAMESPACE)
                objWriter.WriteAttributeString("class", "model")
                ' Lines come before shapes within each model group, so a shape covers any part of
                ' a line that passes under it.
                WriteLines(objWriter, objModel)
                WriteShapes(objWriter, objModel)
                objWriter.WriteEndElement()
            Next

            objWriter.WriteEndElement()
            objWriter.Close()
            ' Set only after the writer has closed, so a Save that throws leaves the previous path
            ' in place.
            mstrPath = Path
        End Sub

        ''' <summary>
        ''' Opens the saved file with the system's default viewer, saving it to a temporary file
        ''' first when it has not been saved.
        ''' </summary>
        <System.ComponentModel.Description("Opens the document in the system's default SVG viewer.")> _
        Public Sub View()
            ' Once any Save has run, View reopens that file without saving, so models added
            ' afterwards appear only after another Save.
            If mstrPath Is Nothing Then Save(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Diagram.svg"))
            ' Process.Start given a file name opens it through the shell's file association.
            Process.Start(mstrPath)
        End Sub

#End Region

#Region " Writing "

        ''' <summary>
        ''' The union of the bounds of every shape and line, from the model origin.
        ''' </summary>
        Private Function GetBounds() As Rectangle
            ' Starts as the empty rectangle at 0,0, and Union with it stretches the result out to
            ' the origin: a single shape at 50,60 of size 100x40 gives 0,0,150,100.
            Dim rctBounds As Rectangle
            Dim objModel As Model
            Dim objEntry As DictionaryEntry
            For Each objModel In mcolModels
                For Each objEntry In objModel.Shapes
                    rctBounds = Rectangle.Union(rctBounds, CType(objEntry.Value, Shape).Rectangle)
                Next
                For Each objEntry In objModel.Lines
                    rctBounds = Rectangle.Union(rctBounds, CType(objEntry.Value, Line).Rectangle)
                Next
            Next
            ' Inflate adds 10 to every side, but only Right and Bottom are used, so the example
            ' above yields a 160 by 110 canvas.
            rctBounds.Inflate(10, 10)
            Return rctBounds
        End Function

        Private Sub WriteMarkers(ByVal objWriter As XmlWriter)
            objWriter.WriteStartElement("defs", SVG_NAMESPACE)
            ' Each marker is drawn in a 10 by 10 viewBox, and its id must match a name that
            ' CapMarker returns.
            WriteMarker(objWriter, "arrow", "M0,0 L10,5 L0,10 z")
            WriteMarker(objWriter, "round", "M0,5 A5,5 0 1 1 10,5 A5,5 0 1 1 0,5 z")
            WriteMarker(objWriter, "square", "M0,0 L10,0 L10,10 L0,10 z")
            WriteMarker(objWriter, "diamond", "M0,5 L5,0 L10,5 L5,10 z")
            objWriter.WriteEndElement()
        End Sub

        Private Sub WriteMarker(ByVal objWriter As XmlWriter, ByVal strId As String, ByVal strPath As String)
            objWriter.WriteStartElement("marker", SVG_NAMESPACE)
            objWriter.WriteAttributeString("id", strId)
            objWriter.WriteAttributeString("viewBox", "0 0 10 10")
            ' Putting refX and refY at the viewBox centre places the middle of the marker on the
            ' line's end point.
            objWriter.WriteAttributeString("refX", "5")
            objWriter.WriteAttributeString("refY", "5")
            ' With the default markerUnits of strokeWidth, the marker is 6 stroke widths across
            ' and grows with the line.
            objWriter.WriteAttributeString("markerWidth", "6")
            objWriter.WriteAttributeString("markerHeight", "6")
            ' auto-start-reverse turns the start marker around, so an arrow at either end points
            ' away from the line.
            objWriter.WriteAttributeString("orient", "auto-start-reverse")
            objWriter.WriteStartElement("path", SVG_NAMESPACE)
            objWriter.WriteAttributeString("d", strPath)
            ' context-stroke takes the stroke colour of the path using the marker, so one
            ' definition serves lines of any colour.
            objWriter.WriteAttributeString("fill", "context-stroke")
            objWriter.WriteEndElement()
            objWriter.WriteEndElement()
        End Sub

        Private Sub WriteLines(ByVal objWriter As XmlWriter, ByVal objModel As Model)
            Dim objEntry As DictionaryEntry
            Dim objPivot As Pivot
            For Each objEntry In objModel.Lines
                Dim objLine As Line = CType(objEntry.Value, Line)
                ' A hidden line writes neither its path nor its pivot annotations.
                If Not objLine.Visible Then Continue For

                objWriter.WriteStartElement("path", SVG_NAMESPACE)
                objWriter.WriteAttributeString("class", "line")
                objWriter.WriteAttributeString("d", PathData(objLine.GraphicsPath))
                objWriter.WriteAttributeString("fill", "none")
                WriteStroke(objWriter, objLine.BorderColor, objLine.Width, objLine.BorderStyle)
                ' A cap with no marker name leaves the attribute out, so that end is drawn plain.
                If CapMarker(objLine.StartCap) <> "" Then objWriter.WriteAttributeString("marker-start", "url(#" & CapMarker(objLine.StartCap) & ")")
                If CapMarker(objLine.EndCap) <> "" Then objWriter.WriteAttributeString("marker-end", "url(#" & CapMarker(objLine.EndCap) & ")")
                objWriter.WriteEndElement()

                ' Pivot annotations follow the path as siblings and are positioned relative to
                ' their pivot's location.
                For Each objPivot In objLine.Pivots
                    If Not objPivot.Annotation Is Nothing Then WriteAnnotation(objWriter, objPivot.Annotation, objPivot.Location)
                Next
            Next
        End Sub

        Private Sub WriteShapes(ByVal objWriter As XmlWriter, ByVal objModel As Model)
            ' The drawing order comes from RenderList's Sort; later SVG elements paint over
            ' earlier ones, so the first shape in the sorted list is the backmost.
            Dim objList As New RenderList(RenderList.RenderListType.Shapes)
            Dim objEntry As DictionaryEntry
            For Each objEntry In objModel.Shapes
                If CType(objEntry.Value, Shape).Visible Then objList.AddShape(CType(objEntry.Value, Shape))
            Next
            objList.Sort()

            Dim objShape As Shape
            For Each objShape In objList
                objWriter.WriteStartElement("g", SVG_NAMESPACE)
                objWriter.WriteAttributeString("class", "shape")

                objWriter.WriteStartElement("path", SVG_NAMESPACE)
                objWriter.WriteAttributeString("d", PathData(objShape.GraphicsPath))
                If objShape.Transparent Then
                    objWriter.WriteAttributeString("fill", "none")
                Else
                    objWriter.WriteAttributeString("fill", ColorText(objShape.BackColor))
                    ' ColorText drops the alpha channel, so alpha is carried here instead: A = 128
                    ' gives 128/255 = 0.50196, which is written as 0.5.
                    objWriter.WriteAttributeString("fill-opacity", Number(objShape.BackColor.A / 255))
                End If
                ' Without ShowBorder no stroke attribute is written, and SVG's default stroke is
                ' none.
                If objShape.ShowBorder Then
                    WriteStroke(objWriter, objShape.BorderColor, objShape.BorderWidth, objShape.BorderStyle)
                End If
                objWriter.WriteEndElement()

                ' Annotation locations are offsets from the shape's top-left corner.
                For Each objEntry In objShape.Annotations
                    WriteAnnotation(objWriter, CType(objEntry.Value, Annotation), objShape.Rectangle.Location)
                Next

                objWriter.WriteEndElement()
            Next
        End Sub

        ''' <summary>
        ''' Writes a visible annotation's text with its top-left at Origin plus its location.
        ''' </summary>
        Private Sub WriteAnnotation(ByVal objWriter As XmlWriter, ByVal objAnnotation As Annotation, ByVal Origin As PointF)
            ' Nothing is written for an annotation that is hidden, empty or without a Font; the
            ' Font supplies the family and size.
            If Not objAnnotation.Visible OrElse objAnnotation.Text = "" OrElse objAnnotation.Font Is Nothing Then Exit Sub

            Dim sngX As Single = Origin.X + objAnnotation.Location.X
            Dim sngY As Single = Origin.Y + objAnnotation.Location.Y
            objWriter.WriteStartElement("text", SVG_NAMESPACE)
            objWriter.WriteAttributeString("x", Number(sngX))
            objWriter.WriteAttributeString("y", Number(sngY))
            ' hanging puts the top of the text at y, matching top-left positioning instead of
            ' SVG's default baseline.
            objWriter.WriteAttributeString("dominant-baseline", "hanging")
            objWriter.WriteAttributeString("font-family", objAnnotation.Font.FontFamily.Name)
            ' Converts points to pixels at 96 per inch: a 9 point font becomes 9 * 96 / 72 = 12.
            objWriter.WriteAttributeString("font-size", Number(objAnnotation.Font.SizeInPoints * 96 / 72))
            If objAnnotation.Font.Bold Then objWriter.WriteAttributeString("font-weight", "bold")
            If objAnnotation.Font.Italic Then objWriter.WriteAttributeString("font-style", "italic")
            objWriter.WriteAttributeString("fill", ColorText(objAnnotation.ForeColor))
            ' The rotation centre is the text's own anchor, so rotated text stays at its position
            ' instead of swinging around the canvas origin.
            If objAnnotation.Rotation <> 0 Then objWriter.WriteAttributeString("transform", "rotate(" & Number(objAnnotation.Rotation) & " " & Number(sngX) & " " & Number(sngY) & ")")
            objWriter.WriteString(objAnnotation.Text)
            objWriter.WriteEndElement()
        End Sub

        Private Sub WriteStroke(ByVal objWriter As XmlWriter, ByVal objColor As Color, ByVal sngWidth As Single, ByVal intStyle As DashStyle)
            objWriter.WriteAttributeString("stroke", ColorText(objColor))
            objWriter.WriteAttributeString("stroke-width", Number(sngWidth))
            ' Dash lengths scale with the stroke width. Width 2 gives 6,2 for Dash, 2,2 for Dot
            ' and 6,2,2,2 for DashDot. DashDotDot shares the DashDot pattern, and any other style
            ' stays solid.
            Select Case intStyle
                Case DashStyle.Dash
                    objWriter.WriteAttributeString("stroke-dasharray", Number(sngWidth * 3) & "," & Number(sngWidth))
                Case DashStyle.Dot
                    objWriter.WriteAttributeString("stroke-dasharray", Number(sngWidth) & "," & Number(sngWidth))
                Case DashStyle.DashDot, DashStyle.DashDotDot
                    objWriter.WriteAttributeString("stroke-dasharray", Number(sngWidth * 3) & "," & Number(sngWidth) & "," & Number(sngWidth) & "," & Number(sngWidth))
            End Select
        End Sub

        Private Function CapMarker(ByVal intCap As LineCap) As String
            Select Case intCap
                ' A Custom cap is drawn as an arrow.
                Case LineCap.ArrowAnchor, LineCap.Custom
                    Return "arrow"
                Case LineCap.RoundAnchor
                    Return "round"
                Case LineCap.SquareAnchor
                    Return "square"
                Case LineCap.DiamondAnchor
                    Return "diamond"
            End Select
            ' Any other cap gives an empty name, which WriteLines takes to mean no marker.
            Return ""
        End Function

        ''' <summary>
        ''' Converts a GraphicsPath to SVG path data: start points become M, line points L,
        ''' Bezier points C (three at a time) and a closing flag Z.
        ''' </summary>
        Private Function PathData(ByVal objPath As GraphicsPath) As String
            Dim objText As New System.Text.StringBuilder
            ' An empty path yields empty path data rather than a lone command.
            If objPath.PointCount = 0 Then Return ""
            Dim arrPoints As PointF() = objPath.PathPoints
            Dim arrTypes As Byte() = objPath.PathTypes
            Dim intIndex As Integer

            For intIndex = 0 To arrPoints.Length - 1
                ' The mask strips the flag bits from the type byte, so only Start, Line or Bezier
                ' is compared.
                Select Case arrTypes(intIndex) And CByte(PathPointType.PathTypeMask)
                    Case CByte(PathPointType.Start)
                        objText.Append("M")
                    Case CByte(PathPointType.Line)
                        objText.Append("L")
                    ' Anything other than Start or Line is treated as Bezier. A further Bezier
                    ' segment gets no new C, relying on SVG's rule that extra coordinate triples
                    ' repeat the previous command.
                    Case Else
                        ' The three points of a Bezier segment share one C.
                        If intIndex = 0 OrElse (arrTypes(intIndex - 1) And CByte(PathPointType.PathTypeMask)) <> CByte(PathPointType.Bezier) Then objText.Append("C")
                End Select
                objText.Append(Number(arrPoints(intIndex).X)).Append(",").Append(Number(arrPoints(intIndex).Y)).Append(" ")
                ' CloseSubpath is a flag on a figure's last point, so Z follows that point: types
                ' 0,1,1,129 give M0,0 L10,0 L10,10 L0,10 Z.
                If (arrTypes(intIndex) And CByte(PathPointType.CloseSubpath)) <> 0 Then objText.Append("Z ")
            Next
            Return objText.ToString.Trim
        End Function

        Private Function ColorText(ByVal objColor As Color) As String
            ' Each channel becomes two lower-case hex digits and alpha is dropped: R 255, G 128, B
            ' 0 gives #ff8000.
            Return "#" & objColor.R.ToString("x2") & objColor.G.ToString("x2") & objColor.B.ToString("x2")
        End Function

        Private Function Number(ByVal dblValue As Double) As String
            ' Rounds to two decimals, with midpoints going to even. The invariant culture always
            ' writes a dot as the decimal separator, which SVG numbers need: 12.3456 becomes
            ' 12.35.
            Return Math.Round(dblValue, 2).ToString(CultureInfo.InvariantCulture)
        End Function

#End Region

    End Class

End Namespace
