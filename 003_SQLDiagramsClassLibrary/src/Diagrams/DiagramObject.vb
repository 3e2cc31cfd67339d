Option Strict On
Option Explicit On

Imports Infragistics.Win.UltraWinTree

Namespace Diagrams

	''' <summary>
	''' A saved diagram entry shown in the tree. It holds the diagram's name, its type and the XML
	''' of the object it was built from.
	''' </summary>
	Public Class DiagramObject
		Implements GUI.ITreeViewNodeContainable

		Private Const CLASS_NAME As String = "Diagrams.DiagramObject"

#Region "Private attributes"

		Private m_enmDiagramType As DIAGRAM_TYPE
		Private m_szName As String
		''' <summary>
		''' Only ever assigned a String, in the constructor; SerializedXML converts it back with
		''' CStr.
		''' </summary>
		Private m_szSerializedXML As Object

#End Region

#Region "Public properties"

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Specifies diagram type (ERM, uRD...)
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Property DiagramType() As DIAGRAM_TYPE
			Get
				Return m_enmDiagramType
			End Get

			Set(ByVal Value As DIAGRAM_TYPE)
				m_enmDiagramType = Value
			End Set
		End Property

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Diagram name
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public Property Name() As String
			Get
				Return m_szName
			End Get
			Set(ByVal Value As String)
				m_szName = Value
			End Set
		End Property

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Diagram XML serialized object
		''' </summary>
		''' -----------------------------------------------------------------------------
		Public ReadOnly Property SerializedXML() As String
			Get
				Return CStr(m_szSerializedXML)
			End Get
		End Property

#End Region

#Region "Public constructors"

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Standard constructor  
		''' </summary>
		''' <param name="szDiagramName">diagram name</param>
		''' <param name="enmDiagramType">diagram type (ERM, uRD...)</param>
		''' <param name="szSerializedXML">XML serialized source object</param>
		''' <remarks>
		''' Sets publicly exposed properties.
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal szDiagramName As String, _
				ByVal enmDiagramType As DIAGRAM_TYPE, _
				ByVal szSerializedXML As String)

			Try
				'Set primitive properties
				m_szName = szDiagramName
				m_enmDiagramType = enmDiagramType
				m_szSerializedXML = szSerializedXML
			Catch ex As Exception
				ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
			End Try
		End Sub

#End Region

#Region "ITreeViewNodeContainable Members"

		''' <summary>
		''' Always DIAGRAM_DB. Assigning a value raises an error instead of being ignored.
		''' </summary>
		Public Property NodeType() As Integer Implements GUI.ITreeViewNodeContainable.NodeType
			Get
				Return GUI.TREEVIEW_NODE_TYPE.DIAGRAM
			End Get

			Set(ByVal Value As Integer)
				'Won't be implemented.
				Err.Raise(-1, "NodeType", "This property is not changeable")
			End Set
		End Property

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' This method adds to the specified treeview node everything under its control
		''' </summary>
		''' <param name="objNode">treeview node which control to populate</param>
		''' <remarks>
		''' DiagramObject does not require such operation since it will not be added
		''' to a treeview node.
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub TreeView_Populate(ByRef objNode As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements GUI.ITreeViewNodeContainable.TreeView_Populate
			' A diagram entry has nothing beneath it, so no nodes are added.
			Try
			Catch ex As Exception
			End Try
		End Sub

#End Region

	End Class

End Namespace
