' Stand-in for AxCodeMax.AxCodeMax (the ActiveX code editor used for the code preview), built on a
' read-only multiline TextBox.

Imports System.ComponentModel

Namespace AxCodeMax

    ''' <summary>
    ''' Shows the code it is given, read-only, in a fixed-width font without wrapping.
    ''' </summary>
    Public Class AxCodeMax
        Inherits TextBox
        Implements ISupportInitialize

        Private m_objContainingControl As ContainerControl
        Private m_objOcxState As AxHost.State

        Public Sub New()
            MyBase.Multiline = True
            MyBase.ReadOnly = True
            MyBase.WordWrap = False
            MyBase.ScrollBars = ScrollBars.Both
            MyBase.BackColor = SystemColors.Window
            MyBase.Font = New Font(FontFamily.GenericMonospace, 9.0F)
        End Sub

        Public Property ContainingControl() As ContainerControl
            Get
                Return m_objContainingControl
            End Get
            Set(ByVal Value As ContainerControl)
                m_objContainingControl = Value
            End Set
        End Property

        ''' <summary>Saved editor settings; kept as given (Nothing is allowed).</summary>
        Public Property OcxState() As AxHost.State
            Get
                Return m_objOcxState
            End Get
            Set(ByVal Value As AxHost.State)
                m_objOcxState = Value
            End Set
        End Property

        ''' <summary>
        ''' The code shown; line breaks of any kind are shown as line breaks.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                If Value IsNot Nothing Then Value = System.Text.RegularExpressions.Regex.Replace(Value, "\r\n|\r|\n", vbCrLf)
                MyBase.Text = Value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
