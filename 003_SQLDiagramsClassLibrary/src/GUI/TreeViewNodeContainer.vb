' Holds the data kept for one tree node: its node type, the server type of its parent, the object
' it stands for, an MDI document and a flag for whether its children have been filled in. The
' constructors set the type values and optionally the contained object through the public
' properties, and every other value is left for callers to set later. Failures during construction
' and disposal are passed to RaiseError.
Option Strict On

Imports SQLDiagrams_Class_Library.Database.Servers
Imports SQLDiagrams_Class_Library.GUI

Namespace GUI
    Public Class TreeViewNodeContainer
        Implements IDisposable

        Private Const CLASS_NAME As String = "TreeViewNodeContainer"

        Private m_objContainedObject As ITreeViewNodeContainable
        Private m_iNodeType As TREEVIEW_NODE_TYPE
        Private m_enmParentServerType As SERVER_TYPE
        ''' <summary>
        ''' Starts False, so a new container reports that its children have not yet been populated.
        ''' </summary>
        Private m_bHasPopulatedChildren As Boolean = False
        Private m_objMDIDocument As DocumentManager.Document

        Public Property ContainedObject() As ITreeViewNodeContainable
            Get
                ContainedObject = Me.m_objContainedObject
            End Get
            Set(ByVal Value As ITreeViewNodeContainable)
                Me.m_objContainedObject = Value
            End Set
        End Property

        Public Property NodeType() As TREEVIEW_NODE_TYPE
            Get
                NodeType = Me.m_iNodeType
            End Get
            Set(ByVal Value As TREEVIEW_NODE_TYPE)
                Me.m_iNodeType = Value
            End Set
        End Property

        Public Property HasPopulatedChildren() As Boolean
            Get
                HasPopulatedChildren = Me.m_bHasPopulatedChildren
            End Get
            Set(ByVal Value As Boolean)
                Me.m_bHasPopulatedChildren = Value
            End Set
        End Property

        Public Property ParentServerType() As SERVER_TYPE
            Get
                ParentServerType = Me.m_enmParentServerType
            End Get
            Set(ByVal Value As SERVER_TYPE)
                Me.m_enmParentServerType = Value
            End Set
        End Property

        Public Property MDIDocument() As DocumentManager.Document
            Get
                MDIDocument = Me.m_objMDIDocument
            End Get
            Set(ByVal Value As DocumentManager.Document)
                Me.m_objMDIDocument = Value
            End Set
        End Property

        Public Sub New(ByVal enmNodeType As TREEVIEW_NODE_TYPE, _
                                 ByVal enmParentServerType As SERVER_TYPE)

            Try

                Me.NodeType = enmNodeType
                Me.ParentServerType = enmParentServerType

            Catch
                RaiseError(CLASS_NAME, "New", "")
            End Try

        End Sub

        Public Sub New(ByVal enmNodeType As TREEVIEW_NODE_TYPE, _
                                 ByVal enmParentServerType As SERVER_TYPE, _
                                 ByVal objContainedObject As Object)

            Try

                Me.NodeType = enmNodeType
                Me.ParentServerType = enmParentServerType
                ' Option Strict On requires this explicit cast; an object that does not implement
                ' ITreeViewNodeContainable throws here and goes to RaiseError, leaving
                ' ContainedObject Nothing.
                Me.ContainedObject = CType(objContainedObject, ITreeViewNodeContainable)

            Catch
                RaiseError(CLASS_NAME, "New", "")
            End Try

        End Sub

        ''' <summary>
        ''' Only suppresses finalization; the contained object and document references are not
        ''' released.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose

            Try
                GC.SuppressFinalize(Me)
            Catch
                RaiseError(CLASS_NAME, "Dispose", "")
            End Try

        End Sub

    End Class
End Namespace
