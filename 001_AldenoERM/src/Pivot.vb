' A line's connection point that can sit freely, dock to a side, the centre or an annotation of a
' shape, or anchor to a shape at a fixed offset. Docked and anchored pivots get their position
' from CalculateDockLocation, through Update and a few setters. Free pivots take theirs through
' Location, which also refreshes the anchor offset. When Sharing is on, the Shape, Dock and
' Sharing setters keep the shape's objDockPercentages list in step and call OnDockShare. The pivot
' round-trips through an XML element, which also backs Clone and ISerializable, and it forwards
' its annotation's events while raising PivotInvalid.
Imports System.Xml
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization


Public Class Pivot
    Implements ISerializable, ICloneable

#Region " Enumerations "
    ''' <summary>
    ''' X, Y and Both pin those coordinates to a stored offset from the shape's origin in
    ''' CalculateDockLocation; LineCentre and PivotCentre are not checked anywhere in this class.
    ''' </summary>
    Public Enum AnchorEnum
        None
        X
        Y
        Both
        LineCentre
        PivotCentre
    End Enum

    ''' <summary>
    ''' Top, Bottom, Left, Right and Centre place the pivot by DockPercentage on the shape's
    ''' rectangle, and Annotation places it beside the dock annotation's text; None leaves the pivot
    ''' free, so Location can be set.
    ''' </summary>
    Public Enum DockEnum
        None
        Top
        Bottom
        Left
        Right
        Centre
        LineCentre
        Annotation
    End Enum
#End Region

#Region " Events "
    Public Event DockChanged(ByVal sender As Object)
    Public Event AnchorChanged(ByVal sender As Object)
    Public Event AnnotationInvalid(ByVal sender As Object)
    Public Event AnnotationTextChanged(ByVal sender As Object)
    Public Event AnnotationSelectedChanged(ByVal sender As Object)
    Public Event PivotInvalid(ByVal sender As Object)
    Public Event LocationChanged(ByVal sender As Object)
#End Region

#Region " Member Variables "
    Private mptfLocation As New Point
    ''' <summary>
    ''' Declared WithEvents so its events reach the handlers at the end of the class; assigning a
    ''' new annotation moves those handlers to it.
    ''' </summary>
    Private WithEvents mobjAnnotation As New Annotation
    Private WithEvents mobjDockAnnotation As Annotation
    ''' <summary>
    ''' Holds the owning line; the Owner setter accepts only a Line.
    ''' </summary>
    Private mobjState As Object
    Friend mobjRow As Object
    ''' <summary>
    ''' Related pivot: its location picks the side for Annotation docking, and NotifyShape reassigns
    ''' percentages on its shape.
    ''' </summary>
    Friend mobjPivot As Pivot

    Friend mblnShapeRemove As Boolean
    Friend mblnAutoDocks As Boolean
    ''' <summary>
    ''' Set by the owning line on its first and last pivots only: an end pivot may dock to a side
    ''' of a shape, any other pivot only changes its anchor.
    ''' </summary>
    Friend ChangeAnchor As Boolean

    Private mobjShape As Shape
    Private mintDock As DockEnum
    Private mintAnchor As AnchorEnum
    ''' <summary>
    ''' Offset of an anchored pivot from the shape's origin; a location of (120,80) on a shape at
    ''' (100,50) stores (20,30).
    ''' </summary>
    Private mptfAnchor As Point
    Private mblnAllowMove As Boolean = True
    ''' <summary>
    ''' Percent along the docked side; 0, the default, counts as 50 in CalculateDockLocation.
    ''' </summary>
    Private msngDockPercentage As Single
    Private mblnSharing As Boolean
    Private mstrTooltip As String

#End Region

#Region " External Interface"
    <Description("Create a new pivot with default settings.")> Public Sub New()
    End Sub

    <Description("Create a new pivot at a specific location.")> Public Sub New(ByVal Location As Point)
        mptfLocation = Location
    End Sub

    ''' <summary>
    ''' Only assigns the shape and leaves Dock at None, so the pivot is not placed on the shape
    ''' until Dock is set and Update runs.
    ''' </summary>
    <Description("Create a new pivot Docked to a shape.")> Public Sub New(ByRef Shape As Shape)
        Me.Shape = Shape
    End Sub

    <Description("Create a new pivot Docked to a shape.")> Public Sub New(ByRef Shape As Shape, ByVal Dock As DockEnum)
        ' The dock field is written before Shape, so the Dock setter's share bookkeeping and
        ' DockChanged event are skipped.
        mintDock = Dock
        Me.Shape = Shape
    End Sub

    <Description("Create a new pivot from an XML string.")> Public Sub New(ByVal Xml As String, ByVal Shapes As Shapes)
        Deserialize(Xml, Shapes)
    End Sub

    ''' <summary>
    ''' Shape keys are looked up in a newly created Shapes collection rather than the diagram's own.
    ''' </summary>
    <Description("Create a new pivot by deserialising it directly.")> Public Sub New(ByVal si As SerializationInfo, ByVal sc As StreamingContext)
        Deserialize(si.GetString("Data"), New Shapes)
    End Sub

    <Description("Returns the parent line object for this pivot, if any.")> Public Overloads Property Owner() As Object
        Get
            Return mobjState
        End Get
        Set(ByVal Value As Object)
            ' TypeOf is False for Nothing, so clearing the owner also throws.
            If Not TypeOf Value Is Line Then Throw New Exception("Owner has to be of type line.")
            mobjState = CType(Value, Line)
        End Set
    End Property

    <Description("Set or retrieves the location of the pivot.")> Public Overridable Property Location() As Point
        Get
            Return mptfLocation
        End Get
        Set(ByVal Value As Point)
            ' A docked pivot ignores new locations because its place comes from the shape; an
            ' unchanged value raises no event.
            If Value.Equals(mptfLocation) = False And mintDock = DockEnum.None Then
                mptfLocation = Value
                ' Refreshing the offset keeps an anchored pivot where it was put on the next
                ' Update; the related pivot's shape then redistributes its shared docks.
                CalculateRelativeLocation()
                NotifyShape()
                OnLocationChanged()
            End If
        End Set
    End Property

    <Description("Sets or gets the shape to which this Pivot is Docked.")> Public Property Shape() As Shape
        Get
            Return mobjShape
        End Get
        Set(ByVal Value As Shape)
            If Value Is mobjShape = False Then
                ' With sharing on, the pivot leaves the old shape's share list and joins the new
                ' one, each followed by AssignDockPercentages and OnDockShare so both shapes
                ' spread their shared pivots again.
                If mblnSharing = True Then
                    If Not mobjShape Is Nothing Then
                        mobjShape.objDockPercentages.RemovePivot(Me)
                        mobjShape.objDockPercentages.AssignDockPercentages()
                        mobjShape.OnDockShare()
                    End If

                    If mblnSharing = True Then
                        If Not Value Is Nothing Then
                            Value.objDockPercentages.AddPivot(Me)
                            Value.objDockPercentages.AssignDockPercentages()
                            Value.OnDockShare()
                        End If
                    End If
                End If

                mobjShape = Value
            End If

            If Value Is Nothing Then
                mobjRow = Nothing
            Else
                mobjRow = Value.Key
            End If


            ' For an anchored pivot the offset is taken from the current location against the new
            ' shape, so the pivot stays put until the shape moves.
            If mintAnchor <> AnchorEnum.None Then CalculateRelativeLocation()
        End Set
    End Property

    <Description("Gets or sets the mode in which this pivot docks to a shape.")> Public Overridable Property Dock() As DockEnum
        Get
            Return mintDock
        End Get
        Set(ByVal Value As DockEnum)
            If mintDock <> Value Then
                ' The pivot is taken off the share list before the mode changes and put back after
                ' it, with percentages reassigned only once the new mode is in place.
                If mblnSharing = True Then
                    If Not mobjShape Is Nothing Then mobjShape.objDockPercentages.RemovePivot(Me)
                End If

                mintDock = Value

                If mblnSharing = True Then
                    If Not mobjShape Is Nothing Then
                        mobjShape.objDockPercentages.AddPivot(Me)
                        mobjShape.objDockPercentages.AssignDockPercentages()
                        mobjShape.OnDockShare()
                    End If
                End If

                ' With no shape, a later Location set is accepted and Update leaves the pivot
                ' where it is.
                If mintDock = DockEnum.None Then
                    mobjShape = Nothing
                    mobjDockAnnotation = Nothing
                End If

                OnDockChanged()
            End If
        End Set
    End Property

    <Description("A boolean value to determine whether this pivot automatically Docks to the nearest side of each shape it is connected to.")> _
    Public Overridable Property AutoDocks() As Boolean
        Get
            Return mblnAutoDocks
        End Get
        Set(ByVal Value As Boolean)
            If mblnAutoDocks <> Value Then
                mblnAutoDocks = Value
                OnPivotInvalid()
            End If
        End Set
    End Property

    <Description("Determines whether this pivot shares docking operations with other pivots.")> _
        Public Overridable Property Sharing() As Boolean
        Get
            Return mblnSharing
        End Get
        Set(ByVal Value As Boolean)
            If Value <> mblnSharing Then
                ' The shape's list is updated before the flag flips; without a shape only the flag
                ' changes, and the Shape setter joins the list later.
                If Not mobjShape Is Nothing Then
                    If Value = True Then
                        mobjShape.objDockPercentages.AddPivot(Me)
                    Else
                        mobjShape.objDockPercentages.RemovePivot(Me)
                    End If
                    mobjShape.objDockPercentages.AssignDockPercentages()
                    mobjShape.OnDockShare()
                End If

                mblnSharing = Value
            End If
        End Set
    End Property

    <Description("Gets or sets the mode with which this pivot anchors to a shape.")> Public Overridable Property Anchor() As AnchorEnum
        Get
            Return mintAnchor
        End Get
        Set(ByVal Value As AnchorEnum)
            ' Anchoring always undocks first, even when the anchor mode is unchanged, so after
            ' this setter the pivot is never both docked and anchored.
            Dock = DockEnum.None
            If mintAnchor = Value Then Exit Property
            mintAnchor = Value
            ' Anchor None releases the shape; otherwise the offset is taken against the current
            ' shape, if any.
            If mintAnchor = AnchorEnum.None Then mobjShape = Nothing
            CalculateRelativeLocation()
            OnAnchorChanged()
        End Set
    End Property

    <Description("Gets or sets the annotation object for this pivot.")> Public Property Annotation() As Annotation
        Get
            Return mobjAnnotation
        End Get
        Set(ByVal Value As Annotation)
            mobjAnnotation = Value
            CalculateDockLocation()
        End Set
    End Property

    <Description("Gets or sets the docking annotation object for this pivot.")> Public Property DockAnnotation() As Annotation
        Get
            Return mobjDockAnnotation
        End Get
        Set(ByVal Value As Annotation)
            ' Unlike Annotation, this does no recalculation; a pivot docked to this annotation
            ' moves only when Update runs.
            mobjDockAnnotation = Value
        End Set
    End Property

    <Description("Gets or sets the percentage along the side docked of the shape the pivot is docked to.")> Public Overridable Property DockPercentage() As Single
        Get
            Return msngDockPercentage
        End Get
        Set(ByVal Value As Single)
            If Value = msngDockPercentage Then Exit Property
            msngDockPercentage = Value
            CalculateDockLocation()
            OnLocationChanged()
        End Set
    End Property

    <Description("Gets or sets a value determining whether this pivot can be moved at runtime.")> Public Overridable Property AllowMove() As Boolean
        Get
            Return mblnAllowMove
        End Get
        Set(ByVal Value As Boolean)
            mblnAllowMove = Value
        End Set
    End Property

    <Description("Gets or sets the tooltip for this shape.")> Public Overridable Property Tooltip() As String
        Get
            Return mstrTooltip
        End Get
        Set(ByVal Value As String)
            mstrTooltip = Value
        End Set
    End Property

    <Description("Recalculates the pivot position.")> Public Overridable Sub Update()
        ' Docked and anchored pivots follow their shape only when this is called, and no
        ' LocationChanged is raised.
        CalculateDockLocation()
    End Sub

    <Description("Calculates the pivot's position between two other pivots.")> Public Overridable Sub DoLineCenter(ByVal StartPivot As Pivot, ByVal EndPivot As Pivot)
        CalculateCenterLocation(StartPivot, EndPivot)
    End Sub

    <Description("Serializes the pivot as xml.")> Public Overridable Function Serialize() As String
        Return SerializeXml(Nothing)
    End Function

    ''' <summary>
    ''' With a parent line, a pivot owned by a different line is written as a reference holding only
    ''' the owner key and the location.
    ''' </summary>
    <Description("Serializes the pivot as xml checking for shared pivots.")> Public Overridable Function Serialize(ByVal ParentLine As Line) As String
        Return SerializeXml(ParentLine)
    End Function

    <Description("Returns the value of the key to which this pivot is docked or anchored.")> Protected ReadOnly Property ShapeKey() As Object
        Get
            Return mobjRow
        End Get
    End Property

    <Description("Raises the DockChanged event for this object.")> Protected Overridable Sub OnDockChanged()
        RaiseEvent DockChanged(Me)
    End Sub

    <Description("Raises the AnchorChanged event for this object.")> Protected Overridable Sub OnAnchorChanged()
        RaiseEvent AnchorChanged(Me)
    End Sub

    <Description("Raises the LocationChanged event for this object.")> Protected Overridable Sub OnLocationChanged()
        RaiseEvent LocationChanged(Me)
    End Sub

    <Description("Raises the PivotInvalid event for this object.")> Protected Overridable Sub OnPivotInvalid()
        RaiseEvent PivotInvalid(Me)
    End Sub

    <Description("Raises the AnnotationSelectedChanged event")> Protected Overridable Sub OnAnnotationSelectedChanged(ByVal sender As Object)
        RaiseEvent AnnotationSelectedChanged(sender)
    End Sub

    <Description("Raises the AnnotationTextChanged event")> Protected Overridable Sub OnAnnotationTextChanged(ByVal sender As Object)
        RaiseEvent AnnotationTextChanged(sender)
    End Sub

    <Description("Raises the AnnotationInvalid event")> Protected Overridable Sub OnAnnotationInvalid(ByVal sender As Object)
        RaiseEvent AnnotationInvalid(sender)
    End Sub

