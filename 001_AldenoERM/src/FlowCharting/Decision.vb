' Holds a decision shape and line together with the shape and line of its true and false branches.
Namespace FlowCharting

''' <exclude/>
Public Class Decision

    Public DecisionShape As FlowShape
    Public DecisionLine As FlowLine
    Public TrueShape As FlowShape
    Public TrueLine As FlowLine
    Public FalseShape As FlowShape
    Public FalseLine As FlowLine

End Class
End Namespace
