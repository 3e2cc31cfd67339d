' Abstract base for SQL Server 2000 objects: it stores name and owner for the common-properties
' interface and passes a DBManager, or none, to the base class.
Imports SQLDiagrams_Class_Library.Database.Servers

Namespace Database.Servers.SQL2k.Objects
    Public MustInherit Class DatabaseObject
        Inherits [Object]
        Implements IDatabaseObjectCommonProperties

        Private Const CLASS_NAME As String = "SQL2k.Objects.DatabaseObject"

        Public Property Name() As String Implements IDatabaseObjectCommonProperties.Name
            Get
                Name = m_szName
            End Get
            Set(ByVal Value As String)
                m_szName = Value
            End Set
        End Property
        Public Property Owner() As String Implements IDatabaseObjectCommonProperties.Owner
            Get
                Owner = m_szOwner
            End Get
            Set(ByVal Value As String)
                m_szOwner = Value
            End Set
        End Property

        ''' <summary>
        ''' Both fields stay Nothing until a constructor or caller sets them.
        ''' </summary>
        Private m_szName, m_szOwner As String

        Public Sub New(ByVal objDBManager As DBManager)
            MyBase.New(objDBManager)
        End Sub

        ''' <summary>
        ''' Used when DBManager is set later, as the DataType XML constructor does during
        ''' deserialization.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