#Region " Serialisation "
    Public Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' The owner line is passed as the parent, so the full pivot data is written rather than an
        ' owner reference.
        info.AddValue("Data", SerializeXml(CType(mobjState, Line)))
    End Sub

    Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
        ' Copies through XML, with shape keys resolved against a newly created Shapes collection
        ' and no owner set on the copy.
        Return New Pivot(SerializeXml(Nothing), New Shapes)
    End Function
#End Region

#End Region

#Region " Internal Interface"

#Region " Serialisation "
    Private Function SerializeXml(ByVal ParentLine As Line) As String
        Dim Document As New XmlDocument
        Dim Converter As New XmlConvert
        Dim Element As XmlElement = Document.CreateElement("Pivot")
        Dim Line As Line

        ' intCheck of -1 converts to True: the pivot is shared when it belongs to a line other
        ' than ParentLine, and having no owner counts as not shared.
        Dim blnShared As Boolean
        If Not ParentLine Is Nothing Then
            Line = CType(Owner, Line)

            Dim intCheck As Integer
            If Line Is Nothing OrElse Line Is ParentLine Then
                intCheck = 0
            Else
                intCheck = -1
            End If
            blnShared = CBool(intCheck)
        End If

        If blnShared = True Then
            Element.SetAttribute("owner", Line.Key.ToString)
        Else
            If mintDock <> DockEnum.None Then Element.SetAttribute("Dock", CInt(mintDock).ToString)
            If mintAnchor <> AnchorEnum.None Then Element.SetAttribute("Anchor", CInt(mintAnchor).ToString)

            If mstrTooltip <> "" Then Element.SetAttribute("Tooltip", mstrTooltip)
            ' Only a value other than 50 is written; XmlConvert keeps the number format
            ' independent of culture.
            If msngDockPercentage <> 50 Then Element.SetAttribute("DockPercentage", Converter.ToString(msngDockPercentage))
            ' CInt of True is -1, so Sharing is written as -1 and AllowMove as -1 or 0;
            ' Deserialize reads these back with CType to Boolean.
            If mblnSharing = True Then Element.SetAttribute("Sharing", CInt(mblnSharing).ToString)

            Element.SetAttribute("AllowMove", CInt(mblnAllowMove).ToString)
        End If

        'Get the location data
        Document.AppendChild(Element)
        Dim ElementLocation As XmlElement = Document.CreateElement("Location")
        ElementLocation.SetAttribute("X", mptfLocation.X.ToString)
        ElementLocation.SetAttribute("Y", mptfLocation.Y.ToString)
        Element.AppendChild(ElementLocation)

        If blnShared = True Then Return Document.OuterXml

        'Serialize the associated shape
        If Not mobjShape Is Nothing Then
            Dim ElementShape As XmlElement = Document.CreateElement("Shape")
            ElementShape.SetAttribute("key", mobjShape.Key.ToString)
            Element.AppendChild(ElementShape)
        End If

        'Serialize the dock annotation
        If Not mobjDockAnnotation Is Nothing Then
            Dim ElementDock As XmlElement = Document.CreateElement("DockAnnotation")
            ElementDock.SetAttribute("key", mobjDockAnnotation.Key.ToString)
            Element.AppendChild(ElementDock)
        End If

        'Serialize the annotation
        If Not mobjAnnotation Is Nothing Then
            'Get the annotation
            Dim Xml As String = mobjAnnotation.Serialize
            ' Appending to InnerXml parses the annotation's XML into child nodes of the Pivot
            ' element.
            Element.InnerXml &= Xml
        End If

        Return Document.OuterXml
    End Function

    Private Sub Deserialize(ByVal Xml As String, ByVal Shapes As Shapes)
        ' A failing step is skipped and the rest still runs, so missing attributes, unknown keys
        ' or bad numbers leave those fields unchanged.
        On Error Resume Next
        'Create a new document
        Dim Document As New XmlDocument
        Dim Converter As New XmlConvert
        Dim Node, NodeParent As XmlNode

        'Load in the xml
        Document.XmlResolver = Nothing
        ' Clearing the resolver before loading means external resources are not fetched while
        ' parsing.
        Document.LoadXml(Xml)

        'Get the parent node containing the pivot data
        NodeParent = Document.SelectSingleNode("//Pivot")

        'Get the location data
        Node = NodeParent.SelectSingleNode("./Location")
        mptfLocation = New Point(CType(Node.Attributes.GetNamedItem("X").Value, Int32), CType(Node.Attributes.GetNamedItem("Y").Value, Int32))


        'Get the parent line if it exists
        If Not NodeParent.Attributes.GetNamedItem("owner") Is Nothing Then Exit Sub

        'Get the pivot attributes
        If Not NodeParent.Attributes.GetNamedItem("DockPercentage") Is Nothing Then msngDockPercentage = Converter.ToSingle(NodeParent.Attributes.GetNamedItem("DockPercentage").Value)
        ' Sharing is set on the field before Dock and Shape, so the Shape setter below adds the
        ' pivot to that shape's share list.
        If Not NodeParent.Attributes.GetNamedItem("Sharing") Is Nothing Then mblnSharing = CType(NodeParent.Attributes.GetNamedItem("Sharing").InnerText, Boolean)

        If Not NodeParent.Attributes.GetNamedItem("Tooltip") Is Nothing Then mstrTooltip = NodeParent.Attributes.GetNamedItem("Tooltip").Value

        ' Dock is applied before Anchor, and the Anchor setter resets Dock to None, so when both
        ' attributes are present the pivot ends up anchored and undocked.
        If Not NodeParent.Attributes.GetNamedItem("Dock") Is Nothing Then Dock = CType(CType(NodeParent.Attributes.GetNamedItem("Dock").Value, Int32), DockEnum)
        If Not NodeParent.Attributes.GetNamedItem("Anchor") Is Nothing Then Anchor = CType(CType(NodeParent.Attributes.GetNamedItem("Anchor").Value, Int32), AnchorEnum)

        If Not NodeParent.Attributes.GetNamedItem("AllowMove") Is Nothing Then mblnAllowMove = CType(NodeParent.Attributes.GetNamedItem("AllowMove").InnerText, Boolean)

        'Get the shape
        Node = NodeParent.SelectSingleNode("./Shape")
        ' Assigned after Anchor so the Shape setter can compute the anchor offset from the loaded
        ' location; when Anchor was set there was no shape yet.
        If Not Node Is Nothing Then Shape = Shapes(Node.Attributes.GetNamedItem("key").Value)

        'Get the dock annotation node
        Node = NodeParent.SelectSingleNode("./DockAnnotation")
        ' Looked up among the annotations of the shape just set; with no shape the lookup fails
        ' and is skipped.
        If Not Node Is Nothing Then DockAnnotation = Shape.Annotations(Node.Attributes.GetNamedItem("key").Value)

        'Get the annotation node
        Node = NodeParent.SelectSingleNode("./Annotation")
        If Not Node Is Nothing Then Annotation = New Annotation(Node.OuterXml)

    End Sub
