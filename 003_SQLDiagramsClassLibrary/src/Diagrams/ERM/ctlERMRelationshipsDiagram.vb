' Provides a relationships diagram control built from RelationshipsShape and RelationshipsLine
' objects on top of the ERM flow-charting diagram. Shapes and lines are added through
' AddRelationshipShape and AddRelationshipLine or rebuilt from XML. Whenever the diagram holds
' exactly one shape after a shape is added or removed, that shape becomes RootShape. Loading
' clears the diagram, rebuilds shapes, then lines, then lets the base class read the model's own
' settings. A DiagramResolver and MainFormRootTreeNode turn each shape's saved tag into a live
' database object, so the root node must be set before loading.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Xml
Imports Aldeno.ERM
Imports Aldeno.ERM.FlowCharting


Namespace Diagrams.ERM
Public Class ctlERMRelationshipsDiagram

    ''' <summary>
    ''' Created in the constructor and used during shape deserialization to rebuild each shape's Tag
    ''' from its XML.
    ''' </summary>
    Private m_objDiagramResolver As SQLDiagrams_Class_Library.Database.Servers.DiagramResolver

    ''' <summary>
    ''' Root of the main form's tree, passed to the resolver so rebuilt tags can find their server
    ''' objects; it must be set before LoadModel or DeSerialize.
    ''' </summary>
    Private m_objMainFormRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode
    ''' <summary>
    ''' Set by the ShapeAdded and ShapeRemoved handlers when exactly one shape remains; it can also
    ''' be assigned directly.
    ''' </summary>
    Private m_objRootShape As RelationshipsShape
    ''' <summary>
    ''' Set to True by every DeSerialize call, so any loaded diagram is marked as an archive.
    ''' </summary>
    Private m_bArchive As Boolean = False

#Region " Properties "
    Public Property IsArchive() As Boolean
        Get
            Return (m_bArchive)
        End Get
        Set(ByVal Value As Boolean)
            m_bArchive = Value
        End Set
    End Property

    Public ReadOnly Property DiagramResolver() As SQLDiagrams_Class_Library.Database.Servers.DiagramResolver
        Get
            Return m_objDiagramResolver
        End Get
    End Property

    Public Property MainFormRootTreeNode() As Infragistics.Win.UltraWinTree.UltraTreeNode
        Get
            Return m_objMainFormRootTreeNode
        End Get
        Set(ByVal Value As Infragistics.Win.UltraWinTree.UltraTreeNode)
            m_objMainFormRootTreeNode = Value
        End Set
    End Property

    Public Property RootShape() As RelationshipsShape
        Get
            Return m_objRootShape
        End Get
        Set(ByVal Value As RelationshipsShape)
            m_objRootShape = Value
        End Set
    End Property
#End Region

#Region " Methods and Function "
    Public Sub New()
        MyBase.New()

        ' Components are initialized outside the Try, so a failure there is not reported through
        ' RaiseError.
        Me.InitializeComponent()
        Try
            ' Undo recording is suspended as soon as the control is built.
            Me.UndoList.SuspendUndo()
            ' Swaps in the relationships renderer so shapes and lines draw in this diagram's
            ' style.
            Me.Render = New RelationshipsRender
            m_objDiagramResolver = New SQLDiagrams_Class_Library.Database.Servers.DiagramResolver
        Catch
            RaiseError(Me.Name, "New", "")
        End Try
    End Sub

    Public Overridable Function AddRelationshipShape(ByVal objKey As Object, ByVal objLocation As Point, ByVal Type As RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE, ByVal szCaption As String) As RelationshipsShape
        Try
            Dim objFlowShape As FlowShape
            Dim objShape As RelationshipsShape

            ' Add the shape 
            objFlowShape = New FlowShape(FlowShape.FlowShapeType.Custom, New System.Drawing.Font("Tahoma", 8), 200, 100)
            objShape = New RelationshipsShape(Type, szCaption, objFlowShape)
            With objShape
                .Move(objLocation.X, objLocation.Y)
            End With
            ' The key must be unique in Shapes. Adding raises ShapeAdded, which can make this the
            ' root shape.
            Me.Shapes.Add(objKey, objShape)

            AddRelationshipShape = objShape
        Catch
            RaiseError(Me.Name, "AddRelationshipShape", "")
        End Try
    End Function

    Public Overridable Function AddRelationshipLine(ByVal Key As Object, ByVal Parent As FlowShape, ByVal Child As FlowShape, ByVal enmRelationshipType As RelationshipsLine.RELATIONSHIP_TYPE, ByVal enmStereotype As RelationshipsLine.STEREOTYPE_TYPE, ByVal enmDirection As RelationshipsLine.DIRECTION_TYPE, ByVal enmMultiplicity As RelationshipsLine.MULTIPLICITY_TYPE, Optional ByVal szLineLabel As String = "") As RelationshipsLine
        Try
            Dim objLine As RelationshipsLine

            ' Add the line 
            objLine = New RelationshipsLine(enmRelationshipType, enmStereotype, enmDirection, enmMultiplicity, CType(Parent, RelationshipsShape), CType(Child, RelationshipsShape), szLineLabel)
            Me.Lines.Add(Key, objLine)

            AddRelationshipLine = objLine
        Catch
            RaiseError(Me.Name, "AddRelationshipLine", "")
        End Try
    End Function
#End Region

    Private Sub ctlERMRelationshipsDiagram_ShapeAdded(ByVal sender As Object) Handles MyBase.ShapeAdded
        Dim objEnumerator As IDictionaryEnumerator
        Dim objDictEnumerator As DictionaryEntry
        Dim objShape As RelationshipsShape

        Try
            ' The loop only runs for a single-shape diagram, so it visits one entry and that shape
            ' becomes root. For example, the first shape added to an empty diagram becomes root,
            ' while adding a second one leaves RootShape unchanged.
            If Me.Shapes.Count = 1 Then
                objEnumerator = Me.Shapes.GetEnumerator
                While objEnumerator.MoveNext
                    objDictEnumerator = CType(objEnumerator.Current, DictionaryEntry)
                    objShape = CType(objDictEnumerator.Value, RelationshipsShape)
                End While
                Me.RootShape = objShape
            End If
        Catch
            RaiseError(Me.Name, "ctlERMRelationshipsDiagram_ShapeAdded", "")
        Finally
            objShape = Nothing
            objDictEnumerator = Nothing
        End Try
    End Sub

    Private Sub ctlERMRelationshipsDiagram_ShapeRemoved(ByVal sender As Object) Handles MyBase.ShapeRemoved
        Dim objEnumerator As IDictionaryEnumerator
        Dim objDictEnumerator As DictionaryEntry
        Dim objShape As RelationshipsShape

        Try
            ' When removals leave exactly one shape, that survivor becomes root, using the same
            ' scan as ShapeAdded.
            If Me.Shapes.Count = 1 Then
                objEnumerator = Me.Shapes.GetEnumerator
                While objEnumerator.MoveNext
                    objDictEnumerator = CType(objEnumerator.Current, DictionaryEntry)
                    objShape = CType(objDictEnumerator.Value, RelationshipsShape)
                End While
                Me.RootShape = objShape
            End If
        Catch
            RaiseError(Me.Name, "ctlERMRelationshipsDiagram_ShapeRemoved", "")
        Finally
            objShape = Nothing
            objDictEnumerator = Nothing
        End Try
    End Sub

#Region " Serialize & Deserialize "
    Public Overrides Sub DeSerialize(ByVal XML As String)
        Try
            Me.m_bArchive = True

            ' The single-argument form always rebuilds shapes and lines.
            Me.DeSerializeInt(XML, True)
        Catch
            RaiseError(Me.Name, "DeSerialize", "")
        End Try
    End Sub

    Public Overloads Sub DeSerialize(ByVal XML As String, ByVal Children As Boolean)
        Try
            Me.m_bArchive = True

            Me.DeSerializeInt(XML, Children)
        Catch
            RaiseError(Me.Name, "DeSerialize", "")
        End Try
    End Sub

    Public Overrides Sub LoadModel(ByVal Path As String)
        Dim objXMLDocument As System.Xml.XmlDocument = New System.Xml.XmlDocument

        Try
            ' With no resolver, the document loads without fetching external DTDs or entities.
            objXMLDocument.XmlResolver = Nothing
            objXMLDocument.Load(Path)

            ' Rendering and model updates are suspended so each shape and line added during
            ' loading does not redraw the diagram.
            Me.Render.SuspendRender()
            Me.SuspendModel()
            Me.DeSerialize(objXMLDocument.OuterXml, True)
            Me.ResumeModel()
            Me.Refresh()
        Catch
            RaiseError(Me.Name, "LoadModel", "")
        End Try
    End Sub

    Private Sub DeSerializeInt(ByVal XML As String, ByVal Children As Boolean)
        Dim objXMLDocument As XmlDocument = New XmlDocument
        Dim objXMLNode As XmlNode
        Dim objXMLChildNode As XmlNode

        Try
            objXMLDocument.XmlResolver = Nothing
            objXMLDocument.LoadXml(XML)

            ' Get the model node, strip from the model the shapes and then deserialize the model children passing the model node's string
            objXMLNode = objXMLDocument.SelectSingleNode("./Model")
            ' With Children False, the existing shapes and lines are kept and only the base model
            ' settings are read.
            If Children Then
                MyBase.Shapes.Clear()
                MyBase.Lines.Clear()

                ' Add children
                ' Shapes
                objXMLChildNode = objXMLDocument.SelectSingleNode("//Shapes")
                ' Shapes must be rebuilt before lines, because each line looks up its end shapes
                ' in MyBase.Shapes.
                Me.DeSerializeShapesInt(objXMLChildNode.OuterXml)
                ' Lines
                objXMLChildNode = objXMLDocument.SelectSingleNode("//Lines")
                Me.DeSerializeLinesInt(objXMLChildNode.OuterXml, MyBase.Shapes)
            End If
            ' The base class then reads the full XML with Children False, so it does not rebuild
            ' the shapes and lines loaded above.
            MyBase.DeSerialize(XML, False)

        Catch
            RaiseError(Me.Name, "DeSerializeInt", "")
        End Try
    End Sub
#End Region

#Region " Serialize & Deserialize - Shapes "
    Private Sub DeSerializeShapesInt(ByVal XML As String)
        Dim objXMLDocument As XmlDocument
        Dim objXMLNode As XmlNode
        Dim objXMLShapesNode As XmlNode
        Dim objShape As RelationshipsShape
        Dim enumXMLNodes As System.Collections.IEnumerator        ' Enumerator for the xml nodes of shapes

        Try
            objXMLDocument = New XmlDocument
            objXMLDocument.LoadXml(XML)

            objXMLShapesNode = objXMLDocument.SelectSingleNode("//Shapes")
            If Not objXMLShapesNode Is Nothing Then
                enumXMLNodes = objXMLShapesNode.ChildNodes.GetEnumerator
                Do While enumXMLNodes.MoveNext
                    objXMLNode = CType(enumXMLNodes.Current, XmlNode)

                    ' The shape restores itself from its own XML; at this point Tag still holds
                    ' the saved text.
                    objShape = New RelationshipsShape(objXMLNode.OuterXml)
                    ' Drawing is held off while Tag is replaced, so the shape is not drawn with a
                    ' partly rebuilt tag.
                    objShape.SuspendDrawShape()
                    ' The resolver builds the live tag object from the saved tag text, the shape
                    ' XML and the main tree root.
                    objShape.Tag = Me.DiagramResolver.CreateTagObjectFromXML(CStr(objShape.Tag), objXMLNode.OuterXml, Me.MainFormRootTreeNode)
                    objShape.ResumeDrawShape()
                    ' The saved key and Z-order are reused, so lines referring to the key and the
                    ' stacking order come back as they were.
                    Me.Shapes.Add(objShape.Key, objShape, objShape.Zorder)
                Loop
            End If
        Catch
            RaiseError(Me.Name, "DeSerializeShapesInt", "")
        End Try
    End Sub
#End Region

#Region " Serialize & Deserialize - Lines "
    Private Function DeSerializeLinesInt(ByVal XML As String, ByVal Shapes As Shapes) As String
        Dim objXMLDocument As XmlDocument
        Dim objXMLNode As XmlNode
        Dim objXMLLinesNode As XmlNode
        Dim objLine As RelationshipsLine
        Dim enumXMLNodes As System.Collections.IEnumerator

        Try
            objXMLDocument = New XmlDocument
            objXMLDocument.LoadXml(XML)

            objXMLLinesNode = objXMLDocument.SelectSingleNode("//Lines")
            If Not objXMLLinesNode Is Nothing Then
                enumXMLNodes = objXMLLinesNode.ChildNodes.GetEnumerator
                Do While enumXMLNodes.MoveNext
                    objXMLNode = CType(enumXMLNodes.Current, XmlNode)

                    ' Each line rebuilds itself from its XML and the shape collection, where its
                    ' end shapes must already exist.
                    objLine = New RelationshipsLine(objXMLNode.OuterXml, Shapes)
                    MyBase.Lines.Add(objLine.Key, objLine)
                Loop
            End If
        Catch
            RaiseError(Me.Name, "DeSerializeLinesInt", "")
        End Try
    End Function
#End Region
End Class
End Namespace
