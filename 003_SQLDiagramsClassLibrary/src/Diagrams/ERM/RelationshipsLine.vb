' A diagram connector that turns a relationship's type, stereotype flags, direction and label into
' pen width, dash style, caption text and arrow caps. Every property setter except Multiplicity
' calls ApplyLineStyle, which restyles the line from all current fields. Serialize wraps the base
' class XML in a RelationshipsLine element that carries four numeric attributes. The XML
' constructor first lets the base class rebuild itself, then DeSerializeInt reads those attributes
' back through the same setters, so the line is restyled as it loads.
Imports SQLDiagrams_Class_Library.Diagrams.ERM.RelationshipsLine.STEREOTYPE_TYPE
Imports SQLDiagrams_Class_Library.Diagrams.ERM.RelationshipsLine.DIRECTION_TYPE
Imports SQLDiagrams_Class_Library.Diagrams.ERM.RelationshipsLine.RELATIONSHIP_TYPE
Imports SQLDiagrams_Class_Library.Diagrams.ERM.RelationshipsLine.MULTIPLICITY_TYPE

Namespace Diagrams.ERM

    Public Class RelationshipsLine
        Inherits Aldeno.ERM.FlowCharting.FlowLine

        ' //=========================helper properties and associated fields=========================
        Private Const CLASS_NAME As String = "Diagrams.RelationshipsLine"

        ''' <summary>
        ''' The relationship type picks the pen width, the dash style and the caption that
        ''' ApplyLineStyle writes.
        ''' </summary>
        Public Enum RELATIONSHIP_TYPE
            CONSTRAINT = 1
            DEPENDS = 2
            EXECUTES = 3
            FIRES = 4
        End Enum

        ''' <summary>
        ''' Values are powers of two so the FIRES_* members can be combined with Or; for example
        ''' FIRES_AFTER Or FIRES_ON_DELETE is 9. The CONSTRAINT_* members are matched by equality in
        ''' ApplyLineStyle, so a constraint stereotype combined with other bits gets no caption.
        ''' </summary>
        Public Enum STEREOTYPE_TYPE
            NONE = 0

            FIRES_ON_DELETE = 1
            FIRES_ON_UPDATE = 2
            FIRES_ON_INSERT = 4
            FIRES_AFTER = 8
            FIRES_INSTEAD_OF = 16

            CONSTRAINT_PK = 32
            CONSTRAINT_FK = 64

            READS_FROM = 128
            WRITES_TO = 256

            CONSTRAINT_UNENFORCED_FK = 512
        End Enum

        ''' <summary>
        ''' Numbering starts at 1, so a field still at its default of 0 matches no case in
        ''' ApplyLineStyle and the caps are left unchanged.
        ''' </summary>
        Public Enum DIRECTION_TYPE
            NONE = 1

            UNIDIRECTIONAL_A_TO_B = 2
            UNIDIRECTIONAL_B_TO_A = 3

            BIDIRECTIONAL = 4
        End Enum

        ''' <summary>
        ''' Multiplicity is stored and serialized only; nothing here uses it for drawing.
        ''' </summary>
        Public Enum MULTIPLICITY_TYPE
            ONE_TO_ONE = 1
            ONE_TO_MANY = 2
            MANY_TO_MANY = 3
        End Enum

        Private m_enmRelationshipType As RELATIONSHIP_TYPE
        Private m_enmStereotypeType As STEREOTYPE_TYPE
        Private m_enmDirection As DIRECTION_TYPE
        ''' <summary>
        ''' These hold the cap objects assigned to CustomStartCap and CustomEndCap; every restyle
        ''' that needs a cap creates a new instance.
        ''' </summary>
        Private m_objStartCap As System.Drawing.Drawing2D.AdjustableArrowCap
        Private m_objEndCap As System.Drawing.Drawing2D.AdjustableArrowCap
        Private m_szLabel As String
        Private m_enmMultiplicity As MULTIPLICITY_TYPE

        Public Property RelationshipType() As RELATIONSHIP_TYPE
            Get
                Return m_enmRelationshipType
            End Get

            Set(ByVal Value As RELATIONSHIP_TYPE)
                m_enmRelationshipType = Value
                ' Restyles at once using every field's current value, not just the one that
                ' changed.
                ApplyLineStyle()
            End Set
        End Property

        Public Property StereotypeType() As STEREOTYPE_TYPE
            Get
                Return m_enmStereotypeType
            End Get

            Set(ByVal Value As STEREOTYPE_TYPE)
                m_enmStereotypeType = Value
                ApplyLineStyle()
            End Set
        End Property

        Public Property Direction() As DIRECTION_TYPE
            Get
                Return m_enmDirection
            End Get

            Set(ByVal Value As DIRECTION_TYPE)
                m_enmDirection = Value
                ApplyLineStyle()
            End Set
        End Property

        Public Property Label() As String
            Get
                Return m_szLabel
            End Get

            Set(ByVal Value As String)
                m_szLabel = Value
                ApplyLineStyle()
            End Set
        End Property

        Public Property Multiplicity() As MULTIPLICITY_TYPE
            Get
                Return m_enmMultiplicity
            End Get

            Set(ByVal Value As MULTIPLICITY_TYPE)
                ' This is the only setter that does not restyle, because the line's appearance
                ' does not depend on multiplicity.
                m_enmMultiplicity = Value
            End Set
        End Property

        '//=========================constructor=========================
        Public Sub New(ByVal enmType As RELATIONSHIP_TYPE, ByVal enmStereotype As STEREOTYPE_TYPE, _
                            ByVal enmDirection As DIRECTION_TYPE, ByVal enmMultiplicity As MULTIPLICITY_TYPE, _
                            ByVal StartShape As RelationshipsShape, ByVal EndShape As RelationshipsShape, _
                            Optional ByVal szLabel As String = "")
            '********************************************************************
            'Purpose:   constructor
            'Inputs:    enmType, enmStereotype, enmDirection, enmMultiplicity, StartShape, EndShape, szLabel
            'Returns:   nothing
            '********************************************************************

            MyBase.New(StartShape, EndShape, CType(0, Aldeno.ERM.Line.LineStyleEnum))

            ' Each setter restyles using only the fields set so far, with the rest still 0. Only
            ' the call made by the Direction setter reflects the complete state, and Multiplicity,
            ' set last, does not restyle.
            Try
                Me.Label = szLabel
                Me.RelationshipType = enmType
                Me.StereotypeType = enmStereotype
                Me.Direction = enmDirection
                Me.Multiplicity = enmMultiplicity
                Me.AutoDocks = True
                Me.Sharing = False

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
            End Try
        End Sub

        '//=========================overly large constructor because of override requirement=========================
        Public Sub New(ByVal XML As String, ByVal Shapes As Aldeno.ERM.Shapes)
            '********************************************************************
            'Purpose:   constructor, overload of base class constructor
            'Inputs:    XML, Shapes
            '           XML - serialized version of RelationshipsLine 
            '           Shapes - shape collection instance from Diagrams class
            'Returns:   nothing
            '********************************************************************

            MyBase.New(XML, Shapes)
            ' The base constructor has already consumed the same XML, so this step only restores
            ' the four fields this class adds.
            DeSerializeInt(XML)
        End Sub

        Private Sub DeSerializeInt(ByVal XML As String)
            '********************************************************************
            'Purpose:   initialize class from the serialized version
            'Inputs:    XML
            '           XML - serialized input
            'Returns:   nothing
            '********************************************************************

            Dim xmlData As System.Xml.XmlDocument = New System.Xml.XmlDocument
            Dim xmlNode As System.Xml.XmlNode

            Try
                ' With no resolver, LoadXml fetches no external DTDs or entities.
                xmlData.XmlResolver = Nothing
                xmlData.LoadXml(XML)
                ' The "//" path matches the first RelationshipsLine element at any depth, which is
                ' the root element that Serialize writes.
                xmlNode = xmlData.SelectSingleNode("//RelationshipsLine")

                ' If the element is absent, all four fields keep their defaults and no restyle
                ' happens here.
                If Not xmlNode Is Nothing Then
                    ' Each attribute is parsed with CInt. A missing attribute makes
                    ' Attributes(...) return Nothing, so reading .Value throws and the Catch
                    ' reports it. Label is not among the attributes, so the caption rebuilt here
                    ' has no label line.
                    RelationshipType = CInt(xmlNode.Attributes("Type").Value)
                    StereotypeType = CInt(xmlNode.Attributes("Stereotype").Value)
                    Direction = CInt(xmlNode.Attributes("Direction").Value)
                    Multiplicity = CInt(xmlNode.Attributes("Multiplicity").Value)
                End If

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "DeSerializeInt", "")
            End Try
        End Sub

        Public Overloads Overrides Function Serialize(ByVal Key As Object) As String
            '********************************************************************
            'Purpose:   custom serializer
            'Inputs:    Key
            '           Key - passed on to the base class serializer
            'Returns:   serialized version of RelationshipsLine
            '********************************************************************

            Dim xmlData As New System.Xml.XmlDocument
            Dim xmlRoot As System.Xml.XmlElement

            Try
                xmlRoot = xmlData.CreateElement("RelationshipsLine")
                ' Converting the enum with CType gives its numeric text, for example "3" for
                ' EXECUTES, which DeSerializeInt can read back with CInt.
                xmlRoot.SetAttribute("Type", CType(RelationshipType, String))
                xmlRoot.SetAttribute("Stereotype", CType(StereotypeType, String))
                xmlRoot.SetAttribute("Direction", CType(Direction, String))
                xmlRoot.SetAttribute("Multiplicity", CType(Multiplicity, String))

                ' The base class output becomes this element's content, so it must parse as an XML
                ' fragment.
                xmlRoot.InnerXml = MyBase.Serialize(Key)

                ' The return value is assigned only after every step before it has succeeded.
                Serialize = xmlRoot.OuterXml

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "Serialize", "")
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds all visual settings from the current fields, so it can be called any number of
        ''' times and in any order.
        ''' </summary>
        Private Sub ApplyLineStyle()
            '********************************************************************
            'Purpose:   implements changes in line type
            'Inputs:    none
            'Returns:   nothing
            'Note:      moving text to 'preceeding shape' doesn't work
            '           app crashes - doesn't matter if set before or after the 
            '           preceeding_shape set is committed
            '           this happens even without the multiplicity being checked
            '********************************************************************

            Dim szStereotype As String
            Dim szFiresString As String

            Try
                'inherent to the type itself
                Me.Width = 2

                Select Case RelationshipType
                    Case RELATIONSHIP_TYPE.CONSTRAINT
                        Me.Width = 3
                        Select Case StereotypeType
                            ' Only the unenforced FK sets a colour; every other case keeps
                            ' whatever BorderColor the line already has.
                            Case STEREOTYPE_TYPE.CONSTRAINT_UNENFORCED_FK
                                Me.BorderStyle = Drawing2D.DashStyle.Dash
                                Me.BorderColor = Color.DarkGray
                            Case Else
                                Me.BorderStyle = Drawing2D.DashStyle.Solid
                        End Select

                    Case RELATIONSHIP_TYPE.DEPENDS
                        Me.BorderStyle = Drawing2D.DashStyle.Dot

                    Case RELATIONSHIP_TYPE.EXECUTES
                        Me.BorderStyle = Drawing2D.DashStyle.Dot

                    Case RELATIONSHIP_TYPE.FIRES
                        Me.BorderStyle = Drawing2D.DashStyle.Dot
                End Select

                ' A CONSTRAINT whose stereotype is not FK, unenforced FK or PK leaves szStereotype
                ' as Nothing, giving an empty first caption line.
                Select Case RelationshipType
                    Case RELATIONSHIP_TYPE.CONSTRAINT
                        Select Case StereotypeType
                            Case STEREOTYPE_TYPE.CONSTRAINT_FK
                                szStereotype = "«FK Constraint»"
                            Case STEREOTYPE_TYPE.CONSTRAINT_UNENFORCED_FK
                                szStereotype = "«FK Unenforced Constraint»"
                            Case STEREOTYPE_TYPE.CONSTRAINT_PK
                                szStereotype = "«PK Constraint»"
                        End Select

                    Case RELATIONSHIP_TYPE.EXECUTES
                        szStereotype = "«Executes»"

                    Case RELATIONSHIP_TYPE.DEPENDS
                        szStereotype = "«Depends On»"

                    Case RELATIONSHIP_TYPE.FIRES
                        szStereotype = "«Fires»"

                        ' The And yields the bit's value, and any non-zero result counts as True.
                        ' Words are always appended in the order AFTER, INSTEAD OF, DELETE,
                        ' INSERT, UPDATE, whatever bits are set. For example, stereotype 9 gives
                        ' "AFTER DELETE " with a trailing space.
                        If (StereotypeType And STEREOTYPE_TYPE.FIRES_AFTER) Then _
                            szFiresString = szFiresString & "AFTER "

                        If (StereotypeType And STEREOTYPE_TYPE.FIRES_INSTEAD_OF) Then _
                            szFiresString = szFiresString & "INSTEAD OF "

                        If (StereotypeType And STEREOTYPE_TYPE.FIRES_ON_DELETE) Then _
                            szFiresString = szFiresString & "DELETE "

                        If (StereotypeType And STEREOTYPE_TYPE.FIRES_ON_INSERT) Then _
                            szFiresString = szFiresString & "INSERT "

                        If (StereotypeType And STEREOTYPE_TYPE.FIRES_ON_UPDATE) Then _
                            szFiresString = szFiresString & "UPDATE "
                End Select

                'label text; #15 splits the text - nasty
                Me.Text = szStereotype
                If szFiresString <> "" Then
                    Me.Text = Me.Text & Chr(13) & Chr(10) & szFiresString
                End If
                If Label <> "" Then
                    Me.Text = Me.Text & Chr(13) & Chr(10) & Label
                End If


                Dim objLabel As Aldeno.ERM.Annotation

                'doesn't work when set before or after the setting of preceeding shape (the program crashes)
                objLabel = CType(Me.Pivots(1), Aldeno.ERM.Pivot).Annotation
                objLabel.BackColor = Color.LightYellow
                objLabel.ShowBackcolor = True
                ' The offset is relative to the current position, so each ApplyLineStyle call
                ' moves the annotation another 5 units left. The four restyling setters in the
                ' first constructor move it 20 units in total.
                objLabel.Location = New System.Drawing.PointF(objLabel.Location.X - 5, objLabel.Location.Y)
                objLabel.Font = New System.Drawing.Font("Tahoma", 7)
                objLabel.AllowEdit = True
                objLabel = Nothing

                Select Case Direction
                    Case DIRECTION_TYPE.UNIDIRECTIONAL_A_TO_B
                        ' The arrow size is 7 minus the pen width: 5 by 5 for width 2, and 4 by 4
                        ' for a CONSTRAINT line of width 3. True makes the arrowhead filled.
                        m_objEndCap = New System.Drawing.Drawing2D.AdjustableArrowCap(7 - Me.Width, 7 - Me.Width, True)
                        Me.StartCap = Drawing2D.LineCap.NoAnchor
                        Me.EndCap = Drawing2D.LineCap.Custom
                        Me.CustomEndCap = m_objEndCap

                    ' B to A means the arrowhead is drawn at the start of the line, at StartShape.
                    Case DIRECTION_TYPE.UNIDIRECTIONAL_B_TO_A
                        m_objStartCap = New System.Drawing.Drawing2D.AdjustableArrowCap(7 - Me.Width, 7 - Me.Width, True)
                        Me.StartCap = Drawing2D.LineCap.Custom
                        Me.CustomStartCap = m_objStartCap
                        Me.EndCap = Drawing2D.LineCap.NoAnchor

                    ' Both ends become plain. A direction of 0 matches none of these cases and
                    ' leaves the previous caps in place.
                    Case DIRECTION_TYPE.NONE
                        Me.StartCap = Drawing2D.LineCap.NoAnchor
                        Me.EndCap = Drawing2D.LineCap.NoAnchor

                    Case DIRECTION_TYPE.BIDIRECTIONAL
                        m_objStartCap = New System.Drawing.Drawing2D.AdjustableArrowCap(7 - Me.Width, 7 - Me.Width, True)
                        m_objEndCap = New System.Drawing.Drawing2D.AdjustableArrowCap(7 - Me.Width, 7 - Me.Width, True)
                        Me.StartCap = Drawing2D.LineCap.Custom
                        Me.CustomStartCap = m_objStartCap
                        Me.EndCap = Drawing2D.LineCap.Custom
                        Me.CustomEndCap = m_objEndCap

                End Select

            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "RefreshStyle", "")
            End Try
        End Sub

    End Class

End Namespace
