Option Strict On
Option Explicit On

Imports Aldeno.ERM
Imports Aldeno.ERM.FlowCharting
Imports System.ComponentModel
Imports System.Drawing

Namespace Diagrams.ERM

''' <summary>
''' Task flow shape whose outline is rebuilt by DrawShape from a header above the box, a caption row
''' and one row per field.
''' </summary>
Public Class RelationshipsShape
    Inherits Aldeno.ERM.FlowCharting.FlowShape

#Region "Private Members"
    Private Const CLASS_NAME As String = "Diagrams.RelationshipsShape"
    ''' <summary>
    ''' Base width of the caption and field rows and of the outline; DrawShape widens all of them
    ''' when the caption's estimated width exceeds it.
    ''' </summary>
    Private Const DEFAULT_SHAPE_WIDTH As Integer = 200 'the original width of the ERM shapes

    Private m_enmRelationshipShapeType As RELATIONSHIPS_SHAPE_TYPE
    Private m_szCaption As String
    ''' <summary>
    ''' Filled from the provider on the first FULL draw that has a Tag, then kept, so later draws or
    ''' a new Tag reuse this list.
    ''' </summary>
    Private m_objFields As Collection
    Private m_enmView As RELATIONSHIPS_SHAPE_VIEW
    ''' <summary>
    ''' While False, DrawShape does nothing, including the redraw the Tag setter asks for.
    ''' </summary>
    Private m_bDrawShapeEnabled As Boolean = True
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the type of the object
    ''' </summary>
    Public Property RelationshipShapeType() As RELATIONSHIPS_SHAPE_TYPE
        Get
            Return Me.m_enmRelationshipShapeType
        End Get
        Set(ByVal Value As RELATIONSHIPS_SHAPE_TYPE)
            Me.m_enmRelationshipShapeType = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the view of the object
    ''' </summary>
    Public Property RelationshipShapeView() As RELATIONSHIPS_SHAPE_VIEW
        Get
            Return Me.m_enmView
        End Get
        Set(ByVal Value As RELATIONSHIPS_SHAPE_VIEW)
            Me.m_enmView = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the caption of the object
    ''' </summary>
    Public Property Caption() As String
        Get
            Return Me.m_szCaption
        End Get
        Set(ByVal Value As String)
            Me.m_szCaption = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets an array of fields
    ''' </summary>
    <Browsable(False), DesignOnly(True)> _
    Private Property Fields() As Collection
        Get
            Return Me.m_objFields
        End Get
        Set(ByVal Value As Collection)
            Me.m_objFields = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Tag
    ''' </summary>
    Public Overloads Overrides Property Tag() As Object
        Get
            Return MyBase.Tag
        End Get
        Set(ByVal Value As Object)
            ' DeSerializeInt stores only the provider's type name here as a String. That must not
            ' redraw, because DrawShape casts Tag to IRelationshipsDiagramProvider.
            MyBase.Tag = Value

            'only redraw when an actual object instance was set, not a type name
            If Not IsNothing(MyBase.Tag) AndAlso MyBase.Tag.GetType.Name <> "String" Then
                ' Reset clears the path, annotations and images, so assigning Tag again does not
                ' stack a second set of rows.
                Me.DrawShape(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the ability for the shape object to draw itself
    ''' </summary>
    Private ReadOnly Property IsDrawShapeEnabled() As Boolean
        Get
            Return Me.m_bDrawShapeEnabled
        End Get
    End Property

    ''' <summary>
    ''' Gets the database name for the shape object
    ''' </summary>
    Public ReadOnly Property DatabaseName() As String
        Get
            Dim objDiagramProvider As IRelationshipsDiagramProvider

            Try

                objDiagramProvider = CType(tag, IRelationshipsDiagramProvider)
                ' A Tag of Nothing gives an empty name instead of an error.
                If Not IsNothing(objDiagramProvider) Then
                    Return objDiagramProvider.DatabaseName
                Else
                    Return ""
                End If

            Catch ex As Exception
                RaiseError(CLASS_NAME, "DatabaseName", "")

            Finally
                objDiagramProvider = Nothing
            End Try

        End Get
    End Property
#End Region
   
#Region "Public Enumerations"
    ''' <summary>
    ''' Serialize writes these values as integers and DeSerializeInt casts them back, so existing
    ''' numbers must not change. UNKNOWN matches no case in DrawShape, so it gets no caption prefix
    ''' and a default row colour.
    ''' </summary>
    Public Enum RELATIONSHIPS_SHAPE_TYPE
        UNKNOWN = -1
        USER_TABLE = 0
        USER_VIEW = 1
        USER_STOREDPROCEDURE = 2
        USER_FUNCTION = 3
        USER_TRIGGER = 4
        SYSTEM_TABLE = 5
        USER_DATATYPE = 6
        USER_RULE = 7
        USER_DEFAULT = 8
        ' Names the program (004) uses for the same shape types.
        TABLE = USER_TABLE
        VIEW = USER_VIEW
        TRIGGER = USER_TRIGGER
    End Enum

    ''' <summary>
    ''' Persisted as an integer like the shape type. SIMPLE draws only the header and caption; the
    ''' constructor defaults to FULL.
    ''' </summary>
    Public Enum RELATIONSHIPS_SHAPE_VIEW
        SIMPLE = 1
        FULL = 2
    End Enum
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Construct a new RelationhipsShape
    ''' </summary>
    Public Sub New(ByVal enmShapeType As RELATIONSHIPS_SHAPE_TYPE, ByVal szCaption As String, ByVal ProtoType As FlowShape)
        MyBase.New(FlowShape.FlowShapeType.Process, ProtoType)

        Try
            'Reset graphics path
            Me.GraphicsPath.Reset()

            Me.Caption = szCaption
            Me.RelationshipShapeType = enmShapeType
            Me.RelationshipShapeView = RELATIONSHIPS_SHAPE_VIEW.FULL
            Me.AllowScale = True

        Catch ex As Exception
            RaiseError(CLASS_NAME, "New", "")
        End Try
    End Sub

    ''' <summary>
    ''' Construct a new RelationhipsShape from the given XML
    ''' </summary>
    Public Sub New(ByVal XML As String)
        MyBase.New(XML)
        ' The base restores its own state first; this then reads the attributes Serialize added.
        DeSerializeInt(XML)
    End Sub

    ''' <summary>
    ''' Avoids the drawing of the shape event until the ResumeDrawShape method is called
    ''' </summary>
    Public Sub SuspendDrawShape()
        Me.m_bDrawShapeEnabled = False
    End Sub

    ''' <summary>
    ''' Resumes the drawing of the shape object
    ''' </summary>
    Public Sub ResumeDrawShape()
        Me.m_bDrawShapeEnabled = True
    End Sub

    ''' <summary>
    ''' Draws the shape based on its RelationshipShapeView property
    ''' </summary>
    Public Sub DrawShape(Optional ByVal bReset As Boolean = False)
        Dim nWidthInflated As Integer = 0, nWidthInflationWidth As Integer = 0, nHeight As Integer = 0
        Dim objAnnotation As Annotation
        Dim clrBackColor As Color
        Dim objDictionaryEntry As DictionaryEntry
        Dim objDiagramProvider As IRelationshipsDiagramProvider
        Dim rectAnnotation As Rectangle
        Dim rectAnnotationF As RectangleF
        Dim objIDictionaryEnumerator As IDictionaryEnumerator
        Dim szKey As String

        Try

            ' When suspended, even the reset is skipped, and the old annotations stay.
            If Me.IsDrawShapeEnabled = True Then
                ' Without a reset, the new rectangle and annotations are added to what is already
                ' there.
                If bReset = True Then
                    Me.GraphicsPath.Reset()
                    Me.Annotations.Clear()
                    Me.Images.Clear()
                End If

                ' Tag must be Nothing or a provider. Any other type makes this cast throw, and the
                ' draw ends in RaiseError.
                objDiagramProvider = CType(Me.Tag, IRelationshipsDiagramProvider)

                'The shape must have the AllowScale property set to true to prevent
                'shrinking of the object below the minimum size of the text contained
                'herein. If this property is set to false and the GraphicsPath
                'and Tagged entities are set directly (base-class style), the shape will
                'simply shrink to its lower size limit. To compensate, you must either:
                'Set Me.AllowScale = True in the constructor (generally this works)
                'alternatively, you can directly manipulate the MinimumSize shape property
                'priot to setting the TagContent of the shape (I've never truelly tested
                'this alternative
                Me.Clip = False
                Me.BackColor = Color.Navy

                If Not IsNothing(objDiagramProvider) Then
                    'add shape header (server / database )
                    objAnnotation = Me.Annotations.Add("ServerDatabase", New Font("Tahoma", 7, FontStyle.Bold))
                    With objAnnotation
                        .Text = String.Concat(objDiagramProvider.ServerName, ".", objDiagramProvider.DatabaseName)
                        .ForeColor = Color.Firebrick
                        ' Negative Y puts the header above the outline. X 18 leaves room for the
                        ' database icon the renderer draws at X+1, Y-20.
                        .TextRectangle = New RectangleF(18, -26, 170, 30)
                        .StringFormat.Alignment = StringAlignment.Near
                        .StringFormat.LineAlignment = StringAlignment.Center
                        .AllowEdit = False
                        .ShowBackcolor = False
                        .ShowBorder = False
                        .BackColor = Me.BackColor
                        .AutoScale = Annotation.AutoScaleEnum.Both
                    End With
                End If
                objAnnotation = Nothing

                'add shape Caption
                objAnnotation = Me.Annotations.Add("Caption", New Font("Tahoma", 7, FontStyle.Bold))
                With objAnnotation
                    ' The leading spaces of the prefixes below keep the text clear of the type
                    ' icon the renderer draws at X+5, Y+5.
                    .Text = Me.Caption
                    .ForeColor = Color.White
                    .TextRectangle = New RectangleF(0, 0, Me.DEFAULT_SHAPE_WIDTH, 30)
                    .StringFormat.Alignment = StringAlignment.Near
                    .StringFormat.LineAlignment = StringAlignment.Center
                    .AllowEdit = False
                    .ShowBackcolor = False
                    .ShowBorder = False
                    .AutoScale = Annotation.AutoScaleEnum.Width
                    ' nHeight is the bottom of the last row added; each field row starts there.
                    nHeight = CInt(.Location.Y + .TextRectangle.Height)
                End With

                Select Case Me.RelationshipShapeType
                    Case RELATIONSHIPS_SHAPE_TYPE.USER_TABLE
                        clrBackColor = Color.Yellow
                        objAnnotation.Text = "      «table» " & objAnnotation.Text
                    Case RELATIONSHIPS_SHAPE_TYPE.USER_VIEW
                        clrBackColor = Color.YellowGreen
                        objAnnotation.Text = "      «view» " & objAnnotation.Text
                    Case RELATIONSHIPS_SHAPE_TYPE.USER_STOREDPROCEDURE
                        clrBackColor = Color.GreenYellow
                        objAnnotation.Text = "      «sp» " & objAnnotation.Text
                    Case RELATIONSHIPS_SHAPE_TYPE.USER_FUNCTION
                        clrBackColor = Color.CornflowerBlue
                        objAnnotation.Text = "      «function» " & objAnnotation.Text
                    Case RELATIONSHIPS_SHAPE_TYPE.USER_TRIGGER
                        clrBackColor = Color.GreenYellow
                        objAnnotation.Text = "      «trigger» " & objAnnotation.Text
                    Case RELATIONSHIPS_SHAPE_TYPE.SYSTEM_TABLE
                        clrBackColor = Color.GreenYellow
                        objAnnotation.Text = "      «systable» " & objAnnotation.Text
                    Case RELATIONSHIPS_SHAPE_TYPE.USER_DATATYPE
                        clrBackColor = Color.GreenYellow
                        objAnnotation.Text = "      «UDDT» " & objAnnotation.Text
                    Case RELATIONSHIPS_SHAPE_TYPE.USER_RULE
                        clrBackColor = Color.GreenYellow
                        objAnnotation.Text = "      «rule» " & objAnnotation.Text
                    Case RELATIONSHIPS_SHAPE_TYPE.USER_DEFAULT
                        clrBackColor = Color.GreenYellow
                        objAnnotation.Text = "      «default» " & objAnnotation.Text
                End Select

                ' Rough 6.7 px per character, from the caption only; field names are not measured.
                ' "      «table» Orders" is 20 chars, giving 134, which fits in 200. A 40 char
                ' caption gives 268, so everything widens by 68.
                nWidthInflationWidth = CInt(objAnnotation.Text.Length * 6.7F)

                Select Case Me.RelationshipShapeView
                    Case RELATIONSHIPS_SHAPE_VIEW.FULL

                        If Not IsNothing(Me.Tag) Then

                            'add shape Fields
                            If IsNothing(Me.Fields) Then
                                ' Fetched once; if the provider's fields change later, they are
                                ' not fetched again.
                                Me.Fields = objDiagramProvider.GetFields()
                            End If

                            objAnnotation = Nothing

                            ' Each item must be a String; it is both the annotation key and the
                            ' row text, and rows stack in collection order.
                            For Each szKey In Me.Fields

                                'add field to annotation collection
                                objAnnotation = Me.Annotations.Add(szKey, New Font("Tahoma", 7))
                                With objAnnotation
                                    .Text = String.Concat(" ", szKey)
                                    .ForeColor = Color.Black
                                    .TextRectangle = New RectangleF(0, nHeight, Me.DEFAULT_SHAPE_WIDTH, 20)
                                    .StringFormat.Alignment = StringAlignment.Near
                                    .StringFormat.LineAlignment = StringAlignment.Center
                                    .AllowEdit = False
                                    .BackColor = clrBackColor
                                    .ShowBackcolor = True
                                    .ShowBorder = True
                                    .AutoScale = Annotation.AutoScaleEnum.Width
                                    nHeight = CInt(.Location.Y + .TextRectangle.Height)
                                End With
                                objAnnotation = Nothing
                            Next

                        End If

                End Select

                ' Caps the height at the content height; the previous maximum width is kept.
                Me.MaximumSize = New Size(Me.MaximumSize.Width, nHeight)

                'resize the width of the annotations accordingly
                If nWidthInflationWidth > 200 Then
                    'resize width
                    nWidthInflated = nWidthInflationWidth - Me.DEFAULT_SHAPE_WIDTH
                    ' Widens every annotation by the same excess, the header included, so its 170
                    ' becomes 170 plus the excess.
                    objIDictionaryEnumerator = Me.Annotations.GetEnumerator()
                    While objIDictionaryEnumerator.MoveNext
                        objDictionaryEntry = CType(objIDictionaryEnumerator.Current, DictionaryEntry)
                        objAnnotation = CType(objDictionaryEntry.Value, Annotation)
                        rectAnnotationF = objAnnotation.TextRectangle
                        objAnnotation.TextRectangle = New RectangleF(rectAnnotationF.X, rectAnnotationF.Y, rectAnnotationF.Width + nWidthInflated, rectAnnotationF.Height)
                        objAnnotation = Nothing
                    End While
                End If

                ' Width is 200, or the estimated caption width when larger; height is the caption
                ' plus all field rows.
                rectAnnotation = New Rectangle(0, 0, Me.DEFAULT_SHAPE_WIDTH + nWidthInflated, nHeight)
                Me.GraphicsPath.AddRectangle(rectAnnotation)
                ' The rectangle is built at 0,0; Insert moves it onto the shape's location, as FlowShape does.
                Me.Insert()
                Me.BorderColor = Color.Black
            End If

        Catch ex As Exception
            RaiseError(CLASS_NAME, "DrawShape", "")

        Finally
            objDiagramProvider = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Caption, Type, View and Tag must all be present. A missing one throws at its Value and ends
    ''' in RaiseError, keeping the values read before it.
    ''' </summary>
    Private Sub DeSerializeInt(ByVal XML As String)
        Dim objDataModel As Xml.XmlDocument
        Dim objNode As Xml.XmlNode

        objDataModel = New Xml.XmlDocument
        ' With no resolver, LoadXml resolves no external DTDs or entities.
        objDataModel.XmlResolver = Nothing

        Try
            objDataModel.LoadXml(XML)
            ' Takes the first RelationshipsShape element anywhere in the document.
            objNode = objDataModel.SelectSingleNode("//RelationshipsShape")

            If Not objNode Is Nothing Then
                Me.Caption = objNode.Attributes.GetNamedItem("Caption").Value
                ' CType does not check the integer against the enum, so unlisted values load as
                ' they are.
                Me.RelationshipShapeType = CType(CInt(objNode.Attributes.GetNamedItem("Type").Value), RELATIONSHIPS_SHAPE_TYPE)
                Me.RelationshipShapeView = CType(CInt(objNode.Attributes.GetNamedItem("View").Value), RELATIONSHIPS_SHAPE_VIEW)

                ' Only the type name is restored; a real provider must be assigned before fields
                ' or a header can be drawn.
                Me.Tag = objNode.Attributes.GetNamedItem("Tag").Value
            End If

        Catch ex As Exception
            RaiseError(CLASS_NAME, "DeSerializeInt", "")

        End Try
    End Sub

    ''' <summary>
    ''' Serializes the current shape to XML, can also be used as a copy routine
    ''' if the key is the same as the current shape
    ''' </summary>
    Public Overloads Overrides Function Serialize(ByVal Key As Object) As String
        Dim objXML As Xml.XmlDocument
        Dim objElement As Xml.XmlElement
        Dim objDiagramProvider As IRelationshipsDiagramProvider

        objXML = New Xml.XmlDocument

        Try
            'Create a RelationshipsShape Element
            objElement = objXML.CreateElement("RelationshipsShape")
            objElement.SetAttribute("Type", CStr(Me.RelationshipShapeType))
            objElement.SetAttribute("View", CStr(Me.RelationshipShapeView))
            objElement.SetAttribute("Caption", Me.Caption)

            objDiagramProvider = CType(Me.Tag, IRelationshipsDiagramProvider)

            If Not IsNothing(objDiagramProvider) Then
                ' Full type name, written only when Tag is a provider.
                objElement.SetAttribute("Tag", Me.Tag.GetType.ToString)
                ' Must come before the base XML is appended, since setting InnerXml replaces any
                ' existing content.
                objElement.InnerXml = objDiagramProvider.SerializeToXML
            End If

            'Append the base class XML data to the new Element
            objElement.InnerXml = objElement.InnerXml & MyBase.Serialize(Key)
            ' The element is never added to objXML; only its text is returned.
            Return (objElement.OuterXml)

        Catch ex As Exception
            RaiseError(CLASS_NAME, "Serialize", "")
        End Try

    End Function
#End Region

End Class

End Namespace
