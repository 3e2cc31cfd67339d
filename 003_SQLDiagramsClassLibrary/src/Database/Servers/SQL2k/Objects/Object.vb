' Abstract base that keeps one DBManager reference, supplied either through the constructor or
' later through the DBManager property; its Dispose only suppresses finalization.
Namespace Database.Servers.SQL2k.Objects

    Public MustInherit Class [Object]
        Implements IDisposable

        Private Const CLASS_NAME As String = "SQL2k.Objects"

        Private m_objDBManager As DBManager

        Public Property DBManager() As DBManager
            Get
                Return m_objDBManager
            End Get

            Set(ByVal Value As DBManager)
                m_objDBManager = Value
            End Set
        End Property

        ''' <summary>
        ''' The field copies the reference passed in, so reassigning the caller's variable
        ''' afterwards does not change m_objDBManager.
        ''' </summary>
        Public Sub New(ByRef objDBManager As DBManager)
            Try
                m_objDBManager = objDBManager
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
            End Try
        End Sub

        ''' <summary>
        ''' Leaves DBManager as Nothing until the property is assigned.
        ''' </summary>
        Public Sub New()
        End Sub

        Protected Overloads Sub Finalize()
            MyBase.Finalize()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                System.GC.SuppressFinalize(Me)
            Catch
                ErrorHandlerHelper.RaiseError(CLASS_NAME, "Dispose", "")
            End Try
        End Sub

    End Class

End Namespace
