' Pairs one flow shape with one flow line in a single object.
Namespace FlowCharting

''' <exclude/>
Public Class Process

    Public FlowShape As FlowShape
    Public FlowLine As FlowLine

End Class
End Namespace
