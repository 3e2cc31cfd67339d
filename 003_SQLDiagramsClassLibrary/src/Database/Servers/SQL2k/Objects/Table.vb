' Represents one database table reached through SQLDMO and lets the diagramming layer query it. A
' Table is built either from a DBManager with a name and owner, or from the XML that
' SerializeToXML writes, where DeSerialize reads the same five attributes back and resolves the
' server connection through the tree. The DBManager held by the base class serves every query.
' GetRelationships asks it for keys, referencing keys and dependencies and turns them into linked
' Relationship, ObjectA and ObjectB rows, while GetFields turns the column list into display
' strings. The constructors and the query and serialization methods catch failures and report them
' through ErrorHandlerHelper.RaiseError.
Option Explicit On

Imports System.Xml
Imports Infragistics.Win.UltraWinTree
Imports SQLDMO
Imports SQLDiagrams_Class_Library.GUI
Imports SQLDiagrams_Class_Library.Diagrams
Imports SQLDiagrams_Class_Library.Diagrams.ERM
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k.DBManager

Namespace Database.Servers.SQL2k.Objects

  ''' <summary>
  ''' The table is identified only by the Name and Owner kept in the base class plus its DBManager,
  ''' and this class keeps no column or key data of its own, so each GetRelationships or GetFields
  ''' call queries the server again.
  ''' </summary>
  Public Class Table
    Inherits DatabaseObject
    Implements ITreeViewNodeContainable
    Implements IRelationshipsDiagramProvider


#Region " Constants "
    ' ===================================================================
    '   Constants
    '       Local to this class
    ' ===================================================================

    Private Const CLASS_NAME As String = "SQL2k.Objects.Table"

#End Region


#Region " ITreeViewNodeContainable Implementation "
    ' ===================================================================
    '   NodeType Property
    '       
    ' ===================================================================
    Public Property NodeType() As Integer Implements ITreeViewNodeContainable.NodeType
      Get
        ' The getter always returns 8 and the setter discards its value, so every Table reports
        ' the same node type whatever a caller assigns.
        Return 8
      End Get
      Set(ByVal Value As Integer)
      End Set
    End Property

#End Region

#Region " Constructor/Destructor "
    ' ===================================================================
    '   New
    '   Constructor/Destructor
    '       instantiates an instance of a table
    ' ===================================================================
    Public Sub New(ByVal objDBManager As DBManager, _
                   ByVal szName As String, _
                   ByVal szOwner As String)
      ' VB requires the base constructor call to be the first statement of a constructor, so it
      ' cannot sit inside the Try; a failure there reaches the caller without going through
      ' RaiseError.
      MyBase.New(objDBManager)
      Try
        ' Name and Owner are passed as a pair to every DBManager lookup in this class (keys,
        ' columns, dependencies, script), so together they are what locates the table on the
        ' server.
        Me.Name = szName
        Me.Owner = szOwner
      Catch
        ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "")
      End Try
    End Sub
    ' ===================================================================
    '   New
    '   Constructor/Destructor
    '       instantiates an instance of a table w/ XML
    ' ===================================================================
    Public Sub New(ByVal szXML As String, _
                   ByVal objRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode)
      ' This constructor has no MyBase.New call, so the base class's parameterless constructor
      ' runs first, and the DBManager is only filled in by DeSerialize; if deserialization fails,
      ' DBManager keeps whatever that constructor left.
      Try
        DeSerialize(szXML, objRootTreeNode)
      Catch
        ErrorHandlerHelper.RaiseError(CLASS_NAME, "New", "XML version")
      End Try
    End Sub
    ' ===================================================================
    '   DeSerialize
    '   Constructor/Destructor
    '       instantiates an instance of a table w/ XML
    ' ===================================================================
    Private Sub DeSerialize(ByVal szXML As String, _
                            ByVal objRootTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode)
      Dim objXMLNode As XmlNode
      Dim objXMLDoc As New XmlDocument
      ' The resolver is created before the Try so the Finally can always dispose it, whether
      ' resolution succeeds or not.
      Dim objResolver As New DiagramResolver

      Try
        ' LoadXml throws on malformed text, which lands in the Catch with the whole XML string
        ' passed along as the error detail.
        objXMLDoc.LoadXml(szXML)
        ' The //Table path matches the first Table element at any depth, so the string may be just
        ' the element SerializeToXML produces or a larger document that contains it; if no Table
        ' element exists, objXMLNode is Nothing and the next line throws into the Catch.
        objXMLNode = objXMLDoc.SelectSingleNode("//Table")
        ' Each attribute is read through GetNamedItem(...).InnerText; a missing attribute makes
        ' GetNamedItem return Nothing and the InnerText access throw, so all five attributes
        ' written by SerializeToXML are required here.
        Me.Name = objXMLNode.Attributes.GetNamedItem("Name").InnerText
        Me.Owner = objXMLNode.Attributes.GetNamedItem("Owner").InnerText
        ' ServerType comes back as integer text, because SerializeToXML writes CInt of the enum,
        ' and is converted with CInt; a non-numeric value throws into the Catch. The resolver
        ' combines the root tree node with server type, server name and database to supply the
        ' DBManager that every later query uses.
        Me.DBManager = objResolver.ResolveServer(objRootTreeNode, _
                                                 CInt(objXMLNode.Attributes.GetNamedItem("ServerType").InnerText), _
                                                 objXMLNode.Attributes.GetNamedItem("ServerName").InnerText, _
                                                 objXMLNode.Attributes.GetNamedItem("Database").InnerText)
      Catch
        ErrorHandlerHelper.RaiseError(CLASS_NAME, "DeSerialize", szXML)
      Finally
        objXMLNode = Nothing
        objXMLDoc = Nothing
        ' Dispose is reached on success and failure alike, and objResolver is never Nothing here
        ' because it was created with its declaration.
        objResolver.Dispose()
      End Try

    End Sub
#End Region
    ' ===================================================================
    '   TreeView_Populate
    '       Tables do not implement this
    ' ===================================================================
    Public Sub TreeView_Populate(ByRef objNode As UltraTreeNode) Implements GUI.ITreeViewNodeContainable.TreeView_Populate
    End Sub

#Region " Database Properties "
    ' ===================================================================
    '   DatabaseName()
    '       name of the database holding this table
    ' ===================================================================
    Public ReadOnly Property DatabaseName() As String Implements IDiagramProvider.DatabaseName
      Get
        ' Read live from DBManager on each access rather than stored on the table, so it follows
        ' DBManager if DeSerialize replaces it.
        Return MyBase.DBManager.DatabaseName
      End Get
    End Property
    ' ===================================================================
    '   ServerName()
    '       name of the server holding this table
    ' ===================================================================
    Public ReadOnly Property ServerName() As String Implements IDiagramProvider.ServerName
      Get
        ' Same delegation as DatabaseName; GetRelationships writes these same DBManager values
        ' into every ObjectA and ObjectB row it adds.
        Return MyBase.DBManager.ServerName
      End Get
    End Property

#End Region

    ' *************************************************************************************************
    '   SQLDMO Proxy Routines
    ' *************************************************************************************************

    ' ===================================================================
    '   GetSQLScript Method
    '       Wraps the DBManager with an instance-level object
    ' ===================================================================
    Public Function GetSQLScript() As String Implements Diagrams.IRelationshipsDiagramProvider.GetSQLScript
      Try
        ' The table is named by Name and Owner with the DBOBJECT_TABLE type, and the two True
        ' flags and the trailing 0 are passed straight through to GetObjectTSQLScript. The result
        ' is set by assigning to the function name, so if the call throws, that assignment never
        ' happens.
        GetSQLScript = MyBase.DBManager.GetObjectTSQLScript(MyBase.Name, _
                                                            MyBase.Owner, _
                                                            SQLDiagrams_Class_Library.Database.Servers.SQL2k.DBManager.DBOBJECT_TYPE.DBOBJECT_TABLE, True, True, 0)
      Catch
        ErrorHandlerHelper.RaiseError(MyBase.Name, "GetSQLScript", "")
      End Try
    End Function

    ' *************************************************************************************************
    '  IRelationshipsDiagramProvider implementation
    ' *************************************************************************************************

    ' ================================================================
    '   GetRelationships Method
    '       IRelationshipsDiagramProvider interface implementation
    ' ================================================================
    Public Function GetRelationships() As dsRelationshipsResultset Implements Diagrams.IRelationshipsDiagramProvider.GetRelationships
      ' enmRelationship is only filled by the MapSQLDMOObjectTypeToRelationshipTypes calls in
      ' passes 3 and 4, which receive it and enmStereotype as their last two arguments; nothing
      ' else in this method assigns it.
      Dim enmRelationship As RelationshipsLine.RELATIONSHIP_TYPE
      Dim enmStereotype As RelationshipsLine.STEREOTYPE_TYPE
      Dim enmMultiplicity As RelationshipsLine.MULTIPLICITY_TYPE

      Dim objDependencies As SQLDMO.QueryResults2
      Dim objTriggerType As SQLDMO.QueryResults2
      Dim objResultset As dsRelationshipsResultset
      Dim objRelationshipRow As dsRelationshipsResultset.RelationshipRow
      ' These counters and the split position are shared by all four passes, and each pass sets
      ' them again before reading them.
      Dim intRow, intRows As Integer
      Dim intEndOfSchemaPosition As Integer
      Dim szSchemaName, szObjectName As String
      Dim i As Integer

      Dim objExtendedConstraintInfo As ConstraintExtendedInformation
      ' Keys for this table
      Dim objTableKey As SQLDMO.Key
      Dim objTableKeys As SQLDMO.Keys
      ' Referencing keys
      Dim objReferencingKeys As SQLDMO.QueryResults2

      Try
        ' One result set collects all four passes. Each relationship is one Relationship row that
        ' is linked to one ObjectA row, always this table, and to at most one ObjectB row for the
        ' other end.
        objResultset = New dsRelationshipsResultset
        MyBase.DBManager.UserDefinedDatatype_GetDependencies("", "", SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents)

        ' Obtain the Keys collection for this table
        '
        ' Note: we only want to get relationships for FK keys
        '       Keys are either unique keys, primary keys or foreign keys.
        ' *******************************************************************
        objTableKeys = MyBase.DBManager.Table_GetKeys(MyBase.Name, MyBase.Owner)
        ' Table_GetKeys may return Nothing, in which case pass 1 adds nothing and the method moves
        ' straight on to the referencing keys.
        If Not IsNothing(objTableKeys) Then
          ' *******************************************************************
          ' Iterate through the keys collection
          ' *******************************************************************
          For Each objTableKey In objTableKeys

            ' *******************************************************************
            ' Iterate through each table's key columns
            ' *******************************************************************
            With objTableKey
              ' The column loop only makes the body run once per foreign key. Non-foreign keys do
              ' nothing on every column, and a foreign key exits after its first column, so a
              ' three-column FK still yields one relationship and a key with zero columns yields
              ' none.
              For i = 1 To .KeyColumns.Count
                ' *******************************************************************
                ' Only deal with FK constraints
                ' *******************************************************************
                If .Type = SQLDMO_KEY_TYPE.SQLDMOKey_Foreign Then
                  ' *******************************************************************
                  ' Test if this constraint is enforced
                  ' *******************************************************************
                  objExtendedConstraintInfo = MyBase.DBManager.Constraint_GetExtendedInformation(MyBase.Name, _
                                                                                                MyBase.Owner, _
                                                                                                objTableKey.Name)
                  ' In this pass only Enabled decides the stereotype; pass 2 also treats a result
                  ' with no Keys as enforced.
                  If objExtendedConstraintInfo.Enabled Then
                    enmStereotype = RelationshipsLine.STEREOTYPE_TYPE.CONSTRAINT_FK
                  Else
                    enmStereotype = RelationshipsLine.STEREOTYPE_TYPE.CONSTRAINT_UNENFORCED_FK
                  End If

                  ' *******************************************************************
                  ' Test if this constraint is 1:1 or 1:M
                  ' *******************************************************************
                  If objExtendedConstraintInfo.IsOneToOne Then
                    enmMultiplicity = RelationshipsLine.MULTIPLICITY_TYPE.ONE_TO_ONE
                  Else
                    enmMultiplicity = RelationshipsLine.MULTIPLICITY_TYPE.ONE_TO_MANY
                  End If

                  ' *******************************************************************
                  '   Add the dsRelatioshipData
                  '   Assemble the Relationships row (A->b)
                  ' *******************************************************************
                  objRelationshipRow = objResultset.Relationship.AddRelationshipRow(.Name, _
                                                                                    1, _
                                                                                    enmStereotype, _
                                                                                    2, _
                                                                                    enmMultiplicity)

                  ' *******************************************************************
                  '   Add the dsRelationshipsData Object A row info
                  ' *******************************************************************
                  objResultset.ObjectA.AddObjectARow(MyBase.Name, MyBase.Owner, _
                                                     0, _
                                                     MyBase.DBManager.ServerName, MyBase.DBManager.ServerType, MyBase.DBManager.DatabaseName, _
                                                     objRelationshipRow)

                  ' *******************************************************************
                  '   Add the dsRelationshipsData Object B row info
                  ' *******************************************************************
                  intEndOfSchemaPosition = objTableKey.ReferencedTable.IndexOf(".") ' owner.name 

                  ' ReferencedTable is expected in the form [owner].[name]. When it has no dot, or
                  ' starts with one, no ObjectB row is added, and this relationship keeps only its
                  ' Relationship and ObjectA rows.
                  If intEndOfSchemaPosition > 0 Then
                    ' For "[dbo].[Orders]" the dot is at index 5, so the owner is Substring(1, 3)
                    ' = "dbo" and the name is Substring(7, 14 - 5 - 3 = 6) = "Orders". Each part
                    ' loses exactly one bracket on each side, and the split happens at the first
                    ' dot.
                    szSchemaName = objTableKey.ReferencedTable.Substring(1, intEndOfSchemaPosition - 2)
                    szObjectName = objTableKey.ReferencedTable.Substring(intEndOfSchemaPosition + 2, objTableKey.ReferencedTable.Length - intEndOfSchemaPosition - 3)

                    objResultset.ObjectB.AddObjectBRow(szObjectName, szSchemaName, _
                                                       0, _
                                                       MyBase.DBManager.ServerName, MyBase.DBManager.ServerType, MyBase.DBManager.DatabaseName, _
                                                       objRelationshipRow)

                  End If

                  ' Leaves the column loop once this FK has been recorded, so the key is not added
                  ' again for each of its remaining columns.
                  Exit For

                End If

              Next
            End With
          Next
        End If

        ' -------------------------------------------------------------------
        ' 2. Add referencing keys FK1 or FK2
        ' -------------------------------------------------------------------
        ' *******************************************************************
        '   Obtain referencing keys
        '   returns: constraint name, table owner, table name
        ' *******************************************************************
        objReferencingKeys = MyBase.DBManager.Table_GetReferencingKeys(MyBase.Name, MyBase.Owner)
        ' Each row of the referencing-keys result holds the referencing table as [owner].[name] in
        ' column 1 and the constraint name in column 2, and rows are numbered from 1. These
        ' relationships pass 3 as the fourth AddRelationshipRow argument where pass 1 passed 2.
        ' Across all four passes, 2 is used where this table points at the other object and 3
        ' where the other object points at this table.
        If Not IsNothing(objReferencingKeys) Then
          ' Go through the results
          intRows = objReferencingKeys.Rows
          For intRow = 1 To intRows
            With objReferencingKeys
              ' *******************************************************************
              ' Test if this constraint is enforced
              ' *******************************************************************
              szObjectName = .GetColumnString(intRow, 1)
              intEndOfSchemaPosition = szObjectName.IndexOf(".")
              ' The extended information is looked up on the referencing table, which owns the
              ' constraint, with its name and owner cut from column 1 using the same bracket
              ' arithmetic as pass 1. There is no dot check here: with no dot, IndexOf gives -1,
              ' Substring receives a negative length and throws, and the whole method ends in the
              ' Catch.
              objExtendedConstraintInfo = MyBase.DBManager.Constraint_GetExtendedInformation(szObjectName.Substring(intEndOfSchemaPosition + 2, szObjectName.Length - intEndOfSchemaPosition - 3), szObjectName.Substring(1, intEndOfSchemaPosition - 2), _
                                                                                             .GetColumnString(intRow, 2))

              ' A result with no Keys collection counts as an enforced FK here, so only a
              ' constraint that has keys and is disabled becomes CONSTRAINT_UNENFORCED_FK.
              If objExtendedConstraintInfo.Enabled OrElse IsNothing(objExtendedConstraintInfo.Keys) Then
                enmStereotype = RelationshipsLine.STEREOTYPE_TYPE.CONSTRAINT_FK
              Else
                enmStereotype = RelationshipsLine.STEREOTYPE_TYPE.CONSTRAINT_UNENFORCED_FK
              End If

              ' *******************************************************************
              ' Test if this constraint is 1:1 or 1:M
              ' *******************************************************************
              If objExtendedConstraintInfo.IsOneToOne Then
                enmMultiplicity = RelationshipsLine.MULTIPLICITY_TYPE.ONE_TO_ONE
              Else
                enmMultiplicity = RelationshipsLine.MULTIPLICITY_TYPE.ONE_TO_MANY
              End If

              ' *******************************************************************
              '   Add the Relatioship Row
              ' *******************************************************************
              objRelationshipRow = objResultset.Relationship.AddRelationshipRow(.GetColumnString(intRow, 2), _
                                                                                1, _
                                                                                enmStereotype, _
                                                                                3, _
                                                                                enmMultiplicity)

              ' *******************************************************************
              '   Add the dsRelationshipsData Object A row info
              ' *******************************************************************
              objResultset.ObjectA.AddObjectARow(MyBase.Name, MyBase.Owner, _
                                                 0, _
                                                 MyBase.DBManager.ServerName, MyBase.DBManager.ServerType, MyBase.DBManager.DatabaseName, _
                                                 objRelationshipRow)

              ' *******************************************************************
              '   Add the dsRelationshipsData Object B row info
              ' *******************************************************************
              szObjectName = .GetColumnString(intRow, 1)
              ' Column 1 is read again and re-split, this time behind a dot check, so ObjectB
              ' receives the bare name and owner; a name with no dot gets no ObjectB row.
              intEndOfSchemaPosition = szObjectName.IndexOf(".")
              If intEndOfSchemaPosition > 0 Then
                szSchemaName = szObjectName.Substring(1, intEndOfSchemaPosition - 2)
                szObjectName = szObjectName.Substring(intEndOfSchemaPosition + 2, szObjectName.Length - intEndOfSchemaPosition - 3)

                objResultset.ObjectB.AddObjectBRow(szObjectName, szSchemaName, _
                                                   0, _
                                                   MyBase.DBManager.ServerName, MyBase.DBManager.ServerType, MyBase.DBManager.DatabaseName, _
                                                   objRelationshipRow)

              End If

            End With
          Next
        End If

        ' -------------------------------------------------------------------
        ' 3.  Get Dependencies of .this. table
        ' -------------------------------------------------------------------
        objDependencies = CType(MyBase.DBManager.Table_GetDependencies(MyBase.Name, MyBase.Owner, SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents), _
                                SQLDMO.QueryResults2)
        ' Parents are the objects this table depends on. Column 1 holds the SQLDMO object type,
        ' column 2 the object name and column 3 its owner, the same name-then-owner order that
        ' AddObjectBRow and the mapping call take.
        If Not IsNothing(objDependencies) Then
          ' Go through the results
          intRows = objDependencies.Rows
          ' Each admitted row becomes one Relationship row with an empty name, the mapped
          ' relationship type and stereotype, 2 in the same position as pass 1, and a fixed 1
          ' where the key passes put the multiplicity. It also gets an ObjectA row for this table
          ' and an ObjectB row whose shape type comes from
          ' MapSQLDMOObjectTypeToRelationshipsShapeType.
          For intRow = 1 To intRows
            ' The filter drops rows typed as user tables, whose links already came from the key
            ' collections in passes 1 and 2; any other type, system tables included, goes on. The
            ' mapping call gets this table first and the dependency second.
            With objDependencies
              '   Exclude special cases
              If CInt(.GetColumnBigInt(intRow, 1)) <> SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_UserTable OrElse CInt(.GetColumnBigInt(intRow, 1)) = SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_SystemTable Then
                ' *******************************************************************
                '   Map the determined object types
                ' *******************************************************************
                MyBase.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(SQLDMO_OBJECT_TYPE.SQLDMOObj_UserTable, CType(.GetColumnBigInt(intRow, 1), SQLDMO.SQLDMO_OBJECT_TYPE), _
                                                                        MyBase.Name, MyBase.Owner, _
                                                                        .GetColumnString(intRow, 2), .GetColumnString(intRow, 3), _
                                                                        MyBase.DBManager, _
                                                                        enmRelationship, enmStereotype)

                ' *******************************************************************
                '   If this object is a trigger, get the specifics
                ' *******************************************************************
                If CType(.GetColumnBigInt(intRow, 1), SQLDMO_OBJECT_TYPE) = SQLDMO_OBJECT_TYPE.SQLDMOObj_Trigger Then
                  ' Initialize the stereotype
                  enmStereotype = RelationshipsLine.STEREOTYPE_TYPE.NONE

                  ' First, get the information regarding the trigger
                  objTriggerType = MyBase.DBManager.Trigger_GetType(.GetColumnString(intRow, 2), .GetColumnString(intRow, 3))

                  ' Test for a valid result
                  If Not IsNothing(objTriggerType) Then
                    ' Only row 1 of the trigger query is read. Each true column adds its own power
                    ' of two to NONE: column 2 adds 1, column 1 adds 2, column 3 adds 4, column 4
                    ' adds 8 and column 5 adds 16, so the flags combine without clashing. For
                    ' example, columns 2 and 3 true give NONE + 5. For triggers this replaces the
                    ' stereotype the mapping call returned.
                    With objTriggerType
                      ' Assign the stereotype based on the values
                      If .GetColumnBool(1, 2) = True Then enmStereotype += 1
                      If .GetColumnBool(1, 4) = True Then enmStereotype += 8
                      If .GetColumnBool(1, 3) = True Then enmStereotype += 4
                      If .GetColumnBool(1, 5) = True Then enmStereotype += 16
                      If .GetColumnBool(1, 1) = True Then enmStereotype += 2
                    End With
                  End If
                  objTriggerType = Nothing

                End If

                ' *******************************************************************
                '   Add the Relatioship Row
                ' *******************************************************************
                objRelationshipRow = objResultset.Relationship.AddRelationshipRow("", _
                                                                                  enmRelationship, _
                                                                                  enmStereotype, _
                                                                                  2, _
                                                                                  1)
                ' *******************************************************************
                '   Add an Object A reference
                ' *******************************************************************
                objResultset.ObjectA.AddObjectARow(MyBase.Name, MyBase.Owner, _
                                                   0, _
                                                   MyBase.DBManager.ServerName, MyBase.DBManager.ServerType, MyBase.DBManager.DatabaseName, _
                                                   objRelationshipRow)
                ' *******************************************************************
                '   Add an Object B reference
                '   Depends on if this is an output reference or a reference to 
                ' *******************************************************************
                ' Is this a relationship which is an output or input
                objResultset.ObjectB.AddObjectBRow(.GetColumnString(intRow, 2), .GetColumnString(intRow, 3), _
                                                   CInt(MyBase.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(.GetColumnBigInt(intRow, 1), SQLDMO.SQLDMO_OBJECT_TYPE))), _
                                                   MyBase.DBManager.ServerName, MyBase.DBManager.ServerType, MyBase.DBManager.DatabaseName, _
                                                   objRelationshipRow)

              End If
            End With
          Next

        End If

        ' -------------------------------------------------------------------
        ' 4.  Get Dependencies which are NOT tables which reference .this. table.
        ' -------------------------------------------------------------------
        objDependencies = CType(MyBase.DBManager.Table_GetDependencies(MyBase.Name, MyBase.Owner, SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children), _
                                SQLDMO.QueryResults2)
        ' Children are the objects that depend on this table. Table rows are filtered the same way
        ' as in pass 3, and each admitted row again yields one Relationship, ObjectA and ObjectB
        ' row.
        If Not IsNothing(objDependencies) Then
          ' Go through the results
          intRows = objDependencies.Rows
          ' The mapping call here takes the same arguments as in pass 3 with the two ends swapped,
          ' the dependent object first and this table second, and the relationship row uses 3
          ' instead of 2. The ObjectB shape type reads column 1 with GetColumnString and converts
          ' the text to the object type enum, which needs that column to hold numeric text.
          For intRow = 1 To intRows
            With objDependencies
              ' *******************************************************************
              '   Exclude special cases
              '   - .this. table
              '   - references to referential-integrity based foreign keys (get them in next loop below)
              ' *******************************************************************
              If CInt(.GetColumnBigInt(intRow, 1)) <> SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_UserTable OrElse CInt(.GetColumnBigInt(intRow, 1)) = SQLDMO.SQLDMO_OBJECT_TYPE.SQLDMOObj_SystemTable Then
                ' *******************************************************************
                '   Map the determined object types
                ' *******************************************************************
                MyBase.DBManager.MapSQLDMOObjectTypeToRelationshipTypes(CType(.GetColumnBigInt(intRow, 1), SQLDMO.SQLDMO_OBJECT_TYPE), SQLDMO_OBJECT_TYPE.SQLDMOObj_UserTable, _
                                                                        .GetColumnString(intRow, 2), .GetColumnString(intRow, 3), _
                                                                        MyBase.Name, MyBase.Owner, _
                                                                        MyBase.DBManager, _
                                                                        enmRelationship, enmStereotype)

                ' *******************************************************************
                '   If this object is a trigger, get the specifics
                ' *******************************************************************
                If CType(.GetColumnBigInt(intRow, 1), SQLDMO_OBJECT_TYPE) = SQLDMO_OBJECT_TYPE.SQLDMOObj_Trigger Then
                  ' Initialize the stereotype
                  enmStereotype = RelationshipsLine.STEREOTYPE_TYPE.NONE

                  ' First, get the information regarding the trigger
                  objTriggerType = MyBase.DBManager.Trigger_GetType(.GetColumnString(intRow, 2), .GetColumnString(intRow, 3))

                  ' Test for a valid result
                  If Not IsNothing(objTriggerType) Then
                    ' Same flag arithmetic as in pass 3, again read from row 1 only and again
                    ' replacing the mapped stereotype for triggers.
                    With objTriggerType
                      ' Assign the stereotype based on the values
                      If .GetColumnBool(1, 2) = True Then enmStereotype += 1
                      If .GetColumnBool(1, 4) = True Then enmStereotype += 8
                      If .GetColumnBool(1, 3) = True Then enmStereotype += 4
                      If .GetColumnBool(1, 5) = True Then enmStereotype += 16
                      If .GetColumnBool(1, 1) = True Then enmStereotype += 2
                    End With
                  End If
                  objTriggerType = Nothing

                End If

                ' *******************************************************************
                '   Add the Relatioship Row
                ' *******************************************************************
                objRelationshipRow = objResultset.Relationship.AddRelationshipRow("", _
                                                                                  enmRelationship, _
                                                                                  enmStereotype, _
                                                                                  3, _
                                                                                  1)

                ' *******************************************************************
                '   Add an Object A reference
                ' *******************************************************************
                objResultset.ObjectA.AddObjectARow(MyBase.Name, MyBase.Owner, _
                                                   0, _
                                                   MyBase.DBManager.ServerName, MyBase.DBManager.ServerType, MyBase.DBManager.DatabaseName, _
                                                   objRelationshipRow)
                ' *******************************************************************
                '   Add an Object B reference
                '   Depends on if this is an output reference or a reference to 
                ' *******************************************************************
                ' Is this a relationship which is an output or input
                objResultset.ObjectB.AddObjectBRow(.GetColumnString(intRow, 2), .GetColumnString(intRow, 3), _
                                                   CInt(MyBase.DBManager.MapSQLDMOObjectTypeToRelationshipsShapeType(CType(.GetColumnString(intRow, 1), SQLDMO.SQLDMO_OBJECT_TYPE))), _
                                                   MyBase.DBManager.ServerName, MyBase.DBManager.ServerType, MyBase.DBManager.DatabaseName, _
                                                   objRelationshipRow)
              End If
            End With
          Next
        End If

        ' The result is assigned only after all four passes finish, so a failure in any pass
        ' leaves the partly filled set unreturned. Clearing objResultset in the Finally does not
        ' affect the returned value, which keeps its own reference.
        GetRelationships = objResultset
        ' *****************************************************************************
      Catch
        ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetRelationships", "IRelationshipsDiagramProvider")
      Finally
        objDependencies = Nothing
        objResultset = Nothing
      End Try
    End Function

    ' ================================================================
    '   GetFields Method
    '       IRelationshipsDiagramProvider interface implementation
    ' ================================================================
    Public Function GetFields() As Collection Implements Diagrams.IRelationshipsDiagramProvider.GetFields
      Dim objColumns As SQLDMO.Columns
      Dim objColumn As SQLDMO.Column2
      Dim objKey As SQLDMO.Key
      Dim szReturn As String
      ' The Collection is created with its declaration, outside the Try, so it already exists even
      ' if Table_GetColumns fails.
      Dim objColFields As New Collection

      Try
        ' *******************************************************************
        '   1> Order this table's fields by the column order
        ' *******************************************************************
        objColumns = MyBase.DBManager.Table_GetColumns(MyBase.Name, MyBase.Owner)
        ' Columns are taken in the order Table_GetColumns enumerates them, and each one becomes
        ' one string at the same 1-based position in the Collection.
        For Each objColumn In objColumns
          With objColumn
            ' *******************************************************************
            '   Assemble the return string
            '   By default, Column Name + Column Type (Column Length)
            '   Is the Column in the PK and/or FK?
            ' *******************************************************************
            szReturn = .Name & " " & .Datatype & "(" & CType(.Length, String) & ")"
            ' An int column OrderID of length 4 that is in the primary key and in a foreign key
            ' becomes "OrderID int(4) [PK] [FK]". The length is always shown, even for fixed-size
            ' types, and [PK] always comes before [FK].
            If .InPrimaryKey Then
              szReturn &= " [PK]"
            End If
            ' ListKeys may name several keys for one column; Exit For stops at the first foreign
            ' key, so [FK] appears at most once however many FKs include the column.
            For Each objKey In .ListKeys
              If objKey.Type = SQLDMO_KEY_TYPE.SQLDMOKey_Foreign Then
                szReturn &= " [FK]"
                Exit For
              End If
            Next
            ' No key is given, so duplicate strings are allowed and entries can be reached by
            ' position only.
            objColFields.Add(szReturn, Nothing, Nothing, Nothing)
          End With
          objColumn = Nothing
        Next
        ' *******************************************************************
        '   Return the string values
        ' *******************************************************************
        GetFields = objColFields

        ' *****************************************************************************
      Catch
        ErrorHandlerHelper.RaiseError(CLASS_NAME, "GetFields", "")
      Finally
        objColumns = Nothing
      End Try
    End Function

    ' ================================================================
    '   SerializeToXML
    '       IRelationshipsDiagramProvider interface implementation
    '       creates the XML for this Object type
    ' ================================================================
    Public Function SerializeToXML() As String Implements Diagrams.IRelationshipsDiagramProvider.SerializeToXML
      ' The element is created by the document but never appended to it, and OuterXml still
      ' serializes it on its own, for example <Table Name="Orders" Owner="dbo" ServerType="1"
      ' ServerName="S" Database="D" />.
      Dim objXMLDoc As New XmlDocument
      Dim objXMLElement As XmlElement

      Try
        objXMLElement = objXMLDoc.CreateElement("Table")
        ' SetAttribute escapes quotes, ampersands and angle brackets, so names containing those
        ' characters come back intact when DeSerialize parses the string.
        objXMLElement.SetAttribute("Name", Me.Name)
        objXMLElement.SetAttribute("Owner", Me.Owner)
        ' ServerType is written as integer text because DeSerialize reads it back with CInt. The
        ' five attribute names written here must match the ones DeSerialize looks up, or the round
        ' trip fails there.
        objXMLElement.SetAttribute("ServerType", CStr(CInt(MyBase.DBManager.ServerType)))
        objXMLElement.SetAttribute("ServerName", MyBase.DBManager.ServerName)
        objXMLElement.SetAttribute("Database", MyBase.DBManager.DatabaseName)

        ' Returning from inside the Try still runs the Finally before the caller receives the
        ' string.
        Return objXMLElement.OuterXml
      Catch
        ErrorHandlerHelper.RaiseError(CLASS_NAME, "SerializeToXML", "")
      Finally
        objXMLDoc = Nothing
        objXMLElement = Nothing
      End Try
    End Function


  End Class
End Namespace
