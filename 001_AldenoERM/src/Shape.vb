Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization

Imports System.Xml

''' <summary>
''' A diagram shape whose outline is a GraphicsPath in world co-ordinates, with rectCurrent kept
''' as the outline's rounded bounds. Every move, scale and rotation transforms the path first.
''' It then refreshes the bounds, dock percentages and grab-handle path, in that order, and
''' finally raises an event. The state round-trips through the XML built by compSerialize.
''' </summary>
Public Class Shape
    Implements ISerializable, ICloneable

#Region " Class Member Declarations "

    Public Event ShapeInvalid(ByVal sender As Object, ByVal Rect As Rectangle)
    Public Event ShapeScale(ByVal sender As Object, ByVal Rect As Rectangle)
    Public Event ShapeRotate(ByVal sender As Object, ByVal Rotation As Single)
    Public Event ShapeMove(ByVal sender As Object, ByVal Location As Point)
    Public Event DockShare(ByVal sender As Object)
    Public Event ChangeOrder(ByVal sender As Object, ByVal ZOrder As Integer)
    Public Event AnnotationInvalid(ByVal sender As Object)
    Public Event SelectedChanged(ByVal sender As Object)
    Public Event AnnotationTextChanged(ByVal sender As Object)
    Public Event AnnotationSelectedChanged(ByVal sender As Object)

    ''' <summary>
    ''' Declared WithEvents so the Handles-clause handlers at the end of the class follow
    ''' whichever collection is assigned.
    ''' </summary>
    Private WithEvents mobjAnnotations As Annotations = New Annotations()
    Private WithEvents mobjImages As Images = New Images()
    Friend vntKey As Object
    Friend intOrder As Integer

    'Path and bounds for the shape. This doesn't factor in rotation
    Friend gpSelectionPath As New GraphicsPath
    Friend objDockPercentages As New PivotCollection

    ''' <summary>
    ''' Opacity is a percentage of this scale. The same value is the default opacity, the
    ''' default width for a standard type drawn on an empty shape, and the opacity omitted from
    ''' XML.
    ''' </summary>
    Private Const mconstnOpacityScale As Int32 = 100
    Private Const intBorderAllowance As Int32 = 1
    ''' <summary>
    ''' This is the grab handle radius in pixels. Handles are drawn and hit-tested at twice this
    ''' size.
    ''' </summary>
    Private Const intSelectionDistance As Int32 = 3

    ''' <summary>
    ''' The outline in world co-ordinates. rectCurrent must equal its rounded bounds, except
    ''' briefly inside Insert.
    ''' </summary>
    Private gpCurrentPath As New GraphicsPath
    Private rectCurrent As New Rectangle

    Private objBorderColor As Color = Color.Black
    Private objBackColor As Color = Color.White
    Private objGradientColor As Color = Color.White
    Private objCustomPen As Pen
    Private objCustomBrush As Brush
    Private objBorderStyle As DashStyle = DashStyle.Solid
    Private intBorderWidth As Single = 1
    Private intGradientMode As LinearGradientMode = LinearGradientMode.ForwardDiagonal

    Friend objBlend As Blend = Nothing
    Private intRotation As Single
    ''' <summary>
    ''' A percentage from 0 to 100; PrepareOpacity clamps larger Byte values to 100.
    ''' </summary>
    Private intOpacity As Byte = mconstnOpacityScale

    ''' <summary>
    ''' False until Insert or Update, which set it to True directly.
    ''' </summary>
    Private blnVisible As Boolean = False
    Private blnTransparent As Boolean
    Private blnClip As Boolean = True
    Private blnSelected As Boolean
    Private blnAllowMove As Boolean = True
    Private blnAllowScale As Boolean = True
    Private blnShowGradient As Boolean = False
    Private blnShowSelected As Boolean = True
    Private blnShowBorder As Boolean = True

    Private sizMinimumSize As Size = New Size(32, 32)
    Private sizMaximumSize As Size = New Size(320, 320)
    ''' <summary>
    ''' The tag is not written to XML, so neither Clone nor Serialize carries it.
    ''' </summary>
    Private objTag As Object = ""

    Private strHyperlink As String
    Private strToolTip As String
    Private objShapeType As ShapeType = Shape.ShapeType.Custom
    ''' <summary>
    ''' This is overwritten whenever a standard type is drawn; see DrawShape.
    ''' </summary>
    Private blnRedraw As Boolean

#End Region

#Region " Constructors "

    <Description("Creates a new shape at co-ordinates 0,0.")> _
    Public Sub New()
        MyBase.New()
    End Sub

    <Description("Creates a new shape at the specified location.")> _
    Public Sub New(ByVal Location As Point)
        MyBase.New()
        ' Only the location is set here. The path stays empty until Type or GraphicsPath is
        ' assigned and Insert runs, which places it at this point.
        rectCurrent.Location = Location
    End Sub

    <Description("Creates a shape using the appearance properties from the supplied prototype.")> _
    Public Sub New(ByVal ProtoType As Shape)
        MyBase.New()
        FromPrototype(ProtoType)
    End Sub

    <Description("Creates a new shape from the supplied XML.")> _
    Public Sub New(ByVal XML As String)
        MyBase.New()
        Deserialize(XML)
    End Sub

    <Description("Create a new shape by deserialising it directly.")> _
    Public Sub New(ByVal si As SerializationInfo, ByVal sc As StreamingContext)
        MyBase.New()
        ' Data is the XML string written by GetObjectData.
        compDeserialize(si.GetString("Data"))
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Returns the key for this object when contained in a collection.
    ''' </summary>
    <Description("Returns the key for this object when contained in a collection.")> _
    Public ReadOnly Property Key() As Object
        Get
            Return Me.vntKey
        End Get
    End Property

    ''' <summary>
    ''' Sets or gets the tag for this object.
    ''' </summary>
    <Description("Sets or gets the tag for this object.")> _
    Public Overridable Property Tag() As Object
        Get
            Return Me.objTag
        End Get

        Set(ByVal Value As Object)
            Me.objTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the shape's annotation collection which defines all text and text objects for this shape.
    ''' </summary>
    <Description("Returns the shape's annotation collection which defines all text and text objects for this shape.")> _
    Public Property Annotations() As Annotations
        Get
            Return Me.mobjAnnotations
        End Get

        Set(ByVal Value As Annotations)
            ' Assigning the WithEvents field moves the Handles-clause handlers to the new
            ' collection.
            Me.mobjAnnotations = Value
            Me.OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' Returns the shape's images collection which holds all image objects for this shape.
    ''' </summary>
    <Description("Returns the shape's images collection which holds all image objects for this shape.")> _
    Public Property Images() As Images
        Get
            Return Me.mobjImages
        End Get

        Set(ByVal Value As Images)
            Me.mobjImages = Value
            Me.OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the type of graphics path for this shape.
    ''' </summary>
    <Description("Sets or gets the type of graphics path for this shape.")> _
    Public Overridable Property Type() As ShapeType
        Get
            Return Me.objShapeType
        End Get

        Set(ByVal Value As ShapeType)
            Me.objShapeType = Value
            ' IsEmpty is true only when location and size are all zero, so the second test
            ' also catches a shape placed somewhere with no size yet. Such a shape is drawn
            ' 100 by 60.
            If rectCurrent.IsEmpty OrElse (rectCurrent.Width = 0 AndAlso rectCurrent.Height = 0) Then
                DrawShape(mconstnOpacityScale, 60)
            Else
                DrawShape(rectCurrent.Width, rectCurrent.Height)
            End If
            ' DrawShape already inserts a standard shape. For Custom it exits at once, so this
            ' call alone rebases the existing path onto the shape's location.
            Me.Insert()
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the shape's path is redrawn when the flowshape is resized.
    ''' </summary>
    <Description("Determines whether the shape's path is redrawn when the flowshape is resized.")> _
    Public Overridable Property Redraw() As Boolean
        Get
            Return Me.blnRedraw
        End Get

        Set(ByVal Value As Boolean)
            Me.blnRedraw = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the hyperlink for this shape when used in an SVG model.
    ''' </summary>
    <Description("Gets or sets the hyperlink for this shape when used in an SVG model.")> _
    Public Overridable Property Hyperlink() As String
        Get
            Return strHyperlink
        End Get

        Set(ByVal Value As String)
            strHyperlink = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the tooltip for this shape.
    ''' </summary>
    <Description("Gets or sets the tooltip for this shape.")> _
    Public Overridable Property Tooltip() As String
        Get
            Return strToolTip
        End Get

        Set(ByVal Value As String)
            strToolTip = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the gradient color is used to render a shape gradient.
    ''' </summary>
    <Description("Determines whether the gradient color is used to render a shape gradient.")> _
    Public Overridable Property ShowGradient() As Boolean
        Get
            Return blnShowGradient
        End Get

        Set(ByVal Value As Boolean)
            If blnShowGradient <> Value Then
                blnShowGradient = Value
                OnShapeInvalid()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the selection grab handles are rendered for this shape.
    ''' </summary>
    <Description("Determines whether the selection grab handles are rendered for this shape.")> _
    Public Overridable Property ShowSelected() As Boolean
        Get
            Return Me.blnShowSelected
        End Get

        Set(ByVal Value As Boolean)
            If Me.blnShowSelected <> Value Then
                Me.blnShowSelected = Value
                OnShapeInvalid()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the outline determined by the graphicspath is shown for this shape.
    ''' </summary>
    <Description("Determines whether the outline determined by the graphicspath is shown for this shape.")> _
    Public Overridable Property ShowBorder() As Boolean
        Get
            Return Me.blnShowBorder
        End Get

        Set(ByVal Value As Boolean)
            If Me.blnShowBorder <> Value Then
                Me.blnShowBorder = Value
                OnShapeInvalid()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determines whether this shape can be moved by a model move action.
    ''' </summary>
    <Description("Determines whether this shape can be moved by a model move action.")> _
    Public Overridable Property AllowMove() As Boolean
        Get
            Return Me.blnAllowMove
        End Get

        Set(ByVal Value As Boolean)
            Me.blnAllowMove = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether this shape can be scaled by a model size action.
    ''' </summary>
    <Description("Determines whether this shape can be scaled by a model size action.")> _
    Public Overridable Property AllowScale() As Boolean
        Get
            Return Me.blnAllowScale
        End Get

        Set(ByVal Value As Boolean)
            Me.blnAllowScale = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the image and text and confined to the shape's graphics path.
    ''' </summary>
    <Description("Determines whether the image and text and confined to the shape's graphics path.")> _
    Public Overridable Property Clip() As Boolean
        Get
            Return blnClip
        End Get

        Set(ByVal Value As Boolean)
            If blnClip <> Value Then
                blnClip = Value
                OnShapeInvalid()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defines the percentage opacity for the background of this shape.
    ''' </summary>
    <Description("Defines the percentage opacity for the background of this shape.")> _
    Public Overridable Property Opacity() As Byte
        Get
            Return intOpacity
        End Get

        Set(ByVal Value As Byte)
            If intOpacity <> Value Then
                intOpacity = Value
                PrepareOpacity()
                OnShapeInvalid()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether a shape is filled with the background color or not.
    ''' </summary>
    <Description("Indicates whether a shape is filled with the background color or not.")> _
    Public Overridable Property Transparent() As Boolean
        Get
            Return blnTransparent
        End Get

        Set(ByVal Value As Boolean)
            If Value <> blnTransparent Then
                blnTransparent = Value
                OnShapeInvalid()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The color used to draw the shape's borders.
    ''' </summary>
    <Description("The color used to draw the shape's borders.")> _
    Public Overridable Property BorderColor() As Color
        Get
            Return objBorderColor
        End Get

        Set(ByVal Value As Color)
            objBorderColor = Value
            OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' Sets or retrieves the dash style used to draw the shape's border.
    ''' </summary>
    <Description("Sets or retrieves the dash style used to draw the shape's border.")> _
    Public Overridable Property BorderStyle() As DashStyle
        Get
            Return objBorderStyle
        End Get

        Set(ByVal Value As DashStyle)
            objBorderStyle = Value
            OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' Sets or retrieves the width used to draw the shape's border.
    ''' </summary>
    <Description("Sets or retrieves the width used to draw the shape's border.")> _
    Public Overridable Property BorderWidth() As Single
        Get
            Return intBorderWidth
        End Get

        Set(ByVal Value As Single)
            intBorderWidth = Value
            OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' The color used to draw the shape's background.
    ''' </summary>
    <Description("The color used to draw the shape's background.")> _
    Public Overridable Property BackColor() As Color
        Get
            Return objBackColor
        End Get

        Set(ByVal Value As Color)
            ' PrepareOpacity overwrites the alpha of the colour just assigned with the one
            ' derived from Opacity. To change transparency, set Opacity rather than the
            ' colour's alpha.
            objBackColor = Value
            PrepareOpacity()
            OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' The color used to combine the shape's background color when drawing a gradient effect.
    ''' </summary>
    <Description("The color used to combine the shape's background color when drawing a gradient effect.")> _
    Public Overridable Property GradientColor() As Color
        Get
            Return objGradientColor
        End Get

        Set(ByVal Value As Color)
            objGradientColor = Value
            PrepareOpacity()
            OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' Determines how gradients are drawn for this shape.
    ''' </summary>
    <Description("Determines how gradients are drawn for this shape.")> _
    Public Overridable Property GradientMode() As LinearGradientMode
        Get
            Return intGradientMode
        End Get

        Set(ByVal Value As LinearGradientMode)
            intGradientMode = Value
            OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' Determines how gradients are blended for this shape.
    ''' </summary>
    <Description("Determines how gradients are blended for this shape.")> _
    Public Overridable Property Blend() As Blend
        Get
            Return objBlend
        End Get

        Set(ByVal Value As Blend)
            objBlend = Value
            OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' Specifys the clockwise direction of the shape in degrees.
    ''' </summary>
    <Description("Specifys the clockwise direction of the shape in degrees.")> _
    Public Overridable Property Rotation() As Single
        Get
            Return intRotation
        End Get

        Set(ByVal Value As Single)
            ' Rotation is absolute, while RotateShape adds to it. ShapeMove is raised as well
            ' because turning about the centre changes the bounding rectangle's location.
            RotateTo(Value)
            SetSelectionPath()
            OnShapeRotate(intRotation)
            OnShapeMove(rectCurrent.Location)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a custom pen used for drawing this shape.
    ''' </summary>
    <Description("Gets or sets a custom pen used for drawing this shape.")> _
    Public Overridable Property CustomPen() As Pen
        Get
            Return objCustomPen
        End Get

        Set(ByVal Value As Pen)
            objCustomPen = Value
            OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a custom brush used for drawing this shape.
    ''' </summary>
    <Description("Gets or sets a custom brush used for drawing this shape.")> _
    Public Overridable Property CustomBrush() As Brush
        Get
            Return objCustomBrush
        End Get

        Set(ByVal Value As Brush)
            objCustomBrush = Value
            OnShapeInvalid()
        End Set
    End Property

    ''' <summary>
    ''' Rotates the shape clockwise by the speciifed number in degrees.
    ''' </summary>
    <Description("Rotates the shape clockwise by the speciifed number in degrees.")> _
    Public Overridable Sub RotateShape(ByVal Value As Single)
        RotateTo(intRotation + Value)
        SetSelectionPath()
        OnShapeRotate(intRotation)
        OnShapeMove(rectCurrent.Location)
    End Sub

    ''' <summary>
    ''' The rectangle which completely bounds the exterior of this shape.
    ''' </summary>
    <Description("The rectangle which completely bounds the exterior of this shape.")> _
    Public ReadOnly Property Rectangle() As Rectangle
        Get
            Return rectCurrent
        End Get
    End Property

    ''' <summary>
    ''' The path information which defines how the shape is rendered during drawing operations.
    ''' </summary>
    <Description("The path information which defines how the shape is rendered during drawing operations.")> _
    Public Overridable Property GraphicsPath() As GraphicsPath
        Get
            Return gpCurrentPath
        End Get

        Set(ByVal Value As GraphicsPath)
            ' Only the reference is replaced. The bounds and grab handles are not updated
            ' until Insert, Update or Refresh runs.
            gpCurrentPath = Value
        End Set
    End Property

    ''' <summary>
    ''' The path information which defines how the grab handles are rendered, when the shape is selected, during drawing operations.
    ''' </summary>
    <Description("The path information which defines how the grab handles are rendered, when the shape is selected, during drawing operations.")> _
    Public ReadOnly Property SelectionPath() As GraphicsPath
        Get
            Return gpSelectionPath
        End Get
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Returns a string that represents the current object.
    ''' </summary>
    <Description("Returns a string that represents the current object.")> _
    Public Overrides Function ToString() As String
        Return vntKey.ToString
    End Function

    ''' <summary>
    '''  Returns the grab handle,if any, for this shape from the point specified.
    ''' </summary>
    ''' <param name="x">The x co-ordinate</param>
    ''' <param name="y">The y co-ordinate</param>
    ''' <remarks>This overload returns a handle if any within a 3 pixel spread of the specified point.</remarks>
    <Description("Returns the grab handle,if any, for this shape from the point specified.")> _
    Public Overridable Function GetHandle(ByVal x As Int32, ByVal y As Int32) As HandleType
        ' The default padding is one handle's size, 6 by 6, the same as the drawn handle
        ' ellipses.
        Return compGetHandle(x, y, New Size(intSelectionDistance * 2, intSelectionDistance * 2))
    End Function

    ''' <summary>
    '''  Returns the grab handle,if any, for this shape from the point specified with the specified padding.
    ''' </summary>
    ''' <param name="x">The x co-ordinate</param>
    ''' <param name="y">The y co-ordinate</param>
    ''' <param name="Padding">The size of the spread around the point</param>
    <Description("Returns the grab handle,if any, for this shape from the point specified with the specified padding.")> _
    Public Overridable Function GetHandle(ByVal x As Int32, ByVal y As Int32, ByVal Padding As Size) As HandleType
        Return compGetHandle(x, y, Padding)
    End Function

    ''' <summary>
    ''' Indicates whether or the shape is currently selected and it's selection path is displayed.
    ''' </summary>
    <Description("Indicates whether or the shape is currently selected and it's selection path is displayed.")> _
    Public Overridable Property Selected() As Boolean
        Get
            Return blnSelected
        End Get

        Set(ByVal Value As Boolean)
            If blnSelected <> Value Then
                blnSelected = Value
                OnSelectedChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the shape is currently visible and rendered during drawing operations.
    ''' </summary>
    <Description("Indicates whether the shape is currently visible and rendered during drawing operations.")> _
    Public Overridable Property Visible() As Boolean
        Get
            Return blnVisible
        End Get

        Set(ByVal Value As Boolean)
            If blnVisible <> Value Then
                blnVisible = Value
                OnShapeInvalid()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Causes the shape to raise an event indicating it needs to be re-rendered.
    ''' </summary>
    <Description("Causes the shape to raise an event indicating it needs to be re-rendered.")> _
    Public Overridable Sub Invalidate()
        OnShapeInvalid()
    End Sub

    ''' <summary>
    ''' Scales and moves a shape by the new supplied ratios and changes.
    ''' </summary>
    <Description("Scales and moves a shape by the new supplied ratios and changes.")> _
    Public Overridable Sub Scale(ByVal scaleX As Single, ByVal scaleY As Single, ByVal dx As Single, ByVal dy As Single)
        compScale(scaleX, scaleY, dx, dy)
        ' compScale has already updated the bounds and dock percentages. The grab-handle path
        ' is built from those bounds, so it must be rebuilt after them.
        SetSelectionPath()
        If blnRedraw Then
            ' DrawShape regenerates the outline from the bounds compScale has just set, then
            ' re-inserts it at the same location.
            DrawShape(Rectangle.Width, Rectangle.Height)
        End If
        OnShapeScale(rectCurrent)
    End Sub

    ''' <summary>
    ''' Gets or sets the position of the shape in pixels..
    ''' </summary>
    <Description("Gets or sets the position of the shape in pixels..")> _
    Public Overridable Property Location() As Point
        Get
            Return rectCurrent.Location
        End Get

        Set(ByVal Value As Point)
            ' Dock percentages and the grab-handle path depend on the new location, so both
            ' are refreshed before ShapeMove reaches listeners.
            MoveToPoint(Value.X, Value.Y)
            objDockPercentages.AssignDockPercentages()
            SetSelectionPath()
            OnShapeMove(rectCurrent.Location)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the x co-ordinate of the position of the shape in pixels.
    ''' </summary>
    <Description("Gets or sets the x co-ordinate of the position of the shape in pixels.")> _
    Public Overridable Property X() As Int32
        Get
            Return rectCurrent.Location.X
        End Get

        Set(ByVal Value As Int32)
            MoveToPoint(Value, rectCurrent.Location.Y)
            objDockPercentages.AssignDockPercentages()
            SetSelectionPath()
            OnShapeMove(rectCurrent.Location)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets y co-ordinate of the position of the shape in pixels.
    ''' </summary>
    <Description("Gets or sets y co-ordinate of the position of the shape in pixels.")> _
    Public Overridable Property Y() As Int32
        Get
            Return rectCurrent.Location.Y
        End Get

        Set(ByVal Value As Int32)
            MoveToPoint(rectCurrent.Location.X, Value)
            objDockPercentages.AssignDockPercentages()
            SetSelectionPath()
            OnShapeMove(rectCurrent.Location)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the size of the shape.
    ''' </summary>
    <Description("Gets or sets the size of the shape.")> _
    Public Overridable Property Size() As Size
        Get
            Return rectCurrent.Size
        End Get

        Set(ByVal Value As Size)
            ' compSize only raises values below MinimumSize, and compScale then enforces both
            ' limits on the resulting ratio.
            compSize(Value.Width, Value.Height)
            SetSelectionPath()
            If blnRedraw Then
                DrawShape(Rectangle.Width, Rectangle.Height)
            End If
            OnShapeScale(rectCurrent)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Width of the shape.
    ''' </summary>
    <Description("Gets or sets the Width of the shape.")> _
    Public Overridable Property Width() As Int32
        Get
            Return rectCurrent.Width
        End Get

        Set(ByVal Value As Int32)
            compSize(Value, rectCurrent.Height)
            SetSelectionPath()
            If blnRedraw Then
                DrawShape(Rectangle.Width, Rectangle.Height)
            End If
            OnShapeScale(rectCurrent)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Height of the shape.
    ''' </summary>
    <Description("Gets or sets the Height of the shape.")> _
    Public Overridable Property Height() As Int32
        Get
            Return rectCurrent.Height
        End Get

        Set(ByVal Value As Int32)
            compSize(rectCurrent.Width, Value)
            SetSelectionPath()
            If blnRedraw Then
                DrawShape(Rectangle.Width, Rectangle.Height)
            End If
            OnShapeScale(rectCurrent)
        End Set
    End Property

    ''' <summary>
    ''' Determines the minimum width and height the shape can be resized to through the model interface.
    ''' </summary>
    <Description("Determines the minimum width and height the shape can be resized to through the model interface.")> _
    Public Overridable Property MinimumSize() As Size
        Get
            Return sizMinimumSize
        End Get

        Set(ByVal Value As Size)
            sizMinimumSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines the maximum width and height the shape can be resized to through the model interface.
    ''' </summary>
    <Description("Determines the maximum width and height the shape can be resized to through the model interface.")> _
    Public Overridable Property MaximumSize() As Size
        Get
            Return sizMaximumSize
        End Get

        Set(ByVal Value As Size)
            sizMaximumSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zorder for this shape.
    ''' </summary>
    <Description("Returns the zorder for this shape.")> _
    Public ReadOnly Property Zorder() As Integer
        Get
            Return intOrder
        End Get
    End Property

    ''' <summary>
    ''' Moves a shape to the specified location.
    ''' </summary>
    <Description("Moves a shape to the specified location.")> _
    Public Overridable Sub Move(ByVal x As Int32, ByVal y As Int32)
        MoveToPoint(x, y)
        objDockPercentages.AssignDockPercentages()
        SetSelectionPath()
        OnShapeMove(rectCurrent.Location)
    End Sub

    ''' <summary>
    ''' Moves a shape by the offset values supplied.
    ''' </summary>
    <Description("Moves a shape by the offset values supplied.")> _
    Public Overridable Sub Offset(ByVal dx As Int32, ByVal dy As Int32)
        ' OffsetToPoint moves the path and the location together by dx, dy. Unlike
        ' MoveToPoint, it doesn't depend on rectCurrent matching the path.
        OffsetToPoint(dx, dy)
        objDockPercentages.AssignDockPercentages()
        SetSelectionPath()
        OnShapeMove(rectCurrent.Location)
    End Sub

    ''' <summary>
    ''' Inserts the current graphics path into the world co-ordinates of the shape and updates the shape's selection path and bounding rectangle.
    ''' </summary>
    <Description("Inserts the current graphics path into the world co-ordinates of the shape and updates the shape's selection path and bounding rectangle.")> _
    Public Overridable Sub Insert()
        blnVisible = True
        MovePathToZero()
        ' MovePathToZero has just put the path's top-left at 0,0, but rectCurrent still holds
        ' the old location. MoveToPoint therefore translates by (2x - x) = x, and the path
        ' lands on the stored location. For location 10,20 the path moves by 10,20, and the
        ' temporary 20,40 is replaced by compUpdate on the next line.
        Me.MoveToPoint(rectCurrent.Location.X * 2, rectCurrent.Location.Y * 2)
        ' This must follow the move. Recomputing the bounds from the path corrects the doubled
        ' location and also picks up the size of a newly assigned path.
        compUpdate()
        objDockPercentages.AssignDockPercentages()
        SetSelectionPath()
        OnChangeOrder(intOrder)
    End Sub

    ''' <summary>
    ''' Updates the shape's selection path and bounding rectangle.
    ''' </summary>
    <Description("Updates the shape's selection path and bounding rectangle.")> _
    Public Overridable Sub Update()
        ' Update keeps the path where it is, whereas Insert also rebases it onto the stored
        ' location. Both mark the shape visible without raising ShapeInvalid, and both raise
        ' ChangeOrder with the current z-order.
        blnVisible = True
        compUpdate()
        objDockPercentages.AssignDockPercentages()
        SetSelectionPath()
        OnChangeOrder(intOrder)
    End Sub

    ''' <summary>
    ''' Recalculates and redraws the shape.
    ''' </summary>
    <Description("Recalculates and redraws the shape.")> _
    Public Overridable Sub Refresh()
        ' Unlike Update, this leaves Visible alone and raises no event.
        compUpdate()
        objDockPercentages.AssignDockPercentages()
        SetSelectionPath()
    End Sub

    ''' <summary>
    ''' Serializes the shape as xml.
    ''' </summary>
    <Description("Serializes the shape as xml.")> _
    Public Overridable Function Serialize() As String
        Return compSerialize("")
    End Function

    ''' <summary>
    ''' Serializes the shape as xml.
    ''' </summary>
    <Description("Serializes the shape as xml.")> _
    Public Overridable Function Serialize(ByVal Key As Object) As String
        Return compSerialize(Key.ToString)
    End Function

    ''' <summary>
    ''' Deserializes the shape from xml.
    ''' </summary>
    <Description("Serializes the shape as xml.")> _
    Public Overridable Sub Deserialize(ByVal XML As String)
        compDeserialize(XML)
    End Sub

#End Region

#Region " Protected Overridable Event Raising Functions "

    ''' <summary>
    ''' Raises the shape move event.
    ''' </summary>
    <Description("Raises the shape move event.")> _
    Protected Overridable Sub OnShapeMove(ByVal Location As Point)
        RaiseEvent ShapeMove(Me, Location)
    End Sub

    ''' <summary>
    ''' Raises the shape rotate event.
    ''' </summary>
    <Description("Raises the shape rotate event.")> _
    Protected Overridable Sub OnShapeRotate(ByVal Rotation As Single)
        RaiseEvent ShapeRotate(Me, Rotation)
    End Sub

    ''' <summary>
    ''' Raises the shape scale event.
    ''' </summary>
    <Description("Raises the shape scale event.")> _
    Protected Overridable Sub OnShapeScale(ByVal Rect As Rectangle)
        RaiseEvent ShapeScale(Me, Rect)
    End Sub

    ''' <summary>
    ''' Raises the dock share event.
    ''' </summary>
    <Description("Raises the dock share event.")> _
    Public Overridable Sub OnDockShare()
        RaiseEvent DockShare(Me)
    End Sub

    ''' <summary>
    ''' Raises the change order event.
    ''' </summary>
    <Description("Raises the dock share event.")> _
    Public Overridable Sub OnChangeOrder(ByVal ZOrder As Integer)
        RaiseEvent ChangeOrder(Me, ZOrder)
    End Sub

    ''' <summary>
    ''' Raises the shape invalid event.
    ''' </summary>
    <Description("Raises the shape invalid event.")> _
    Protected Overridable Sub OnShapeInvalid()
        ' This passes the bounds as they stand after the change.
        RaiseEvent ShapeInvalid(Me, rectCurrent)
    End Sub

    ''' <summary>
    ''' Raises the shape SelectedChanged event.
    ''' </summary>
    <Description("Raises the shape SelectedChanged event.")> _
    Protected Overridable Sub OnSelectedChanged()
        RaiseEvent SelectedChanged(Me)
    End Sub

    ''' <summary>
    ''' Raises the AnnotationSelectedChanged event
    ''' </summary>
    ''' <param name="sender"></param>
    <Description("Raises the AnnotationSelectedChanged event")> _
    Protected Overridable Sub OnAnnotationSelectedChanged(ByVal sender As Object)
        RaiseEvent AnnotationSelectedChanged(sender)
    End Sub

    ''' <summary>
    ''' Raises the AnnotationTextChanged event
    ''' </summary>
    ''' <param name="sender"></param>
    <Description("Raises the AnnotationTextChanged event")> _
    Protected Overridable Sub OnAnnotationTextChanged(ByVal sender As Object)
        RaiseEvent AnnotationTextChanged(sender)
    End Sub

    ''' <summary>
    ''' Raises the AnnotationInvalid event
    ''' </summary>
    ''' <param name="sender"></param>
    <Description("Raises the AnnotationInvalid event")> _
    Protected Overridable Sub OnAnnotationInvalid(ByVal sender As Object)
        RaiseEvent AnnotationInvalid(sender)
    End Sub

