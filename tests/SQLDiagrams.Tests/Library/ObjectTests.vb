' Tests each SQL2k object wrapper against a live Shop database reached through
' LibraryServer.Connect. Each test builds one object from its name and owner, then checks its
' field strings, its relationships as flattened by LibraryServer.Describe, and its creation
' script. Several tests view the same link from both ends, so a change to one object kind's
' relationship query can break the tests for its neighbours. The class is in the xUnit "Library"
' collection, so it never runs in parallel with the other Library classes.
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k
Imports SQLDiagrams_Class_Library.Database.Servers.SQL2k.Objects

Namespace Library

    ''' <summary>
    ''' Each object kind's fields (the rows of its shape), relationships and script, against the
    ''' Shop database. Relationship lines read type/stereotype/direction/multiplicity then the
    ''' related object: type 1 constraint, 2 depends, 3 executes, 4 fires; direction 2 towards the
    ''' related object, 3 from it; shape type 0 table, 1 view, 2 procedure, 3 function, 4 trigger,
    ''' 6 data type, 7 rule.
    ''' </summary>
    <Collection("Library")>
    Public Class ObjectTests

        <Fact>
        Public Sub Table_FieldsKeysAndDependents()
            Dim objTable As New Table(LibraryServer.Connect(), "Orders", "dbo")
            ' GetFields gives plain strings, so Cast only retypes them; key columns get a [PK] or
            ' [FK] suffix, and the assertion also fixes the order in which they are returned.
            Assert.Equal({"OrderID int(4) [PK]", "CustomerID int(4) [FK]", "Total money(8)"}, objTable.GetFields().Cast(Of String)().ToArray())
            ' The foreign key (enabled, one to many), then the view, function and the AFTER INSERT, UPDATE trigger (8 + 4 + 2).
            Assert.Equal({"1/64/2/2 dbo.Customers(0)", "2/0/3/1 dbo.fnOrderCount(3)", "4/14/3/1 dbo.trOrders(4)", "2/0/3/1 dbo.vOrders(1)"},
                         LibraryServer.Describe(objTable.GetRelationships()).OrderBy(Function(s) s.Substring(s.IndexOf(" "))).ToArray())
            ' Only checks that the text appears somewhere, unlike the StartsWith checks for the
            ' other kinds.
            Assert.Contains("CREATE TABLE", objTable.GetSQLScript())

            ' Seen from the referenced table, the same key comes in (direction 3).
            Assert.Equal({"1/64/3/2 dbo.Orders(0)"}, LibraryServer.Describe(New Table(LibraryServer.Connect(), "Customers", "dbo").GetRelationships()).Where(Function(s) s.StartsWith("1/")).ToArray())
        End Sub

        <Fact>
        Public Sub View_ColumnsTablesAndProcedure()
            Dim objView As New View(LibraryServer.Connect(), "vOrders", "dbo")
            ' View columns carry no key suffix, even though OrderID is the key of Orders.
            Assert.Equal({"OrderID int(4)", "Name varchar(50)"}, objView.GetFields().Cast(Of String)().ToArray())
            ' Sorting on the text after the first space orders by related object and ignores the
            ' codes, so Customers, Orders and pOrders are compared regardless of the order the
            ' query returns them; pOrders comes in (direction 3) because the procedure reads this
            ' view.
            Assert.Equal({"2/0/2/1 dbo.Customers(0)", "2/0/2/1 dbo.Orders(0)", "2/0/3/1 dbo.pOrders(2)"},
                         LibraryServer.Describe(objView.GetRelationships()).OrderBy(Function(s) s.Substring(s.IndexOf(" "))).ToArray())
            Assert.StartsWith("CREATE VIEW dbo.vOrders", objView.GetSQLScript())
        End Sub

        <Fact>
        Public Sub StoredProcedure_ParametersAndWhatItUses()
            Dim objProcedure As New StoredProcedure(LibraryServer.Connect(), "pOrders", "dbo")
            ' Parameters keep declaration order, and output parameters end in " OUTPUT".
            Assert.Equal({"@CustomerID int(4)", "@Count int(4) OUTPUT"}, objProcedure.GetFields().Cast(Of String)().ToArray())
            ' The executes link to fnOrderCount (type 3) points outwards here and appears reversed
            ' as "3/0/3/1 dbo.pOrders(2)" in the function test.
            Assert.Equal({"3/0/2/1 dbo.fnOrderCount(3)", "2/0/2/1 dbo.vOrders(1)"},
                         LibraryServer.Describe(objProcedure.GetRelationships()).OrderBy(Function(s) s.Substring(s.IndexOf(" "))).ToArray())
            Assert.StartsWith("CREATE PROCEDURE dbo.pOrders", objProcedure.GetSQLScript())
        End Sub

        <Fact>
        Public Sub Function_ParametersTableAndCaller()
            Dim objFunction As New [Function](LibraryServer.Connect(), "fnOrderCount", "dbo")
            Assert.Equal({"@CustomerID int(4)"}, objFunction.GetFields().Cast(Of String)().ToArray())
            Assert.Equal({"2/0/2/1 dbo.Orders(0)", "3/0/3/1 dbo.pOrders(2)"},
                         LibraryServer.Describe(objFunction.GetRelationships()).OrderBy(Function(s) s.Substring(s.IndexOf(" "))).ToArray())
            Assert.StartsWith("CREATE FUNCTION dbo.fnOrderCount", objFunction.GetSQLScript())
        End Sub

        <Fact>
        Public Sub Trigger_TablesWithItsFiringStereotype()
            Dim objTrigger As New Trigger(LibraryServer.Connect(), "trOrders", "dbo")
            ' A trigger has no fields to show.
            Assert.Empty(objTrigger.GetFields())
            ' Unsorted, so the wrapper's own order is asserted: the fires link to its table first,
            ' then the table it reads; both carry stereotype 14, as the table sees the trigger.
            Assert.Equal({"4/14/2/1 dbo.Orders(0)", "2/14/2/1 dbo.Customers(0)"}, LibraryServer.Describe(objTrigger.GetRelationships()))
            Assert.StartsWith("CREATE TRIGGER dbo.trOrders", objTrigger.GetSQLScript())
        End Sub

        <Fact>
        Public Sub DataType_RuleAndTablesUsingIt()
            Dim objDataType As New DataType(LibraryServer.Connect(), "Phone", "dbo")
            Assert.Empty(objDataType.GetFields())
            ' The data type points out to its rule and is pointed at by the table that uses it.
            Assert.Equal({"2/0/2/1 dbo.rPhone(7)", "2/0/3/1 dbo.Customers(0)"}, LibraryServer.Describe(objDataType.GetRelationships()))
            Assert.Contains("Phone", objDataType.GetSQLScript())
        End Sub

        <Fact>
        Public Sub Rule_DataTypeAndTablesBoundToIt()
            Dim objRule As New Rule(LibraryServer.Connect(), "rPhone", "dbo")
            Assert.Empty(objRule.GetFields())
            ' The mirror of the data type test: Phone now comes in (direction 3).
            Assert.Equal({"2/0/3/1 dbo.Phone(6)", "2/0/3/1 dbo.Customers(0)"}, LibraryServer.Describe(objRule.GetRelationships()))
            Assert.StartsWith("CREATE RULE dbo.rPhone", objRule.GetSQLScript())
        End Sub

        <Fact>
        Public Sub Default_OnlyTheColumnsBoundToIt()
            Dim objDefault As New [Default](LibraryServer.Connect(), "dZero", "dbo")
            Assert.Empty(objDefault.GetFields())
            ' A default links only to the table whose column is bound to it.
            Assert.Equal({"2/0/3/1 dbo.Orders(0)"}, LibraryServer.Describe(objDefault.GetRelationships()))
            Assert.StartsWith("CREATE DEFAULT dbo.dZero", objDefault.GetSQLScript())
        End Sub

    End Class

End Namespace
