' Declares the state and public events of a UserControl that serves as a diagramming surface. The
' class attributes tie it to a license provider, give it ParentControlDesigner so it acts as a
' container at design time, and give it a toolbox icon from "model.gif". WithEvents fields hold
' its Shapes and Lines objects, and private fields hold mouse, drag, scroll, zoom and design-mode
' state. Events are grouped by element kind (shapes, annotations, lines, pivots, images) and by
' model-wide actions: drawing, scrolling, zooming and clearing.
#Region " Imports "

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.Timers
Imports Aldeno.ERM.Design
Imports Aldeno.ERM.Compression
Imports Aldeno.ERM.Editing

#End Region

<System.ComponentModel.LicenseProviderAttribute(GetType(LicenseProvider)), _
 System.ComponentModel.DesignerAttribute(GetType(ParentControlDesigner)), _
 ToolboxBitmap(GetType(Model), "model.gif")> _
Partial Public Class Model
    Inherits UserControl
    Implements ISerializable

#Region " Declarations "

    ''' <summary>
    ''' Created along with each Model. WithEvents lets methods of this class handle its events
    ''' through Handles clauses without wiring them up by hand.
    ''' </summary>
    Friend WithEvents mobjShapes As New Shapes
    Friend WithEvents mobjLines As New Lines
    Private WithEvents sb As ToolTip

    ''' <summary>
    ''' Win32 message identifiers (0x100 and 0x101) for matching key-down and key-up messages by
    ''' their Msg value.
    ''' </summary>
    Private Const WM_KEYDOWN As Integer = 256
    Private Const WM_KEYUP As Integer = 257

    ''' <summary>
    ''' These fields hold the control's interaction state. Points start at (0,0) and Booleans at
    ''' False, so no drag, scroll or zoom is in progress until code sets them.
    ''' </summary>
    Private mobjNewMouse As System.Drawing.Point
    Private ptDragMouse As System.Drawing.Point
    Private mscroll As System.Drawing.Point
    Private mblnDragging As Boolean
    ''' <summary>
    ''' Holds the License issued for this control. License implements IDisposable, so it must be
    ''' disposed when it is no longer needed.
    ''' </summary>
    Private mobjLicense As License
    Private mblnMouseDown As Boolean
    Private mblnScrolling As Boolean
    Private mblnZooming As Boolean
    Private mblnDesigning As Boolean
    Private mobjDragSize As System.Drawing.Size
    ''' <summary>
    ''' Holds components that are disposed together with the control, as in the Windows Forms
    ''' designer pattern. It stays Nothing until it is assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#End Region

#Region " Invalid Events "

    ''' <summary>
    ''' Events for elements that need repainting, one per element kind.
    ''' </summary>
    Public Event AnnotationInvalid As AnnotationInvalidEventHandler

    Public Event ShapeInvalid As ShapeInvalidEventHandler

    Public Event LineInvalid As LineInvalidEventHandler

    Public Event PivotInvalid As PivotInvalidEventHandler

#End Region

#Region " ShapeEvents  "

    ''' <summary>
    ''' Shape events are declared on the Model itself, so a host can subscribe once here instead of
    ''' on each shape.
    ''' </summary>
    Public Event ShapeAdded As ShapeAddedEventHandler

    Public Event ShapeRemoved As ShapeRemovedEventHandler

    Public Event ShapeMouseDown As ShapeMouseDownEventHandler

    Public Event ShapeMouseUp As ShapeMouseUpEventHandler

    Public Event ShapeClick As ShapeClickEventHandler

    Public Event ShapeHandleChanged As ShapeHandleChangedEventHandler

    Public Event ShapeDoubleClick As ShapeDoubleClickEventHandler

    Public Event ShapeEnter As ShapeEnterEventHandler

    Public Event ShapeLeave As ShapeLeaveEventHandler

    Public Event ShapeSelectedChanged As ShapeSelectedChangedEventHandler

    Public Event ShapeMove As ShapeMoveEventHandler

    Public Event ShapeResize As ShapeResizeEventHandler

    Public Event ShapeRotate As ShapeRotateEventHandler

#End Region

#Region " Annotation Events "

    Public Event AnnotationTextChanged As AnnotationTextChangedEventHandler

    Public Event AnnotationMouseDown As AnnotationMouseDownEventHandler

    Public Event AnnotationMouseUp As AnnotationMouseUpEventHandler

    Public Event AnnotationClick As AnnotationClickEventHandler

    Public Event AnnotationDoubleClick As AnnotationDoubleClickEventHandler

    Public Event AnnotationEnter As AnnotationEnterEventHandler

    Public Event AnnotationLeave As AnnotationLeaveEventHandler

    Public Event AnnotationSelectedChanged As AnnotationSelectedChangedEventHandler

#End Region

#Region " Line Events "

    Public Event LineMove As LineMoveEventHandler

    Public Event LineAdded As LineAddedEventHandler

    Public Event LineMouseDown As LineMouseDownEventHandler

    Public Event LineMouseUp As LineMouseUpEventHandler

    Public Event LineClick As LineClickEventHandler

    Public Event LineDoubleClick As LineDoubleClickEventHandler

    Public Event LineEnter As LineEnterEventHandler

    Public Event LineLeave As LineLeaveEventHandler

    Public Event LineSelectedChanged As LineSelectedChangedEventHandler

#End Region

#Region " Pivot Events "

    Public Event PivotAdded As PivotAddedEventHandler

    Public Event PivotLocationChanged As PivotLocationChangedEventHandler

    Public Event PivotDockChanged As PivotDockChangedEventHandler

    Public Event PivotAnchorChanged As PivotAnchorChangedEventHandler

    Public Event PivotMouseDown As PivotMouseDownEventHandler

    Public Event PivotMouseUp As PivotMouseUpEventHandler

    Public Event PivotClick As PivotClickEventHandler

    Public Event PivotDoubleClick As PivotDoubleClickEventHandler

    Public Event PivotEnter As PivotEnterEventHandler

    Public Event PivotLeave As PivotLeaveEventHandler

#End Region

#Region " Image Events "

    Public Event ImageDoubleClick As ImageDoubleClickEventHandler

    Public Event ImageLeave As ImageLeaveEventHandler

    Public Event ImageEnter As ImageEnterEventHandler

    Public Event ImageMouseDown As ImageMouseDownEventHandler

    Public Event ImageMouseUp As ImageMouseUpEventHandler

    Public Event ImageClick As ImageClickEventHandler

#End Region

#Region " Scroll and Zoom and Draw Events "

    Public Event ModelDraw As ModelDrawEventHandler

    ''' <summary>
    ''' Shadows hides the Scroll event inherited from ScrollableControl. Handlers attached through a
    ''' Model-typed reference get this event, while those attached through a base-class reference
    ''' get the inherited one.
    ''' </summary>
    Public Shadows Event Scroll As ScrollEventHandler

    ''' <summary>
    ''' Lets listeners react to a change in the zoom level.
    ''' </summary>
    Public Event ZoomChanged As ZoomChangedEventHandler

#End Region

#Region " Other Events "

    ''' <summary>
    ''' Raised for the Cleared action, separately from the individual removal events.
    ''' </summary>
    Public Event Cleared As ClearedEventHandler

#End Region

End Class