#End Region

#Region " Shared Members "

    ''' <summary>
    ''' Specifies the available handle types.
    ''' </summary>
    Public Enum HandleType
        None
        TopLeft
        Top
        TopRight
        Left
        Right
        BottomLeft
        Bottom
        BottomRight
    End Enum

    ''' <summary>
    ''' Specifies the generic shape types.
    ''' </summary>
    Public Enum ShapeType As Integer
        ''' <summary>
        ''' Indicates a custom shape defined at design time.
        ''' </summary>
        Custom = 0

        ''' <summary>
        ''' Indicates a rectangle shape.
        ''' </summary>
        Rectangle

        ''' <summary>
        ''' Indicates a Rounded Rectangle shape.
        ''' </summary>
        RoundedRectangle

        ''' <summary>
        ''' Indicates a elipse shape.
        ''' </summary>
        Elipse

        ''' <summary>
        ''' Indicates a ciruclar shape.
        ''' </summary>
        Circle

        ''' <summary>
        ''' Indicates a diamond shape.
        ''' </summary>
        Diamond

        ''' <summary>
        ''' Indicates an arrow shape pointing to the top of the component.
        ''' </summary>
        TopTriangle

        ''' <summary>
        ''' Indicates an arrow shape pointing to the bottom of the component.
        ''' </summary>
        BottomTriangle

        ''' <summary>
        ''' Indicates an arrow shape pointing to the left of the component.
        ''' </summary>
        LeftTriangle

        ''' <summary>
        ''' Indicates an arrow shape pointing to the right of the component.
        ''' </summary>
        RightTriangle

        ''' <summary>
        ''' Indicates an octagon shape.
        ''' </summary>
        Octagon
    End Enum

#End Region

#Region " Public Interface "

    Public Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        ' The constructor that takes SerializationInfo reads this same Data value back.
        info.AddValue("Data", compSerialize(vntKey.ToString))
    End Sub

    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        ' The copy is made through the XML form without a key, so it has no key. It also lacks
        ' anything compSerialize doesn't write: the custom pen, custom brush and tag.
        Return New Shape(compSerialize(""))
    End Function

#End Region

#Region " Private Serialization Procedures "

    Private Function compSerialize(ByVal strKey As String) As String

#Region " Local Variable Declarations "

        'General declarations
        Dim X As Integer
        Dim xmlgrandchild As XmlElement
        Dim xmlchild As XmlElement
        Dim xmlitem As XmlElement
        Dim xmlelement As XmlElement
        Dim xmlconvert As XmlConvert
        Dim objPathData As PathData
#End Region

        Dim objDoc As New XmlDocument
        xmlconvert = New XmlConvert

        'Create root element
        xmlelement = objDoc.CreateElement("Shape")
        If Not strKey = "" Then xmlelement.SetAttribute("key", strKey)

        'Serialise base class variables
        xmlelement.SetAttribute("BorderColor", objBorderColor.ToArgb.ToString)
        xmlelement.SetAttribute("BackColor", objBackColor.ToArgb.ToString)
        xmlelement.SetAttribute("GradientColor", objGradientColor.ToArgb.ToString)
        xmlelement.SetAttribute("GradientMode", CInt(intGradientMode).ToString)
        xmlelement.SetAttribute("BorderStyle", CInt(objBorderStyle).ToString)

        ' Values equal to the field defaults are omitted: border width 1, rotation 0, opacity
        ' 100, minimum 32 by 32 and maximum 320 by 320. Loading leaves the default in place
        ' when the attribute is absent. Changing a default means changing both the field
        ' initialiser and these checks.
        If Not BorderWidth = 1 Then xmlelement.SetAttribute("BorderWidth", xmlconvert.ToString(intBorderWidth))
        If Not Rotation = 0 Then xmlelement.SetAttribute("Rotation", Rotation.ToString)
        If Not Opacity = mconstnOpacityScale Then xmlelement.SetAttribute("Opacity", intOpacity.ToString)

        If Not strHyperlink = "" Then xmlelement.SetAttribute("Hyperlink", strHyperlink)
        If Not strToolTip = "" Then xmlelement.SetAttribute("Tooltip", strToolTip)

        ' CInt(True) is -1 in Visual Basic, so the flags are written as -1 or 0, and CBool
        ' reads either back.
        xmlelement.SetAttribute("Visible", CInt(blnVisible).ToString)
        xmlelement.SetAttribute("Selected", CInt(blnSelected).ToString)
        xmlelement.SetAttribute("Transparent", CInt(blnTransparent).ToString)
        xmlelement.SetAttribute("ShowGradient", CInt(blnShowGradient).ToString)
        xmlelement.SetAttribute("ShowSelected", CInt(blnShowSelected).ToString)
        xmlelement.SetAttribute("ShowBorder", CInt(blnShowBorder).ToString)
        xmlelement.SetAttribute("AllowMove", CInt(blnAllowMove).ToString)
        xmlelement.SetAttribute("AllowScale", CInt(blnAllowScale).ToString)
        xmlelement.SetAttribute("Clip", CInt(blnClip).ToString)
        xmlelement.SetAttribute("ZOrder", intOrder.ToString)
        ' Shape type, dash style and gradient mode are stored as integers. Reordering the
        ' ShapeType members would change what saved XML loads as, and Custom must stay 0
        ' because loading treats 0 as keeping the saved path.
        xmlelement.SetAttribute("Type", CInt(objShapeType).ToString)
        xmlelement.SetAttribute("Redraw", CInt(blnRedraw).ToString)

        objDoc.AppendChild(xmlelement)

        'Append the location to the element
        xmlchild = objDoc.CreateElement("Location")
        xmlchild.SetAttribute("X", rectCurrent.Location.X.ToString)
        xmlchild.SetAttribute("Y", rectCurrent.Location.Y.ToString)
        xmlelement.AppendChild(xmlchild)

        'Serialise any minium or maximum sizes
        If Not sizMinimumSize.Width = 32 Or Not sizMinimumSize.Height = 32 Then
            xmlchild = objDoc.CreateElement("MinimumSize")
            xmlchild.SetAttribute("Width", sizMinimumSize.Width.ToString)
            xmlchild.SetAttribute("Height", sizMinimumSize.Height.ToString)
            xmlelement.AppendChild(xmlchild)
        End If

        If Not sizMaximumSize.Width = 320 Or Not sizMaximumSize.Height = 320 Then
            xmlchild = objDoc.CreateElement("MaximumSize")
            xmlchild.SetAttribute("Width", sizMaximumSize.Width.ToString)
            xmlchild.SetAttribute("Height", sizMaximumSize.Height.ToString)
            xmlelement.AppendChild(xmlchild)
        End If

        'Append the path to the element
        objPathData = gpCurrentPath.PathData
        xmlchild = objDoc.CreateElement("GraphicsPath")
        xmlgrandchild = objDoc.CreateElement("Points")
        xmlgrandchild.SetAttribute("PointCount", gpCurrentPath.PointCount.ToString)
        ' This writes one Point element per path point, in path order. The Types loop below
        ' writes the matching point type for each.
        For X = 0 To objPathData.Points.GetUpperBound(0)
            xmlitem = objDoc.CreateElement("Point")
            xmlitem.SetAttribute("X", xmlconvert.ToString(objPathData.Points(X).X))
            xmlitem.SetAttribute("Y", xmlconvert.ToString(objPathData.Points(X).Y))
            xmlgrandchild.AppendChild(xmlitem)
        Next
        xmlchild.AppendChild(xmlgrandchild)

        'Serialise the types
        xmlgrandchild = objDoc.CreateElement("Types")
        For X = 0 To objPathData.Types.GetUpperBound(0)
            xmlitem = objDoc.CreateElement("Type")
            xmlitem.InnerText = objPathData.Types(X).ToString
            xmlgrandchild.AppendChild(xmlitem)
        Next
        xmlchild.AppendChild(xmlgrandchild)
        xmlelement.AppendChild(xmlchild)

        'Serialise the gradient blend array if it exists
        If Not objBlend Is Nothing Then
            xmlchild = objDoc.CreateElement("Blend")

            xmlgrandchild = objDoc.CreateElement("Factors")
            ' Count holds the upper bound, which is one less than the number of factors. Three
            ' factors are written as Count 2, and loading uses ReDim(2), which gives three
            ' slots.
            xmlgrandchild.SetAttribute("Count", objBlend.Factors.GetUpperBound(0).ToString)
            For X = 0 To objBlend.Factors.GetUpperBound(0)
                xmlitem = objDoc.CreateElement("Factor")
                xmlitem.InnerText = xmlconvert.ToString(objBlend.Factors(X))
                xmlgrandchild.AppendChild(xmlitem)
            Next
            xmlchild.AppendChild(xmlgrandchild)

            xmlgrandchild = objDoc.CreateElement("Positions")
            For X = 0 To objBlend.Positions.GetUpperBound(0)
                xmlitem = objDoc.CreateElement("Position")
                xmlitem.InnerText = xmlconvert.ToString(objBlend.Positions(X))
                xmlgrandchild.AppendChild(xmlitem)
            Next
            xmlchild.AppendChild(xmlgrandchild)

            xmlelement.AppendChild(xmlchild)
        End If

        ' Annotations and Images write their own elements inside the Shape element. Loading
        ' passes the same XML to their constructors.
        xmlelement.InnerXml &= Annotations.Serialize

        xmlelement.InnerXml &= Images.Serialize

        Return xmlelement.OuterXml

    End Function

    Private Sub compDeserialize(ByVal strXML As String)

#Region " Local Variable Declarations "

        'General declarations
        Dim intcount As Integer
        Dim intsubelementcount As Integer
        Dim PointF() As PointF
        Dim FactorsF() As Single
        Dim PositionsF() As Single
        Dim TypeB() As Byte
#End Region

        ' From here on, a statement that throws is skipped and the next one runs. A missing or
        ' unreadable attribute leaves the corresponding value as it was before, usually the
        ' field default.
        On Error Resume Next

        Dim objDoc As New XmlDocument
        Dim xmlconvert As New XmlConvert
        objDoc.LoadXml(strXML)

        'variable declarations
        Dim objRootNode As XmlNode
        Dim objChildNode As XmlNode
        Dim objGrandchildNode As XmlNode
        Dim objAttribute As XmlAttribute

        'Ensure we are deserialising a shape!
        objRootNode = objDoc.SelectSingleNode("//Shape")

        'The annotations and images are held in the same XML as the shape
        mobjAnnotations = New Annotations(strXML)
        mobjImages = New Images(strXML)

        'Get the key attribute if found
        If Not CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("key") Is Nothing Then
            ' vntKey changes only when the XML carries a key attribute. Serialize without a
            ' key omits it.
            vntKey = CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("key").Value
        End If

        'Deserialise base class variables
        If Not CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Hyperlink") Is Nothing Then
            strHyperlink = CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Hyperlink").Value
        End If

        If Not CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Tooltip") Is Nothing Then
            strToolTip = CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Tooltip").Value
        End If

        objChildNode = objRootNode.SelectSingleNode("./Location")
        Me.rectCurrent.Location = New Point(CInt(CType(objChildNode.Attributes, XmlNamedNodeMap).GetNamedItem("X").Value), CInt(CType(objChildNode.Attributes, XmlNamedNodeMap).GetNamedItem("Y").Value))

        'Add the path if found
        objChildNode = objRootNode.SelectSingleNode("./GraphicsPath")
        objGrandchildNode = objChildNode.SelectSingleNode("./Points")
        objAttribute = objGrandchildNode.Attributes.GetNamedItem("PointCount")
        intsubelementcount = CInt(objAttribute.Value)

        ' A path with no points is written with PointCount 0 and is not restored, so the
        ' current path is kept. Types are sized from the same count because a path holds one
        ' type per point.
        If intsubelementcount > 0 Then
            ReDim PointF(intsubelementcount - 1)
            ReDim TypeB(intsubelementcount - 1)

            'Read node then subnode
            intcount = 0
            For Each objNode As XmlNode In objGrandchildNode.ChildNodes
                ' Points and types are matched by position, so the elements must stay in the
                ' order they were written.
                PointF(intcount) = New PointF(xmlconvert.ToSingle(objNode.Attributes.GetNamedItem("X").Value), xmlconvert.ToSingle(objNode.Attributes.GetNamedItem("Y").Value))
                intcount += 1
            Next

            'Reset and read the types
            intcount = 0
            objGrandchildNode = objChildNode.SelectSingleNode("./Types")
            For Each objNode As XmlNode In objGrandchildNode.ChildNodes
                TypeB(intcount) = CByte(objNode.InnerText)
                intcount += 1
            Next

            ' This goes through the property, so only the reference changes. The bounds follow
            ' when Update runs at the end.
            GraphicsPath = New GraphicsPath(PointF, TypeB)
        End If

        'Get the Gradient Blend if Any
        objChildNode = objRootNode.SelectSingleNode("./Blend")
        If Not objChildNode Is Nothing Then
            objGrandchildNode = objChildNode.SelectSingleNode("./Factors")
            objAttribute = objGrandchildNode.Attributes.GetNamedItem("Count")
            intsubelementcount = CInt(objAttribute.Value)

            If intsubelementcount > 0 Then
                ' ReDim takes an upper bound, so this allocates intsubelementcount + 1
                ' elements, matching the number of factors compSerialize wrote.
                ReDim FactorsF(intsubelementcount)
                ReDim PositionsF(intsubelementcount)

                'Read node then subnode
                intcount = 0
                For Each objNode As XmlNode In objGrandchildNode.ChildNodes
                    FactorsF(intcount) = CSng(objNode.InnerText)
                    intcount += 1
                Next

                'Reset and read the positions
                intcount = 0
                objGrandchildNode = objChildNode.SelectSingleNode("./Positions")
                For Each objNode As XmlNode In objGrandchildNode.ChildNodes
                    PositionsF(intcount) = CSng(objNode.InnerText)
                    intcount += 1
                Next

                objBlend = New Blend
                objBlend.Factors = FactorsF
                objBlend.Positions = PositionsF
            End If
        End If

        BorderColor = Color.FromArgb(CInt(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("BorderColor").InnerText))
        ' The alpha stored in the ARGB value is replaced by the BackColor setter, using the
        ' opacity current at this point. The Opacity attribute read further down reapplies
        ' alpha only when it differs from the current value.
        BackColor = Color.FromArgb(CInt(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("BackColor").InnerText))
        GradientColor = Color.FromArgb(CInt(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("GradientColor").InnerText))
        BorderStyle = CType(CInt(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("BorderStyle").InnerText), DashStyle)
        objAttribute = CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("BorderWidth")
        If Not objAttribute Is Nothing Then BorderWidth = xmlconvert.ToSingle(objAttribute.Value)
        GradientMode = CType(CInt(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("GradientMode").InnerText), LinearGradientMode)
        objAttribute = CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Rotation")
        ' This sets the field rather than the Rotation property because the saved path already
        ' carries the rotation, and RotateTo would turn it a second time. CInt keeps whole
        ' degrees only.
        If Not objAttribute Is Nothing Then intRotation = CInt(objAttribute.Value)

        objAttribute = CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Opacity")
        If Not objAttribute Is Nothing Then Opacity = CByte(objAttribute.InnerText)

        ' These go through the properties, so listeners get ShapeInvalid or SelectedChanged
        ' for each value that changes while loading.
        Visible = CBool(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Visible").InnerText)
        Selected = CBool(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Selected").InnerText)
        Transparent = CBool(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Transparent").InnerText)
        ShowGradient = CBool(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("ShowGradient").InnerText)
        ShowSelected = CBool(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("ShowSelected").InnerText)
        ShowBorder = CBool(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("ShowBorder").InnerText)
        AllowMove = CBool(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("AllowMove").InnerText)
        AllowScale = CBool(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("AllowScale").InnerText)
        Clip = CBool(CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Clip").InnerText)
        objAttribute = CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("ZOrder")
        If Not objAttribute Is Nothing Then intOrder = CInt(objAttribute.InnerText)

        'Get the minimum sizing if any 
        objChildNode = objRootNode.SelectSingleNode("./MinimumSize")
        If Not objChildNode Is Nothing Then
            Me.MinimumSize = New Size(CInt(CType(objChildNode.Attributes, XmlNamedNodeMap).GetNamedItem("Width").Value), CInt(CType(objChildNode.Attributes, XmlNamedNodeMap).GetNamedItem("Height").Value))
        End If

        'Get the maximum sizing if any
        objChildNode = objRootNode.SelectSingleNode("./MaximumSize")
        If Not objChildNode Is Nothing Then
            Me.MaximumSize = New Size(CInt(CType(objChildNode.Attributes, XmlNamedNodeMap).GetNamedItem("Width").Value), CInt(CType(objChildNode.Attributes, XmlNamedNodeMap).GetNamedItem("Height").Value))
        End If

        'Get the type attribute if any
        objAttribute = CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Type")

        If Not objAttribute Is Nothing Then
            Dim s As ShapeType = CType(CInt(objAttribute.InnerText), ShapeType)
            ' This runs after the path, location and colours are loaded. For a standard type
            ' the Type setter rebuilds the path at the loaded size and re-inserts it. Custom
            ' (0) keeps the path read from the Points and Types elements.
            If Not s = ShapeType.Custom Then Type = s
        End If

        'Get the redraw attribute if any
        objAttribute = CType(objRootNode.Attributes, XmlNamedNodeMap).GetNamedItem("Redraw")

        ' This is read after Type because DrawShape resets blnRedraw (True only for
        ' RoundedRectangle). The saved value therefore has to be applied last to take effect.
        If Not objAttribute Is Nothing Then
            blnRedraw = CBool(objAttribute.InnerText)
        End If

        ' This recomputes the bounds from the loaded path, so the rectangle ends up matching
        ' the path rather than the Location element. Update also sets blnVisible to True, so a
        ' loaded shape ends visible whatever the Visible attribute held.
        Update()

    End Sub

    Protected Overridable Sub FromPrototype(ByVal Prototype As Shape)

        ' With no prototype, the shape keeps all its defaults.
        If Prototype Is Nothing Then Exit Sub
        With Prototype
            ' Only appearance and size limits are copied. Location, size and the path of a
            ' custom type are not taken from the prototype.
            BackColor = .BackColor
            BorderColor = .BorderColor
            BorderStyle = .BorderStyle
            BorderWidth = .BorderWidth
            Clip = .Clip
            GradientColor = .GradientColor
            GradientMode = .GradientMode
            MinimumSize = .MinimumSize
            MaximumSize = .MaximumSize
            Opacity = .Opacity
            Rotation = .Rotation

            ShowGradient = .ShowGradient
            ShowSelected = .ShowSelected
            ShowBorder = .ShowBorder
            Transparent = .Transparent
            AllowMove = .AllowMove
            AllowScale = .AllowScale

            Visible = .Visible
            ' Setting Type draws a standard outline at this shape's own size, or 100 by 60 if
            ' it has none yet. It also resets Redraw, which is copied on the next line.
            Type = .Type
            Redraw = .Redraw

            ' Pen and Brush are reference types, so this shape shares the prototype's
            ' instances.
            If Not .CustomPen Is Nothing Then CustomPen = .CustomPen
            If Not .CustomBrush Is Nothing Then CustomBrush = .CustomBrush
        End With

    End Sub

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Moves a shape to the specified point.
    ''' </summary>
    ''' <param name="x">The x co-ordinate to move the shape to.</param>
    ''' <param name="y">The y co-ordinate to move the shape to.</param>
    Protected Friend Sub MoveToPoint(ByVal x As Integer, ByVal y As Integer)

        'Declare a translation matrix
        Dim objMatrix As New Matrix
        Dim intX As Single
        Dim intY As Single

        'Move the shape by the offset it is currently from the rectangle
        intX = x - rectCurrent.Location.X
        ' The offset is taken from rectCurrent, not from the path, so rectCurrent must match
        ' the path's top-left before this is called. Insert relies on the one case where it
        ' doesn't. A translation leaves the size unchanged, so only the location is updated.
        intY = y - rectCurrent.Location.Y

        'Change the current rectangle to represent the selection rectangle.
        objMatrix.Translate(intX, intY)
        gpCurrentPath.Transform(objMatrix)
        rectCurrent.Location = New Point(x, y)

    End Sub

    ''' <summary>
    ''' Moves the top left of the graphics path to 0,0.
    ''' </summary>
    Protected Friend Sub MovePathToZero()
        'Move the path so the top left is 0,0
        Dim objMatrix As New Matrix
        Dim rect As Rectangle

        ' The bounds are rounded to whole pixels, so a path whose left edge is at 2.4 ends up
        ' at 0.4 rather than exactly 0.
        rect = System.Drawing.Rectangle.Round(gpCurrentPath.GetBounds)
        objMatrix.Translate(-rect.X, -rect.Y)
        gpCurrentPath.Transform(objMatrix)
    End Sub

    ''' <summary>
    ''' Moves a shape by the new offset values.
    ''' </summary>
    ''' <param name="dx">The offset in pixels by which to move the shape in the x axis.</param>
    ''' <param name="dy">The offset in pixels by which to move the shape in the y axis.</param>
    Protected Friend Sub OffsetToPoint(ByVal dx As Int32, ByVal dy As Int32)
        Dim objMatrix As New Matrix

        objMatrix.Translate(dx, dy)
        gpCurrentPath.Transform(objMatrix)
        rectCurrent.Location = New Point(rectCurrent.Location.X + dx, rectCurrent.Location.Y + dy)
    End Sub

    ''' <summary>
    ''' Scales and moves a shape by the new supplied ratios and changes.
    ''' </summary>
    ''' <param name="scaleX">The horizontal scale ratio.</param>
    ''' <param name="scaleY">The vertical scale ratio.</param>
    ''' <param name="dx">The horizontal amount, in world co-ordinates, to move the shape after scaling.</param>
    ''' <param name="dy">The vertical amount, in world co-ordinates, to move the shape after scaling.</param>
    Private Sub compScale(ByVal scaleX As Single, ByVal scaleY As Single, ByVal dx As Single, ByVal dy As Single)

        'Checking for maximum or minimum size
        If sizMaximumSize.Width < rectCurrent.Width * scaleX Then scaleX = sizMaximumSize.Width / rectCurrent.Width
        If sizMaximumSize.Height < rectCurrent.Height * scaleY Then scaleY = sizMaximumSize.Height / rectCurrent.Height

        If sizMinimumSize.Width > rectCurrent.Width * scaleX Then scaleX = sizMinimumSize.Width / rectCurrent.Width
        If sizMinimumSize.Height > rectCurrent.Height * scaleY Then scaleY = sizMinimumSize.Height / rectCurrent.Height

        Dim objMatrix As New Matrix
        Dim rectan As RectangleF

        'Size the shape to the location required and move it to the upper left corner
        objMatrix.Translate(-rectCurrent.X, -rectCurrent.Y)
        gpCurrentPath.Transform(objMatrix)
        objMatrix.Reset()

        'Change the current rectangle to represent the new rectanglular.
        objMatrix.Scale(scaleX, scaleY)
        gpCurrentPath.Transform(objMatrix)
        objMatrix.Reset()

        'Move the resized shape to it's new location.
        objMatrix.Translate(rectCurrent.X + dx, rectCurrent.Y + dy)
        gpCurrentPath.Transform(objMatrix)

        'Scale the annotations if they allow scaling
        Dim intEnumerator As IDictionaryEnumerator
        intEnumerator = mobjAnnotations.GetEnumerator

        While intEnumerator.MoveNext
            Dim dr As DictionaryEntry = CType(intEnumerator.Current, DictionaryEntry)
            Dim objAnnotation As Annotation = CType(dr.Value, Annotation)

            ' RectangleF is a structure, so the property returns a copy. The copy is changed
            ' here and written back below; otherwise the scaling would be lost.
            rectan = objAnnotation.TextRectangle

            If objAnnotation.AutoScale = Annotation.AutoScaleEnum.Width Or objAnnotation.AutoScale = Annotation.AutoScaleEnum.Both Then
                ' Position is scaled along with size. With scaleX 2, a text rectangle at X 10
                ' with width 20 becomes X 20 with width 40.
                rectan.Width *= scaleX
                rectan.X *= scaleX
            End If

            If objAnnotation.AutoScale = Annotation.AutoScaleEnum.Height Or objAnnotation.AutoScale = Annotation.AutoScaleEnum.Both Then
                rectan.Height *= scaleY
                rectan.Y *= scaleY
            End If

            objAnnotation.TextRectangle = rectan
        End While

        'Scale the images as well
        Dim imageEnumerator As IDictionaryEnumerator = mobjImages.GetEnumerator

        While imageEnumerator.MoveNext
            Dim dr As DictionaryEntry = CType(imageEnumerator.Current, DictionaryEntry)
            Dim objImage As Image = CType(dr.Value, Image)

            ' Images scale only when AutoScale is set, and then position and size scale per
            ' axis, as for annotations.
            If objImage.AutoScale Then
                objImage._currentposition.X *= scaleX
                objImage._currentposition.Y *= scaleY
                objImage._currentsize.Width *= scaleX
                objImage._currentsize.Height *= scaleY
            End If
        End While

        'Update the shape
        compUpdate()
        objDockPercentages.AssignDockPercentages()

    End Sub

    ''' <summary>
    ''' Rotates a shape to the supplied clockwise degree.
    ''' </summary>
    ''' <param name="degrees">The clockwise degree value to which the shape will be rotated.</param>
    ''' <remarks>This method works in conjunction with the Rotation property.</remarks>
    Private Sub RotateTo(ByVal degrees As Single)
        Dim objMatrix As New Matrix(1, 0, 0, 1, 0, 0)
        ' This rotates by the difference from the current angle, so going from 30 to 45
        ' degrees turns the path by 15. The pivot is the centre of the current axis-aligned
        ' bounds, which are recomputed after each turn.
        objMatrix.RotateAt(degrees - Me.intRotation, New PointF(CSng(Me.rectCurrent.X + Me.rectCurrent.Width / 2), CSng(Me.rectCurrent.Y + Me.rectCurrent.Height / 2)))
        gpCurrentPath.Transform(objMatrix)
        intRotation = degrees
        ' From here on, Width and Height describe the bounds of the rotated outline, not the
        ' unrotated shape.
        compUpdate()
    End Sub

    ''' <summary>
    ''' Updates the current bounds.
    ''' </summary>
    Private Sub compUpdate()
        ' The bounds are rounded to whole pixels, so an edge at 10.6 gives 11. Every move,
        ' scale and handle test works from this rounded rectangle.
        rectCurrent = System.Drawing.Rectangle.Round(gpCurrentPath.GetBounds)
    End Sub

    ''' <summary>
    ''' Sets the selection path for the shape.
    ''' </summary>
    Protected Friend Overridable Sub SetSelectionPath()
        Dim rectEllipse As New Rectangle
        gpSelectionPath.Reset()
        ' Each handle is a 6 by 6 ellipse centred on a corner or edge midpoint of rectCurrent,
        ' offset by intSelectionDistance (3).
        rectEllipse.Size = New Size(intSelectionDistance * 2, intSelectionDistance * 2)

        'Set points around the rectangle
        rectEllipse.X = rectCurrent.Location.X - intSelectionDistance
        rectEllipse.Y = rectCurrent.Location.Y - intSelectionDistance

        'Top Left
        gpSelectionPath.AddEllipse(rectEllipse)

        'Top Right
        rectEllipse.X += rectCurrent.Width
        gpSelectionPath.AddEllipse(rectEllipse)

        'Bottom Right
        rectEllipse.Y += rectCurrent.Height
        gpSelectionPath.AddEllipse(rectEllipse)

        'Bottom left
        rectEllipse.X = rectCurrent.Location.X - intSelectionDistance
        gpSelectionPath.AddEllipse(rectEllipse)

        'Top Middle
        If rectCurrent.Width > ((intSelectionDistance * 2) + (intSelectionDistance * 2)) Then
            rectEllipse.X = rectCurrent.Location.X + rectCurrent.Width \ 2 - intSelectionDistance
            rectEllipse.Y = rectCurrent.Location.Y - intSelectionDistance
            gpSelectionPath.AddEllipse(rectEllipse)

            'Bottom Middle
            rectEllipse.Y += rectCurrent.Height
            gpSelectionPath.AddEllipse(rectEllipse)
        End If

        'Left Middle
        If rectCurrent.Height > ((intSelectionDistance * 2) + (intSelectionDistance * 2)) Then
            rectEllipse.X = rectCurrent.Location.X - intSelectionDistance
            rectEllipse.Y = rectCurrent.Location.Y + rectCurrent.Height \ 2 - intSelectionDistance
            gpSelectionPath.AddEllipse(rectEllipse)

            'Right middle
            rectEllipse.X += rectCurrent.Width
            gpSelectionPath.AddEllipse(rectEllipse)
        End If
    End Sub

    ''' <summary>
    ''' Returns the grab handle,if any, for this shape from the point and padding specified.
    ''' </summary>
    ''' <param name="x">The x co-ordinate of the test point.</param>
    ''' <param name="y">The y co-ordinate of the test point.</param>
    ''' <param name="Padding">The padding around the test point.</param>
    Friend Function compGetHandle(ByVal x As Int32, ByVal y As Int32, ByVal Padding As Size) As HandleType
        Dim rectEllipse As New Rectangle
        ' Corners are tested before edge midpoints, so where boxes overlap on a small shape
        ' the corner is returned. The box size is Padding, and its top-left sits 3 pixels up
        ' and left of each handle point, as in SetSelectionPath.
        rectEllipse.Size = Padding

        'Set points around the rectangle
        rectEllipse.X = rectCurrent.Location.X - intSelectionDistance
        rectEllipse.Y = rectCurrent.Location.Y - intSelectionDistance

        'Top Left
        If rectEllipse.Contains(x, y) Then Return HandleType.TopLeft

        'Top Right
        rectEllipse.X += rectCurrent.Width
        If rectEllipse.Contains(x, y) Then Return HandleType.TopRight

        'Bottom Right
        rectEllipse.Y += rectCurrent.Height
        If rectEllipse.Contains(x, y) Then Return HandleType.BottomRight

        'Bottom left
        rectEllipse.X = rectCurrent.Location.X - intSelectionDistance
        If rectEllipse.Contains(x, y) Then Return HandleType.BottomLeft

        'Top Middle
        If rectCurrent.Width > ((intSelectionDistance * 2) + (intSelectionDistance * 2)) Then
            rectEllipse.X = rectCurrent.Location.X + rectCurrent.Width \ 2 - intSelectionDistance
            rectEllipse.Y = rectCurrent.Location.Y - intSelectionDistance
            If rectEllipse.Contains(x, y) Then Return HandleType.Top

            'Bottom Middle
            rectEllipse.Y += rectCurrent.Height
            If rectEllipse.Contains(x, y) Then Return HandleType.Bottom
        End If

        'Left Middle
        If rectCurrent.Height > ((intSelectionDistance * 2) + (intSelectionDistance * 2)) Then
            rectEllipse.X = rectCurrent.Location.X - intSelectionDistance
            rectEllipse.Y = rectCurrent.Location.Y + rectCurrent.Height \ 2 - intSelectionDistance
            If rectEllipse.Contains(x, y) Then Return HandleType.Left

            'Right middle
            rectEllipse.X += rectCurrent.Width
            If rectEllipse.Contains(x, y) Then Return HandleType.Right
        End If

        Return HandleType.None
    End Function

    ''' <summary>
    ''' Scales the shape's alpha level by the opacity value.
    ''' </summary>
    Private Sub PrepareOpacity()
        Dim intA As Int32

        ' Opacity is a Byte, so values 101 to 255 can arrive here. They are clamped and the
        ' field itself is rewritten, so Opacity then reads back 100.
        If intOpacity > mconstnOpacityScale Then intOpacity = mconstnOpacityScale

        ' This maps the 0-100 opacity onto the 0-255 alpha channel: 100 gives 255 and 20 gives
        ' 51. Any alpha already in the back and gradient colours is replaced.
        intA = CInt(2.55 * intOpacity)
        objBackColor = Color.FromArgb(intA, objBackColor.R, objBackColor.G, objBackColor.B)
        objGradientColor = Color.FromArgb(intA, objGradientColor.R, objGradientColor.G, objGradientColor.B)

    End Sub

    ''' <summary>
    ''' Calculates the zoom necessary to render the flowshape at wdth and height.
    ''' </summary>
    ''' <param name="intWidth">The width to which the shape is scaled.</param>
    ''' <param name="intHeight">The height to which the shape is scaled.</param>
    Private Sub compSize(ByVal intWidth As Integer, ByVal intHeight As Integer)

        ' The minimum is applied before the ratio is computed, and the maximum is applied
        ' later in compScale. Asking for width 150 on a shape 100 wide gives a zoom of 1.5.
        If intWidth < sizMinimumSize.Width Then intWidth = sizMinimumSize.Width
        If intHeight < sizMinimumSize.Height Then intHeight = sizMinimumSize.Height

        Dim intZoomX As Single
        Dim intZoomY As Single

        'Detemine the scale for each axis
        intZoomX = intWidth / rectCurrent.Width
        intZoomY = intHeight / rectCurrent.Height

        compScale(intZoomX, intZoomY, 0, 0)

    End Sub

