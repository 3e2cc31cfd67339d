Partial Public Class frmMDIBaseForm
      Inherits System.Windows.Forms.Form

  Public Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

      'Add any initialization after the InitializeComponent() call

  End Sub

  '-----------------------------------------------------------------------
'   GENERAL DECLARATIONS
'-----------------------------------------------------------------------
Protected m_objDiagramControl As Object
''' <summary>
''' This class never sets this itself. It stays False until a caller sets IsClosing.
''' </summary>
Protected m_bIsClosing As Boolean

'-----------------------------------------------------------------------
'   SUBS AND FUNCTIONS
'-----------------------------------------------------------------------

'****************************************************************************
'Property:  DiagramControl
'****************************************************************************
Public ReadOnly Property DiagramControl() As Object
  Get
    ' This class never assigns the field, so this returns Nothing unless a derived form sets it.
    Return (m_objDiagramControl)
  End Get
End Property

'****************************************************************************
'Property:  IsClosing
'****************************************************************************
Public Property IsClosing() As Boolean
  Get
    Return (m_bIsClosing)
  End Get
  Set(ByVal Value As Boolean)
    m_bIsClosing = Value
  End Set
End Property

''' <summary>
''' Callers get Nothing from any form that does not override this, so they must check for it.
''' </summary>
Public Overridable ReadOnly Property ToolbarCommandLinks() As C1.Win.C1Command.C1CommandLinks
  Get
    'This property method must be overriden by the deriving form
    Return Nothing
  End Get
End Property

End Class
