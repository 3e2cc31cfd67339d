Option Strict On

Imports System.Xml
Imports System.ComponentModel

''' <summary>
''' A class used for serializing a group collection of shapes.
''' </summary>
''' <remarks></remarks>
Public Class Grouping
    Inherits Hashtable

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Grouping"></see> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Grouping"></see> class from serialized Xml.
    ''' </summary>
    ''' <param name="XML">The XML to initialize the shape with.</param>
    ''' <remarks>This constructor parses the Xml to create a grouping object.  This is resonably fast and accurate
    ''' but results in slower file reading due to the creation of an XMLDocument.</remarks>
    Public Sub New(ByVal XML As String, ByVal Shapes As Shapes)
        ' Shapes is used to resolve the shape keys stored in each group.
        MyBase.New()

        'Process the XML
        ProcessXML(XML, Shapes)

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns a group object corresponding to the specified key.
    ''' </summary>
    ''' <value>The group associated with a string key.</value>
    ''' <remarks></remarks>
    <Description("Returns a group object corresponding to the specified key.")> _
    Default Public Overloads ReadOnly Property Item(ByVal Key As Object) As Group
        Get
            ' Returns Nothing for an unknown key. A value that is not a Group throws
            ' InvalidCastException.
            Return CType(MyBase.Item(Key), Group)
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Adds an existing group to the collection.
    ''' </summary>
    ''' <param name="key">The key value to retrieve or replace the item.</param>
    ''' <param name="Group">The group to add.</param>
    ''' <remarks></remarks>
    <Description("Adds an existing group to the collection.")> _
    Public Overloads Sub Add(ByVal key As Object, ByVal [Group] As Group)
        ' Hashtable.Add throws on a duplicate or Nothing key before the group is touched.
        MyBase.Add(key, [Group])
        [Group]._key = key
        OnGroupAdded([Group])
        ' The handler is attached after GroupAdded is raised, so toggling Enabled inside a
        ' GroupAdded handler does not raise GroupEnabledChanged.
        AddHandler [Group].EnabledChanged, AddressOf Group_EnabledChanged
    End Sub

    ''' <summary>
    ''' Creates a new key for the shapes collection.
    ''' </summary>
    ''' <remarks>This methos is used when adding shapes to know what key to use.</remarks>
    <Description("Creates a new key for the shapes collection.")> _
    Public Overridable Function CreateKey() As Object
        Return NextKey()
    End Function

    ''' <summary>
    ''' Serializes the shape as xml.
    ''' </summary>
    ''' <returns>An XML string.</returns>
    ''' <remarks></remarks>
    Public Overridable Function Serialize() As String
        Return SerializeXml()
    End Function

#End Region

#Region " Events "

    ''' <summary>
    ''' Occurs when a the a group is added to the collection.
    ''' </summary>
    ''' <remarks>Parameters returned by this event are: sender As Group.</remarks>
    Public Event GroupAdded(ByVal sender As Object)

    ''' <summary>
    ''' Occurs when a group is enabled or disabled.
    ''' </summary>
    Public Event GroupEnabledChanged(ByVal sender As Object)

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Raises the ShapeAdded event.
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Raises the ShapeAdded event.")> _
    Protected Overridable Sub OnGroupAdded(ByVal sender As Object)

        RaiseEvent GroupAdded(sender)

    End Sub

    ''' <summary>
    ''' Raises the GroupEnabledChanged event.
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Raises the GroupEnabledChanged event.")> _
    Protected Overridable Sub OnGroupEnabledChanged(ByVal sender As Object)

        'Raise the event
        RaiseEvent GroupEnabledChanged(sender)

    End Sub

    'Custom serialise to Xml method
    Private Function SerializeXml() As String

        Dim Groups As XmlElement
        Dim Group As Group

        Dim Builder As New System.Text.StringBuilder()
        Dim Custom As New XmlDocument()

        Groups = Custom.CreateElement("Grouping")

        Dim Enumerator As IDictionaryEnumerator = GetEnumerator()

        While Enumerator.MoveNext

            Group = CType(Enumerator.Value, Group)
            ' Writes the key stored on each group. This matches its collection key when the group
            ' was added through Add.
            Builder.Append(CStr(Group.Serialize(Group.Key)))

        End While

        Groups.InnerXml = Builder.ToString
        Custom.AppendChild(Groups)

        'Return the XML
        Return Custom.OuterXml

    End Function

    ''' <summary>
    ''' Each child element becomes a Group resolved against the same Shapes collection.
    ''' </summary>
    Private Function ProcessXML(ByVal XML As String, ByVal Shapes As Shapes) As String

        Dim Node As XmlNode
        Dim Group As Group

        Dim Custom As New XmlDocument()
        Dim Root As XmlNode

        Custom.LoadXml(XML)

        Root = Custom.SelectSingleNode("//Grouping")

        'Process groups
        If Not Root Is Nothing Then

            For Each Node In Root.ChildNodes

                Group = New Group(Node.OuterXml, Shapes)
                ' A group element without a "key" attribute has a Nothing key, which Hashtable.Add
                ' rejects.
                Add(Group.Key, Group)

            Next

        End If

    End Function

    ''' <summary>
    ''' Walks down from Count to the highest "groupN" key with N no greater than Count and returns N
    ''' + 1. With group1, group2 and group3 it returns "group4". With group1 and group5 (Count 2) it
    ''' finds group1 and returns "group2".
    ''' </summary>
    Private Function NextKey() As Object

        Dim Count As Integer = Me.Count

        'Loop back until a key is found
        While Count >= 0

            'Follow it up until a key works
            If ContainsKey("group" & Count.ToString) = True Then Exit While
            ' Keys numbered above Count are never checked.
            Count -= 1

        End While

        'If group1 is not found then key is group 1
        If Count <= 0 Then Return "group1"

        'Increment and return key
        Return "group" & (Count + 1).ToString

    End Function

    ''' <summary>
    ''' Relays a group's EnabledChanged as this collection's GroupEnabledChanged.
    ''' </summary>
    Private Sub Group_EnabledChanged(ByVal sender As Object)

        'Raise the event
        OnGroupEnabledChanged(sender)

    End Sub

#End Region

End Class
