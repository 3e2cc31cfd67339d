''' <summary>
''' A line's pivots in order, from the start of the line to its end: an ArrayList of Pivot.
''' </summary>
Public Class Pivots
    Inherits ArrayList

    ''' <summary>
    ''' A shallow copy that is itself a Pivots, holding the same Pivot objects.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim objPivots As New Pivots
        objPivots.AddRange(Me)
        Return objPivots
    End Function
End Class
