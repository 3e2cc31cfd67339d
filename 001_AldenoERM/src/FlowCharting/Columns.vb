' An ArrayList limited to Column objects that relays each member's ColumnInvalid event and
' announces additions with ColumnAdded. Every single-item Add and Insert path subscribes the
' collection to the column's ColumnInvalid, and AddRange and InsertRange always throw, so no
' column can enter without that wiring. GetXml wraps the concatenated XML of the columns in a
' Columns root, and Deserialize turns each child of that root back into a Column through Add.
Imports System.Xml
Imports System.Text
Imports System.Collections
Imports System.Windows.Forms

Namespace FlowCharting

    'Strongly typed collection of Column objects
    Public Class Columns
        Inherits ArrayList

        ''' <summary>
        ''' Re-raised with the Column that changed as sender, not the collection.
        ''' </summary>
        Public Event ColumnInvalid(ByVal sender As Object)
        Public Event ColumnAdded(ByVal sender As Object)

        'Constructors and Destructors
        Public Sub New()

            MyBase.New()
        End Sub

        Public Sub New(ByVal XML As String)

            Me.Deserialize(XML)

        End Sub

        Public Overrides Function Add(ByVal value As Object) As Integer

            ' Which overload runs depends on the caller's static type; this one rejects any object
            ' that is not a Column.
            If Not TypeOf value Is Column Then Throw New Exception("Object has to be of type Column.")

            Dim objColumn As Column = CType(value, Column)
            Dim intReturn As Integer

            intReturn = MyBase.Add(value)
            ' The handler is attached after the base Add, so the column is already in the list
            ' when ColumnAdded fires.
            AddHandler objColumn.ColumnInvalid, AddressOf Me.Column_ColumnInvalid
            Me.OnColumnAdded(objColumn)

            Return intReturn

        End Function

        Public Overloads Function Add(ByVal Column As Column) As Integer

            Dim intReturn As Integer = MyBase.Add(Column)
            AddHandler Column.ColumnInvalid, AddressOf Me.Column_ColumnInvalid
            Me.OnColumnAdded(Column)

            Return intReturn

        End Function


        Public Overrides Sub AddRange(ByVal c As System.Collections.ICollection)

            ' Range operations are refused outright, so every column passes through Add or Insert
            ' and gets its event handler.
            Throw New Exception("A range cannot be added to the Columns array list.")

        End Sub

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            If Not TypeOf value Is Column Then Throw New Exception("Object has to be of type Column.")

            Dim objColumn As Column = CType(value, Column)
            ' Here ColumnAdded is raised before the base insert, so its handlers do not yet find
            ' the column in the list.
            AddHandler objColumn.ColumnInvalid, AddressOf Me.Column_ColumnInvalid
            Me.OnColumnAdded(objColumn)

            MyBase.Insert(index, value)

        End Sub

        Public Overloads Sub Insert(ByVal index As Integer, ByVal value As Column)

            MyBase.Insert(index, value)
            AddHandler value.ColumnInvalid, AddressOf Me.Column_ColumnInvalid
            Me.OnColumnAdded(value)

        End Sub

        Public Overrides Sub InsertRange(ByVal index As Integer, ByVal c As System.Collections.ICollection)

            Throw New Exception("A range cannot be inserted into the Columns array list.")

        End Sub

        'Methods
        Public Overrides Function Clone() As Object
            Dim objColumn As Column
            Dim objColumns As New Columns

            ' The clone holds the same Column instances, not copies, and the new collection
            ' subscribes to each of them as well.
            For Each objColumn In Me
                objColumns.Add(objColumn)
            Next

            Return objColumns
        End Function

        Public Overridable Function Serialize() As String
            Return Me.GetXml
        End Function

        'Events
        Protected Overridable Sub OnColumnInvalid(ByVal sender As Object)
            RaiseEvent ColumnInvalid(sender)
        End Sub

        Protected Overridable Sub OnColumnAdded(ByVal sender As Object)

            RaiseEvent ColumnAdded(sender)

        End Sub

        Private Sub Column_ColumnInvalid(ByVal sender As Object)
            Me.OnColumnInvalid(sender)
        End Sub

        'Serialization
        Private Function GetXml() As String

            Dim objColumn As Column
            Dim strReturn As New StringBuilder
            Dim objDoc As New XmlDocument
            Dim elmCollection As XmlElement

            elmCollection = objDoc.CreateElement("Columns")

            ' Each column serializes to a bare Column element, so the concatenation is a run of
            ' sibling elements that InnerXml parses under the Columns root.
            For Each objColumn In Me
                strReturn.Append(objColumn.Serialize)
            Next

            elmCollection.InnerXml = strReturn.ToString

            objDoc.AppendChild(elmCollection)

            Return objDoc.OuterXml

        End Function

        Private Sub Deserialize(ByVal XML As String)

            Dim objDoc As New XmlDocument
            Dim elmRoot As XmlNode
            Dim elmCollection As XmlNode
            Dim objColumn As Column

            objDoc.LoadXml(XML)
            ' "//Columns" finds the first Columns element anywhere; without one, the collection
            ' stays empty.
            elmRoot = objDoc.SelectSingleNode("//Columns")

            If Not elmRoot Is Nothing Then
                For Each elmCollection In elmRoot.ChildNodes

                    ' Each child node, whatever its name, is passed whole to the Column XML
                    ' constructor, and Add wires its events and raises ColumnAdded.
                    objColumn = New Column(elmCollection.OuterXml)
                    Me.Add(objColumn)

                Next

            End If

        End Sub

    End Class

End Namespace