#End Region

#Region " Protected Friend Functions "

    ''' <summary>
    ''' Redraws the flowchart path by Shape type to a fixed dimension.
    ''' </summary>
    ''' <param name="intWidth">The width to which to redraw the shape.</param>
    ''' <param name="intHeight">The height to which to redraw the shape.</param>
    Protected Overridable Sub DrawShape(ByVal intWidth As Int32, ByVal intHeight As Int32)

        'Ensure that a standard shape has been sent
        If objShapeType = ShapeType.Custom Then Exit Sub

        Dim intMidX As Int32
        Dim intMidY As Int32

        Dim objPath As New GraphicsPath
        Dim rect As New Rectangle

        rect.Width = intWidth
        rect.Height = intHeight
        intMidX = intWidth \ 2
        intMidY = intHeight \ 2

        ' This is cleared for every standard type and set again only for RoundedRectangle, so
        ' assigning Type replaces any earlier Redraw setting.
        blnRedraw = False

        ' Figures are built in local co-ordinates, and Insert afterwards moves the path's
        ' top-left to the shape location. Where a figure starts therefore doesn't set its
        ' position. In most cases intMidY is derived from the width and intMidX from the
        ' height.
        Select Case objShapeType
            Case ShapeType.BottomTriangle
                intMidY = CInt(intWidth * 0.4)
                intMidX = CInt(intHeight * 0.8)
                With objPath
                    .AddLine(0, 0, intMidY * 2, 0)
                    .AddLine(intMidY * 2, 0, intMidY, intMidX)
                    .CloseFigure()

                End With

            Case ShapeType.Circle
                If intWidth < intHeight Then
                    intMidY = intWidth
                    intMidX = intWidth
                Else
                    intMidY = intHeight
                    intMidX = intHeight
                End If
                objPath.AddEllipse(intMidY, intMidX, intMidY * 2, intMidY * 2)


            Case ShapeType.Diamond
                intMidY = CInt(intWidth * 0.3)
                intMidX = CInt(intHeight * 0.5)
                With objPath
                    .AddLine(0, intMidX, intMidY, 0)
                    .AddLine(intMidY, 0, intMidY * 2, intMidX)
                    .AddLine(intMidY * 2, intMidX, intMidY, intHeight)
                    .AddLine(intMidY, intHeight, 0, intMidX)
                End With

            Case ShapeType.Elipse
                intMidY = CInt(intWidth * 0.4)
                intMidX = CInt(intHeight * 0.4)
                objPath.AddEllipse(intMidY, intMidX, intMidY * 3, intMidY * 2)

            Case ShapeType.LeftTriangle
                intMidY = CInt(intWidth * 0.5)
                intMidX = CInt(intHeight * 0.5)
                With objPath
                    .AddLine(intMidY, 0, 0, intMidX)
                    .AddLine(0, intMidX, intMidY, intMidX * 2)
                    .CloseFigure()
                End With

            Case ShapeType.Octagon
                intMidY = CInt(intWidth * 0.15)
                intMidX = CInt(intHeight * 0.25)
                With objPath
                    .AddLine(intMidY, 0, intMidY * 3, 0)
                    .AddLine(intMidY * 3, 0, intMidY * 4, intMidX)
                    .AddLine(intMidY * 4, intMidX, intMidY * 4, intMidX * 3)
                    .AddLine(intMidY * 4, intMidX * 3, intMidY * 3, intHeight)
                    .AddLine(intMidY * 3, intHeight, intMidY, intHeight)
                    .AddLine(intMidY, intHeight, 0, intMidX * 3)
                    .AddLine(0, intMidX * 3, 0, intMidX)
                    .CloseFigure()
                End With

            Case ShapeType.Rectangle
                objPath.AddRectangle(rect)

            Case ShapeType.RightTriangle
                intMidY = CInt(intWidth * 0.5)
                intMidX = CInt(intHeight * 0.5)
                With objPath
                    .AddLine(0, 0, intMidY, intMidX)
                    .AddLine(intMidY, intMidX, 0, intMidX * 2)
                    .CloseFigure()

                End With

            Case ShapeType.RoundedRectangle
                ' The corner arcs use 20 percent of the smaller side in both dimensions, so
                ' they stay circular: a 200 by 100 shape gets 20 by 20 arcs. Because the arc
                ' size depends on the current size, this type is redrawn on resize rather than
                ' stretched.
                intMidY = CInt(intWidth * 0.2)
                intMidX = CInt(intHeight * 0.2)

                If intMidY < intMidX Then
                    intMidX = intMidY
                Else
                    intMidY = intMidX
                End If

                With objPath
                    .AddArc(0, 0, intMidY, intMidX, 180, 90)
                    .AddArc(intWidth - intMidY, 0, intMidY, intMidX, 270, 90)
                    .AddArc(intWidth - intMidY, intHeight - intMidX, intMidY, intMidX, 0, 90)
                    .AddArc(0, intHeight - intMidX, intMidY, intMidX, 90, 90)
                    .CloseFigure()
                End With

                'This should be redrawn when it is resized
                blnRedraw = True

            Case ShapeType.TopTriangle
                intMidY = CInt(intWidth * 0.4)
                intMidX = CInt(intHeight * 0.8)
                With objPath
                    .AddLine(intMidY, 0, intMidY * 2, intMidX)
                    .AddLine(intMidY * 2, intMidX, 0, intMidX)
                    .CloseFigure()
                End With

        End Select

        ' The GraphicsPath setter only swaps the reference, so the old path is emptied here
        ' first.
        If gpCurrentPath.PointCount > 0 Then gpCurrentPath.Reset()
        GraphicsPath = objPath
        ' Insert rebases the new path onto rectCurrent's location and takes the size from the
        ' new path.
        Insert()

    End Sub

#End Region

#Region " Private Event Handlers "

    ''' <summary>
    ''' Handles an annotation added event.
    ''' </summary>
    Private Sub mobjAnnotations_AnnotationAdded(ByVal objAnnotation As Object) Handles mobjAnnotations.AnnotationAdded
        ' Annotations added to the collection get this shape as their parent. Dock percentages
        ' are then recalculated before the redraw request.
        If TypeOf objAnnotation Is Annotation Then DirectCast(objAnnotation, Annotation)._Parent = Me

        'Reassign the  percentage distance and the selection rectangle.
        objDockPercentages.AssignDockPercentages()
        OnShapeInvalid()
    End Sub

    ''' <summary>
    ''' Handles a change to the selected state of an annotation.
    ''' </summary>
    Private Sub mobjAnnotations_AnnotationSelectedChanged(ByVal objAnnotation As Object) Handles mobjAnnotations.AnnotationSelectedChanged
        OnAnnotationSelectedChanged(objAnnotation)
        OnShapeInvalid()
    End Sub

    ''' <summary>
    ''' Handles a change to the text of an annotation.
    ''' </summary>
    Private Sub mobjAnnotations_AnnotationTextChanged(ByVal objAnnotation As Object) Handles mobjAnnotations.AnnotationTextChanged
        OnAnnotationTextChanged(objAnnotation)
        OnShapeInvalid()
    End Sub

    ''' <summary>
    ''' Handles invalidation to an annotation
    ''' </summary>
    Private Sub mobjAnnotations_AnnotationInvalid(ByVal objAnnotation As Object) Handles mobjAnnotations.AnnotationInvalid
        OnAnnotationInvalid(objAnnotation)
        OnShapeInvalid()
    End Sub

    ''' <summary>
    ''' Handles an image being added
    ''' </summary>
    Private Sub mobjImages_ImageAdded(ByVal objImage As Object) Handles mobjImages.ImageAdded
        objDockPercentages.AssignDockPercentages()
        OnShapeInvalid()
    End Sub

#End Region

End Class
