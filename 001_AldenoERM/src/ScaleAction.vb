''' <summary>
''' Groups four integers and two singles into one plain value type.
''' </summary>
Public Structure ScaleAction
    Public ox As Integer
    Public oy As Integer
    Public dx As Integer
    Public dy As Integer
    Public sx As Single
    Public sy As Single
End Structure
