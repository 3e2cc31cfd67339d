''' <summary>
''' B keeps whatever A reference it is given; both setters behave identically.
''' </summary>
Public Class A
    Public TestValue As String
    Dim objCollection As Collection
End Class 'A

Public Class B
    Public objA As A

    Public Sub SetAByVal(ByVal obj As A)

        objA = obj
    End Sub

    Public Sub SetAByRef(ByRef obj As A)

        objA = obj
    End Sub
End Class
