' Lists the diagram kinds and the contracts behind them. A resolver turns stored identifiers
' (server type, server and database names, and object type, name and owner) back into a provider
' or Server found under a tree root. Every provider reports its server and database names. A
' relationships provider adds relationship rows, fields, a SQL script and an XML form that
' CreateTagObjectFromXML can turn back into an object.
Namespace Diagrams
    Public Enum DIAGRAM_TYPE
        RELATIONSHIPS = 1
        DATA_MODEL = 2
        STOREDPROCEDURE_FLOW = 3
        ''' <summary>
        ''' ERM is an alias with the value 1, so it compares equal to RELATIONSHIPS.
        ''' </summary>
        ERM = RELATIONSHIPS
    End Enum
#Region "IDiagramResolver"
    ''' <summary>
    ''' DataType's XML constructor relies on ResolveServer to reattach a deserialized object to its
    ''' server.
    ''' </summary>
    Public Interface IDiagramResolver

        '// ResolveToDiagramProvider
        Function ResolveToDiagramProvider(ByVal objTreeRootNode As Infragistics.Win.UltraWinTree.UltraTreeNode, _
            ByVal enmServerType As SQLDiagrams_Class_Library.Database.Servers.SERVER_TYPE, _
            ByVal szServerName As String, _
            ByVal szDatabaseName As String, _
            ByVal enmObjectType As Diagrams.ERM.RelationshipsShape.RELATIONSHIPS_SHAPE_TYPE, _
            ByVal szObjectName As String, _
            ByVal szObjectOwner As String) As IDiagramProvider

        '// ResolvetoServer()
        Function ResolveServer(ByVal objTreeRootNode As Infragistics.Win.UltraWinTree.UltraTreeNode, _
            ByVal enmServerType As SQLDiagrams_Class_Library.Database.Servers.SERVER_TYPE, _
            ByVal szServerName As String, _
            ByVal szDatabaseName As String) As SQLDiagrams_Class_Library.Database.Servers.Server

        '// CreateTagObjectFromXML()
        Function CreateTagObjectFromXML(ByVal szTagType As String, _
            ByVal szXML As String, _
            ByVal objRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode) As IRelationshipsDiagramProvider

    End Interface
#End Region

#Region "IDiagramProvider"
    Public Interface IDiagramProvider

        ReadOnly Property DatabaseName() As String
        ReadOnly Property ServerName() As String

    End Interface
#End Region

#Region "IRelationshipsDiagramProvider"
    ''' <summary>
    ''' SerializeToXML output is meant to be read back through the XML path, as DataType does with
    ''' its own attributes.
    ''' </summary>
    Public Interface IRelationshipsDiagramProvider
        Inherits IDiagramProvider

        '// GetRelationships()
        Function GetRelationships() As dsRelationshipsResultset

        '// SerializeToXML()
        Function SerializeToXML() As String

        '// GetFields()
        Function GetFields() As Collection

        '// GetSQLScript()
        Function GetSQLScript() As String

    End Interface
#End Region

End Namespace