#End Region

#Region " Pivot Location "
    Private Sub CalculateRelativeLocation()
        ' Only a free pivot on a shape stores an offset; a docked pivot keeps its old offset.
        If mobjShape Is Nothing Then Exit Sub
        If mintDock <> DockEnum.None Then Exit Sub

        mptfAnchor.X = mptfLocation.X - mobjShape.X
        mptfAnchor.Y = mptfLocation.Y - mobjShape.Y

    End Sub

    Private Sub NotifyShape()
        If mobjPivot Is Nothing = False Then
            If mobjPivot.mblnSharing <> True Then Exit Sub
            If mobjPivot.Shape Is Nothing = False Then mobjPivot.Shape.objDockPercentages.AssignDockPercentages()
        End If
    End Sub

    Private Sub CalculateDockLocation()
        If mobjShape Is Nothing Then Exit Sub

        Dim sngPercentage As Single = 0.5
        ' A Top dock at 25 on a shape at (100,50) with width 80 gives (120,50); 0 or less falls
        ' back to the middle.
        If msngDockPercentage > 0 Then sngPercentage = CType(msngDockPercentage / 100, Single)

        With mobjShape

            Select Case mintDock

                Case DockEnum.Top
                    mptfLocation.X = .X + CType(.Rectangle.Width * sngPercentage, Int32)
                    mptfLocation.Y = .Y

                ' Centre uses the same percentage on both axes, so 25 lands a quarter across and a
                ' quarter down.
                Case DockEnum.Centre
                    mptfLocation.X = .X + CType(.Rectangle.Width * sngPercentage, Int32)
                    mptfLocation.Y = .Y + CType(.Rectangle.Height * sngPercentage, Int32)

                Case DockEnum.Bottom
                    mptfLocation.X = .X + CType(.Rectangle.Width * sngPercentage, Int32)
                    mptfLocation.Y = .Y + .Rectangle.Height

                Case DockEnum.Left
                    mptfLocation.X = .X
                    mptfLocation.Y = .Y + CType(.Rectangle.Height * sngPercentage, Int32)

                Case DockEnum.Right
                    mptfLocation.X = .X + .Rectangle.Width
                    mptfLocation.Y = .Y + CType(.Rectangle.Height * sngPercentage, Int32)

                Case DockEnum.Annotation
                    'Only calculate when there is an annotation and a related pivot
                    If Not mobjDockAnnotation Is Nothing And Not mobjPivot Is Nothing Then
                        mptfLocation.X = mobjShape.X
                        Dim ptf As Point = mobjPivot.Location
                        ' The pivot goes to the shape's right edge when the related pivot lies
                        ' right of the left edge; otherwise it stays on the left edge.
                        If ptf.X > mobjShape.X Then mptfLocation.X += mobjShape.Rectangle.Width

                        'Calculate the location of the pivot relative to the location of the rectangle
                        mptfLocation.Y = CInt(mobjShape.Y + mobjDockAnnotation.TextRectangle.Y + mobjDockAnnotation.TextRectangle.Height / 2)
                    End If

            End Select

            ' Anchored axes override what the dock mode gave: with offset (20,30) and the shape
            ' moved to (150,60), the pivot becomes (170,90).
            If mintAnchor = AnchorEnum.X Or mintAnchor = AnchorEnum.Both Then mptfLocation.X = .X + mptfAnchor.X
            If mintAnchor = AnchorEnum.Y Or mintAnchor = AnchorEnum.Both Then mptfLocation.Y = .Y + mptfAnchor.Y

        End With
    End Sub

    Private Sub CalculateCenterLocation(ByVal StartPivot As Pivot, ByVal EndPivot As Pivot)
        ' Takes the midpoint by integer division, so (10,10) and (21,30) give (15,20); going
        ' through Location means a docked pivot ignores it and only a real move raises
        ' LocationChanged.
        Location = New Point((StartPivot.Location.X + EndPivot.Location.X) \ 2, (StartPivot.Location.Y + EndPivot.Location.Y) \ 2)
    End Sub
#End Region

#Region " Event Handlers "
    Private Sub TextChanged(ByVal sender As Object) Handles mobjAnnotation.TextChanged
        ' Each forwarded annotation event is followed by PivotInvalid, so listeners of the pivot
        ' alone also learn of the change.
        OnAnnotationTextChanged(sender)
        OnPivotInvalid()
    End Sub

    Private Sub SelectedChanged(ByVal sender As Object) Handles mobjAnnotation.SelectedChanged
        OnAnnotationSelectedChanged(sender)
        OnPivotInvalid()
    End Sub

    Private Sub mobjAnnotation_AnnotationInvalid(ByVal sender As Object) Handles mobjAnnotation.AnnotationInvalid
        OnAnnotationInvalid(sender)
        OnPivotInvalid()
    End Sub
#End Region

#End Region


End Class
