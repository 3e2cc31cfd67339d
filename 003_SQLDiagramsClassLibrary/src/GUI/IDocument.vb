' Pairs most menu actions with a Can query so a host can enable items. IDocument adds a progress
' event and the diagram being shown.
Namespace GUI
    Public Interface IMenuCommands

#Region "Methods"
        Sub Print()
        Sub PrintPreview()
        Sub Save()
        Function CanSave() As Boolean
        Sub Undo()
        Sub Redo()
        Function CanUndo() As Boolean
        Function CanRedo() As Boolean
        Sub Cut()
        Sub Copy()
        Sub Paste()
        Function CanCut() As Boolean
        Function CanCopy() As Boolean
        Function CanPaste() As Boolean
        Sub SelectAll()
        Function CanSelectAll() As Boolean
#End Region

#Region "Properties"
        ReadOnly Property IsPrintable() As Boolean
#End Region

    End Interface

    Public Interface IDocument
        Inherits IMenuCommands

#Region "Events"
        ''' <summary>
        ''' Progress is reported as a Byte, so values range from 0 to 255.
        ''' </summary>
        Event ProgressChanged(ByVal btProgress As Byte)
#End Region

        ReadOnly Property Diagram() As Diagrams.DiagramObject

    End Interface

End Namespace
