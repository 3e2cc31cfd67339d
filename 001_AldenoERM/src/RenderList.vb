Imports System.ComponentModel

Public Class RenderList
    Inherits ArrayList

    ''' <summary>
    ''' Set only in the constructor.
    ''' </summary>
    Private bt As RenderListType

    Public Sub New(ByVal Type As RenderListType)
        LicenseManager.IsValid(GetType(RenderList))
        bt = Type
    End Sub

    <Description("Adds a shape to the renderlist.")> _
    Public Overloads Sub AddShape(ByVal Shape As Shape)

        MyBase.Add(Shape)
    End Sub

    <Description("Adds a line to the renderlist.")> _
    Public Overloads Sub AddLine(ByVal Line As Line)

        MyBase.Add(Line)
    End Sub

    ''' <summary>
    ''' Shadows hides the base method rather than overriding it, so a call made through an
    ''' ArrayList reference runs the base Sort without this comparer.
    ''' </summary>
    <Description("Sorts the renderlist using a RenderListComparer object.")> _
    Public Overridable Shadows Sub Sort()

        'Exit if only one item to sort
        If MyBase.Count <= 1 Then Exit Sub

        'Create new comparer
        Dim c As RenderListComparer = New RenderListComparer
        Try
            MyBase.Sort(c)
        Catch
        End Try
    End Sub

#Region " Properties "

    <Description("Returns the type of renderlist.")> _
    Public ReadOnly Property Type() As RenderListType

        Get
            Return bt
        End Get
    End Property

#End Region

    Friend NotInheritable Class RenderListComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Subtracting x from y sorts by ap in descending order: with x.intOrder = 2 and y.intOrder = 5
            ' the result is 3, so y is placed before x.
            Dim r As Integer = CType(y, Shape).intOrder - CType(x, Shape).intOrder
            Return r
        End Function

    End Class

    Public Enum RenderListType As Integer
        Shapes = 0
        Lines = 1
    End Enum

End Class
