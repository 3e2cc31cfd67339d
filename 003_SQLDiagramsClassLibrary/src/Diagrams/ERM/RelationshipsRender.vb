' Draws the extra visuals of a relationships diagram on top of what the base ERM renderer draws,
' using hooks that run after each shape, after each line and after the whole render. For each
' shape it draws a translucent selection frame, a database icon and an icon for the object type.
' For each visible foreign key constraint line it draws a key icon and, for anything but
' one-to-one, a many icon near the pivot ends. All icons are GIFs read from the assembly's
' embedded resources on every call. A final pass tiles a faint text watermark over a fixed area.
Option Strict On
Option Explicit On

Imports Aldeno.ERM
Imports Aldeno.ERM.FlowCharting
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO

Namespace Diagrams.ERM

''' <summary>
''' Custom ERM renderer to handle custom line drawing for table relationships
''' as well as the ability to display minimum / maximum values
''' </summary>
Public Class RelationshipsRender
    Inherits Aldeno.ERM.Render
    
#Region "Private Members"
    ''' <summary>
    ''' Passed to RaiseError so that failures name this class as their source.
    ''' </summary>
    Private Const CLASS_NAME As String = "Diagrams.ERM.RelationshipsRender"
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Construct a new RelationhipsRender to handle relationship
    ''' line stereotype icons
    ''' </summary>
    Public Sub New()
        MyBase.new()

        ' Set at construction, so every render done by this instance runs in the base class's
        ' custom rendering mode.
        Me.CustomRender = True
    End Sub

    ''' <summary>
    ''' Renders the database icon and the object type icon of a shape
    ''' </summary>
    Protected Overrides Sub OnAfterRenderShape(ByVal Graphics As System.Drawing.Graphics, ByVal Shape As Aldeno.ERM.Shape)
        Dim objRelationshipsShape As RelationshipsShape
        Dim objBitmap As Bitmap
        Dim objStream As Stream
        Dim objPen As Pen

        Try

            ' A shape that is not a RelationshipsShape makes this cast throw, so the Catch reports
            ' the error and the base call at the end of the Try is skipped.
            objRelationshipsShape = CType(Shape, RelationshipsShape)

            If Shape.Selected Then
                ' An alpha of 64 and a width of 5 give a translucent blue frame around the whole
                ' shape rectangle.
                objPen = New Pen(System.Drawing.Color.FromArgb(64, CType(Color.Blue, Color)), 5)

                Graphics.DrawRectangle(objPen, Shape.Rectangle)

                'clean up
                objPen.Dispose()

            End If

            With objRelationshipsShape

                'database icon
                objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_Database.gif")
                objBitmap = New Bitmap(objStream)

                ' The database icon sits 20 pixels above the shape's top edge, beside the server
                ' and database header that DrawShape places at a negative Y.
                Graphics.DrawImage(objBitmap, objRelationshipsShape.X + 1, objRelationshipsShape.Y - 20)

                ' USER_TABLE and SYSTEM_TABLE share one icon. A type with no Case, such as
                ' UNKNOWN, leaves objBitmap holding the database icon, which is then drawn a
                ' second time.
                Select Case .RelationshipShapeType
                    Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_TABLE
                        objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_Table.gif")
                        objBitmap = New Bitmap(objStream)
                    Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_VIEW
                        objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_View.gif")
                        objBitmap = New Bitmap(objStream)
                    Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_STOREDPROCEDURE
                        objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_StoredProcedure.gif")
                        objBitmap = New Bitmap(objStream)
                    Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_FUNCTION
                        objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_Function.gif")
                        objBitmap = New Bitmap(objStream)
                    Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_TRIGGER
                        objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_Trigger.gif")
                        objBitmap = New Bitmap(objStream)
                    Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.SYSTEM_TABLE
                        objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_Table.gif")
                        objBitmap = New Bitmap(objStream)
                    Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_DATATYPE
                        objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_UDDT.gif")
                        objBitmap = New Bitmap(objStream)
                    Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_RULE
                        objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_Rule.gif")
                        objBitmap = New Bitmap(objStream)
                    Case RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE.USER_DEFAULT
                        objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_Default.gif")
                        objBitmap = New Bitmap(objStream)
                End Select

                ' The type icon is inset 5 pixels into the caption row, where DrawShape pads the
                ' caption text with leading spaces to make room for it.
                Graphics.DrawImage(objBitmap, objRelationshipsShape.X + 5, objRelationshipsShape.Y + 5)


            End With

            ' The base hook runs after the icons, so anything it draws lands on top of them.
            MyBase.OnAfterRenderShape(Graphics, Shape)

        Catch ex As Exception
            RaiseError(CLASS_NAME, "OnAfterRenderShape", "")

        End Try
    End Sub

    ''' <summary>
    ''' Renders the key and multiplicity icons at the ends of a foreign key relationship line
    ''' </summary>
    Protected Overrides Sub OnAfterRenderLine(ByVal Graphics As System.Drawing.Graphics, ByVal Line As Aldeno.ERM.Line)
        Dim objRelationshipsLine As RelationshipsLine
        Dim dblWidthFactor As Double, dblHeightFactor As Double
        Dim objBitmap As Bitmap, objStream As Stream

        objRelationshipsLine = CType(Line, RelationshipsLine)

        With objRelationshipsLine
            ' Only visible constraint lines get icons. Every other line still reaches the base
            ' call below.
            If .Visible AndAlso .RelationshipType = RelationshipsLine.RELATIONSHIP_TYPE.CONSTRAINT Then
                'only handle relational lines, we would be needing visibility criteria on
                'column visibility later on in the project
                If .StereotypeType = RelationshipsLine.STEREOTYPE_TYPE.CONSTRAINT_FK OrElse
                    .StereotypeType = RelationshipsLine.STEREOTYPE_TYPE.CONSTRAINT_UNENFORCED_FK Then
                    'only show the Icon on the foreign key side
                    dblWidthFactor = Line.FirstPivot.Location.X - Line.LastPivot.Location.X
                    dblHeightFactor = Line.FirstPivot.Location.Y - Line.LastPivot.Location.Y
                    ' Dividing both deltas by the larger absolute delta scales the vector from
                    ' LastPivot to FirstPivot so that its dominant axis is ±1. For example, First
                    ' (300,100) and Last (100,150) give (200,-50), which becomes (1,-0.25).
                    If Math.Abs(dblWidthFactor) > Math.Abs(dblHeightFactor) Then
                        dblHeightFactor = dblHeightFactor / Math.Abs(dblWidthFactor)
                        dblWidthFactor = dblWidthFactor / Math.Abs(dblWidthFactor)

                    Else
                        dblWidthFactor = dblWidthFactor / Math.Abs(dblHeightFactor)
                        dblHeightFactor = dblHeightFactor / Math.Abs(dblHeightFactor)

                    End If

                    ' The key icon marks the foreign key end of the line.
                    objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_Relationship_Key.gif")
                    objBitmap = New Bitmap(objStream)

                    'render the icon at the appropraite place depending on line caps
                    If Line.StartCap = LineCap.NoAnchor Then
                        Graphics.DrawImage(objBitmap, Line.LastPivot.Location.X + CInt(20 * dblWidthFactor) - 10, Line.LastPivot.Location.Y + CInt(20 * dblHeightFactor))
                    Else
                        Graphics.DrawImage(objBitmap, Line.FirstPivot.Location.X + CInt(-20 * dblWidthFactor) - 10, Line.FirstPivot.Location.Y + CInt(-20 * dblHeightFactor))

                    End If

                    ' ONE_TO_ONE leaves objBitmap holding the key icon, so the end-cap placement
                    ' below draws the key again. Every other multiplicity loads the many icon.
                    Select Case objRelationshipsLine.Multiplicity
                        Case RelationshipsLine.MULTIPLICITY_TYPE.ONE_TO_ONE
                            'do nothing as this is taken into account in the horizon  ?:-|--
                        Case Else
                            'all other types have a many ending, i.e. ??--<
                            objStream = Me.GetType().Assembly.GetManifestResourceStream("SQLDiagrams_Class_Library.Icon_Relationship_Infinite.gif")
                            objBitmap = New Bitmap(objStream)
                    End Select

                    'render the icon at the appropraite place depending on line caps
                    If Line.EndCap = LineCap.NoAnchor Then
                        Graphics.DrawImage(objBitmap, Line.LastPivot.Location.X + CInt(20 * dblWidthFactor) - 10, Line.LastPivot.Location.Y + CInt(20 * dblHeightFactor))
                    Else
                        Graphics.DrawImage(objBitmap, Line.FirstPivot.Location.X + CInt(-20 * dblWidthFactor) - 10, Line.FirstPivot.Location.Y + CInt(-20 * dblHeightFactor))

                    End If

                End If

            End If

        End With
        ' Called for every line, whether or not icons were drawn.
        MyBase.OnAfterRenderLine(Graphics, Line)
    End Sub


    ''' <summary>
    ''' Handles drawing of watermark effect
    ''' </summary>
    Protected Overrides Sub OnPostRender(ByVal Graphics As System.Drawing.Graphics)
        ' The grid is fixed in drawing coordinates and does not depend on the diagram size. X
        ' takes the values 20, 420, 820 and 1220, and Y takes 10, 210 and so on up to 1010, giving
        ' 4 columns by 6 rows.
        Dim nTextX As Integer = 20
        Dim nTextY As Integer = 10

        ' A small notice drawn at alpha 30 in the top-left corner.
        Graphics.DrawString("Evaluation version, not for commercial use", New Font("Tahoma", 7, FontStyle.Bold), New SolidBrush(Color.FromArgb(30, Color.Black)), 10, 10)

        Do
            nTextX = 20
            Do
                ' nTextY \ 200 counts rows (10→0, 210→1, 410→2), so every odd row is shifted 40 to
                ' the right, staggering the text.
                Graphics.DrawString("TRIAL", New Font("Tahoma", 60, FontStyle.Bold), New SolidBrush(Color.FromArgb(50, Color.Navy)), nTextX + CInt(IIf(((nTextY \ 200) Mod 2) = 0, 0, 40)), nTextY, StringFormat.GenericTypographic)
                nTextX = nTextX + 400
            Loop While nTextX <= 1220
            nTextY = nTextY + 200
        Loop While nTextY <= 1100

    End Sub

#End Region

End Class
End Namespace
