' Skeleton class whose constructor and Dispose send errors to RaiseError. Dispose only suppresses
' finalization.
Namespace General
    Public Class ClassTemplate
        Implements IDisposable

        Private Const CLASS_NAME As String = "ClassTemplate"

        Public Sub New()
            Try

            Catch
                RaiseError(CLASS_NAME, "New", "")
            End Try
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            Try

                GC.SuppressFinalize(Me)
            Catch
                RaiseError(CLASS_NAME, "Dispose", "")
            End Try
        End Sub
    End Class
End Namespace
