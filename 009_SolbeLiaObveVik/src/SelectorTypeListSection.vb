' Keeps a selector-type list of a profile in step with its XML element and with a database table.
' SelectorTypeListSection reads and rewrites its Rows from the element, using the columns of its
' first column group child to decide which cell values are kept. It resolves type names and
' formats through its SelectorTypes child when the rows are copied into the table.
' SelectorTypeListsSection builds one list section for each SelectorTypeList element found under
' the profile's SelectorTypeSource elements. SelectorColumnValue reads and writes the Value and
' ColumnRef attributes of one cell element directly.
Imports System.Xml.Linq
Imports System.Data
Imports System.Threading
Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik
''' <summary>
''' Represents the data for a list within a profile file.
''' </summary>
Public Class SelectorTypeListSection
    Inherits ListSection
    ''' <summary>
    ''' Initializes a new instance of the <see cref="SelectorTypeListSection" /> class.
    ''' </summary>
    ''' <param name="parent">
    ''' The parent of this object.
    ''' </param>
    ''' <param name="serializedSection">
    ''' The serialized data defining this object.
    ''' </param>
    Public Sub New(parent As SelectorTypeListsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Each get builds a new list from the XML, so changes to the returned rows only reach the
    ''' element when the list is assigned back through the setter.
    ''' </summary>
    Public Property Rows As List(Of SelectorTypeListRow)
        Get
            Dim ns1 As XNamespace = "http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd"

            Dim tableTag As XName = ns1.GetName("Rows")
            Dim rowTag As XName = ns1.GetName("SelectorTypeListRow")
            Dim valueTag As XName = ns1.GetName("SelectorTypeListRowColumnValue")
            ' Elements are in the profile schema namespace, but the ColumnRef and Value attributes
            ' are unqualified, so they are looked up in the empty namespace.
            Dim ns2 As XNamespace = ""
            Dim columnRefAttribute As XName = ns2.GetName("ColumnRef")
            Dim valueAttribute As XName = ns2.GetName("Value")

            Dim columns = Me.Columns
            Dim rowList As New List(Of SelectorTypeListRow)

            ' Only the first Rows element is read; if there is none, an empty list is returned.
            Dim rowsE = Me.Element.Elements(tableTag).FirstOrDefault
            If rowsE IsNot Nothing Then
                For Each tableRowXml In rowsE.Elements(rowTag)
                    Dim newRow As New SelectorTypeListRow
                    For Each columnValueXml In tableRowXml.Elements(valueTag)
                        Dim newColumnValue As New SelectorTypeListRowValue
                        newColumnValue.ColumnRef = columnValueXml.AttributeValue(columnRefAttribute)
                        newColumnValue.Value = columnValueXml.AttributeValue(valueAttribute)

                        ' A cell whose ColumnRef matches no current column id is dropped. For
                        ' example, with columns TypeId, TypeName and Format, a row holding TypeId
                        ' and Extra comes back with only TypeId. The row itself is still added
                        ' even if every cell was dropped.
                        Dim column = columns.Where(Function(actualColumn) actualColumn.Id = newColumnValue.ColumnRef).FirstOrDefault
                        If column IsNot Nothing Then
                            newRow.Values.Add(newColumnValue)
                        End If
                    Next
                    rowList.Add(newRow)
                Next
            End If
            Return rowList
        End Get
        Set(value As List(Of SelectorTypeListRow))
            Dim ns As XNamespace = "http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd"

            Dim tableTag As XName = ns.GetName("Rows")

            Dim columns = Me.Columns

            ' The Rows element is created as the first child when missing, and it is cleared
            ' before the new rows are written, so assigning replaces all existing rows rather than
            ' appending.
            Dim tableRowsXml = Me.Element.Elements(tableTag).FirstOrDefault
            If tableRowsXml Is Nothing Then
                tableRowsXml = New XElement(tableTag)
                Me.Element.AddFirst(tableRowsXml)
            End If
            tableRowsXml.RemoveNodes()

            For Each row In value
                tableRowsXml.Add(row.ToXml(columns))
            Next
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list in XML form: a Rows element with one row whose TypeId, TypeName and Format
    ''' cells are empty, a column group with the three matching default columns, and an empty
    ''' SelectorTypes element. It then appends the element to the first SelectorTypeSource in the
    ''' profile's lists; First throws if there is none.
    ''' </summary>
    Public Sub New(parent As ProfileSection)
        MyBase.New(parent)

        Dim ns As XNamespace = "http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim ns2 As XNamespace = ""
        Dim xmlns As XNamespace = XNamespace.Get("http://www.w3.org/2000/xmlns/")
        Dim cwns As XName = xmlns.GetName("cw")
        Dim valueTag As XName = ns.GetName("SelectorTypeListRowColumnValue")
        Dim columnRefAttrib As XName = ns2.GetName("ColumnRef")
        Dim valueAttrib As XName = ns2.GetName("Value")
        Dim idAttrib As XName = ns2.GetName("Id")

        Dim rowsXml = New XElement(ns.GetName("Rows"), New XAttribute(cwns, ns),
                                   New XElement(ns.GetName("SelectorTypeListRow"),
                                                New XElement(valueTag, New XAttribute(columnRefAttrib, "TypeId"), New XAttribute(valueAttrib, "")),
                                                New XElement(valueTag, New XAttribute(columnRefAttrib, "TypeName"), New XAttribute(valueAttrib, "")),
                                                New XElement(valueTag, New XAttribute(columnRefAttrib, "Format"), New XAttribute(valueAttrib, ""))))
        Dim columnGroupXml = New XElement(ns.GetName("ColumnGroup"), New XAttribute(idAttrib, "TempId"), New XAttribute(cwns, ns))
        AddDefaultColumns(columnGroupXml)

        Element.Add(rowsXml)
        Element.Add(columnGroupXml)

        Element.Add(New XElement(ns.GetName("SelectorTypes"), New XAttribute(idAttrib, "TempId"), New XAttribute(cwns, ns)))
        Root.Profile.Lists.Elements(ns.GetName("SelectorTypeSource")).First.Add(Element)

        ' This runs after the XML is in place because CreateChildren builds the child sections
        ' from the element's ColumnGroup and SelectorTypes children.
        CreateChildren()
    End Sub

    ''' <summary>
    ''' Only the first ColumnGroupSection child supplies columns; before the children are created,
    ''' or without a column group, this returns an empty list.
    ''' </summary>
    Public Overrides ReadOnly Property Columns As IEnumerable(Of DataColumnSection)
        Get
            Dim columnGroup = (From c In Children
                               Where TypeOf c Is ColumnGroupSection
                               Select TryCast(c, ColumnGroupSection)).FirstOrDefault

            If columnGroup Is Nothing Then
                Return New List(Of DataColumnSection)
            End If

            Return columnGroup.Columns
        End Get
    End Property

    ''' <summary>
    ''' Looks only in the first SelectorTypes child and returns Nothing when there is none or when
    ''' no selector type has the given id.
    ''' </summary>
    Private Function GetSelectorType(id As String) As SelectorTypeSection
        Dim selectorTypes = FindChildren(Of SelectorTypesSection)(Nothing).FirstOrDefault
        If selectorTypes Is Nothing Then Return Nothing
        Return selectorTypes.FindChild(Of SelectorTypeSection)(id)
    End Function

    ''' <summary>
    ''' Gathers selector types from every SelectorTypes child, in child order, skipping children of
    ''' other types.
    ''' </summary>
    Public ReadOnly Property SelectorTypes As List(Of SelectorTypeSection)
        Get
            Dim result As New List(Of SelectorTypeSection)
            For Each child In Children
                If TypeOf child IsNot SelectorTypesSection Then Continue For
                Dim typesSection = DirectCast(child, SelectorTypesSection)
                For Each st In typesSection.Children
                    If TypeOf st IsNot SelectorTypeSection Then Continue For
                    result.Add(DirectCast(st, SelectorTypeSection))
                Next
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Gives every row a cell for each column. For example, a row holding only TypeId gains empty
    ''' TypeName and Format cells. Because Rows has already dropped cells for unknown columns,
    ''' writing the list back also removes those cells from the XML.
    ''' </summary>
    Public Sub UpdateRows()
        Dim rowList = Rows
        Dim columnList = Columns
        For Each row In rowList
            For Each column In columnList
                Dim value = row.Values.Where(Function(v) v.ColumnRef = column.Id).FirstOrDefault
                If value Is Nothing Then
                    Dim newValue As New SelectorTypeListRowValue
                    newValue.ColumnRef = column.Id
                    newValue.Value = String.Empty
                    row.Values.Add(newValue)
                End If
            Next
        Next
        Me.Rows = rowList
    End Sub

    ''' <summary>
    ''' Creates the child objects.
    ''' </summary>
    Public Overrides Sub CreateChildren()
        Dim ns As XNamespace = "http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim columnGroupName = ns.GetName("ColumnGroup")
        Dim selectorTypesName = ns.GetName("SelectorTypes")

        ' The base children are created first, then the column groups, then the selector type
        ' groups; each child is attached before its own children are built.
        MyBase.CreateChildren()

        For Each columnGroupXml In Element.Elements(columnGroupName)
            Dim columnGroup As New ColumnGroupSection(Me, columnGroupXml)
            AddChild(columnGroup, -1)
            columnGroup.CreateChildren()
        Next

        For Each selectorTypeLists In Element.Elements(selectorTypesName)
            Dim selectorTypes As New SelectorTypesSection(Me, selectorTypeLists)
            AddChild(selectorTypes, -1)
            selectorTypes.CreateChildren()
        Next

    End Sub

    Public Sub New(parent As ProfileSection, e As XElement)
        MyBase.New(parent, e)
    End Sub

    ''' <summary>
    ''' The new element carries the placeholder Id TempId, declares the schema namespace under the
    ''' cw prefix, and has empty text content.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Dim ns As XNamespace = "http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim ns2 As XNamespace = ""
        Dim tag As XName = ns.GetName("SelectorTypeList")
        Dim idAttrib As XName = ns2.GetName("Id")

        Dim xmlns As XNamespace = XNamespace.Get("http://www.w3.org/2000/xmlns/")
        Dim cwns As XName = xmlns.GetName("cw")

        Return New XElement(tag, New XAttribute(idAttrib, "TempId"), New XAttribute(cwns, ns), "")
    End Function

    ''' <summary>
    ''' Returns a Column element only; the caller decides where it is placed in the XML.
    ''' </summary>
    Private Function GetColumnElement(id As String, name As String) As XElement
        Dim ns As XNamespace = "http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim ns2 As XNamespace = ""
        Dim tag As XName = ns.GetName("Column")
        Dim idAttrib As XName = ns2.GetName("Id")
        Dim nameAttrib As XName = ns2.GetName("Name")

        Dim xmlns As XNamespace = XNamespace.Get("http://www.w3.org/2000/xmlns/")
        Dim cwns As XName = xmlns.GetName("cw")

        Return New XElement(tag, New XAttribute(idAttrib, id),
                            New XAttribute(nameAttrib, name),
                            New XAttribute(cwns, ns))
    End Function

    ''' <summary>
    ''' Unlike GetColumnElement, this also wraps the column in a DataColumnSection and attaches it
    ''' directly to this list, not to a column group.
    ''' </summary>
    Private Sub AddColumn(id As String, name As String)
        Dim ns As XNamespace = "http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim ns2 As XNamespace = ""
        Dim tag As XName = ns.GetName("Column")
        Dim idAttrib As XName = ns2.GetName("Id")
        Dim nameAttrib As XName = ns2.GetName("Name")

        Dim xmlns As XNamespace = XNamespace.Get("http://www.w3.org/2000/xmlns/")
        Dim cwns As XName = xmlns.GetName("cw")

        Dim xml = New XElement(tag, New XAttribute(idAttrib, id),
                                        New XAttribute(nameAttrib, name),
                                        New XAttribute(cwns, ns))

        Dim column = New DataColumnSection(Me, xml)
        AddChild(column, -1)
    End Sub

    ''' <summary>
    ''' Column ids equal their names and match the ColumnRefs of the default row built in the
    ''' constructor.
    ''' </summary>
    Private Sub AddDefaultColumns(e As XElement)
        e.Add(GetColumnElement("TypeId", "TypeId"))
        e.Add(GetColumnElement("TypeName", "TypeName"))
        e.Add(GetColumnElement("Format", "Format"))
    End Sub

    ''' <summary>
    ''' Rebuilds the table named by this list's Id from the current rows inside one transaction.
    ''' Cancellation is only checked before the connection is opened.
    ''' </summary>
    Public Overrides Sub SynchronizeTable(cancellationToken As CancellationToken)
        If cancellationToken.IsCancellationRequested Then Return
        Using cn = Root.Lists.OpenConnection
            Using tr = cn.BeginTransaction
                Using cmd = cn.CreateCommand
                    ' Embedded double quotes in the Id are doubled so the Id stays a single quoted
                    ' identifier.
                    cmd.CommandText = "drop table if exists """ & Replace(Me.Id, """", """""") & """"
                    cmd.ExecuteNonQuery()
                End Using

                ' The table is dropped before this call and filled after it, all on the same
                ' connection and transaction.
                VerifyTableExists(cn)

                Using iCmd = CreateInsertCommand(cn)
                    For Each row In Rows
                        Dim columns = Me.Columns
                        ' Parameters are matched to columns by position, so the insert command's
                        ' parameters have to follow the order of Columns.
                        For index = 0 To columns.Count - 1
                            Dim column = columns(index)
                            Dim newValue = String.Empty
                            ' TypeName is not taken from the row. It is the name of the selector
                            ' type whose id is in the row's TypeId cell, or empty when no such
                            ' type exists.
                            If column.Id = "TypeName" Then
                                Dim selectorType = GetSelectorType(row("TypeId"))
                                If selectorType IsNot Nothing Then
                                    newValue = selectorType.Name
                                End If
                            ElseIf column.Id = "Format" Then
                                ' The stored Format value is passed through the matching selector
                                ' type's Format; without a matching type the column is written as
                                ' an empty string.
                                Dim theFormat = row(column.Id)
                                Dim selectorType = GetSelectorType(row("TypeId"))
                                If selectorType IsNot Nothing Then
                                    newValue = selectorType.Format(theFormat)
                                End If
                            Else
                                newValue = row(column.Id)
                            End If
                            Dim param = DirectCast(iCmd.Parameters(index), IDbDataParameter)
                            param.Value = newValue
                        Next
                        iCmd.ExecuteNonQuery()
                    Next
                End Using


                ' Committing only after every row is inserted means an exception leaves the
                ' transaction uncommitted when it is disposed.
                tr.Commit()
            End Using
            cn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Lists can be copied by drag and drop.
    ''' </summary>
    Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
        Get
            Return ObveVik.DragDropBehavior.CanBeCopied
        End Get
    End Property

End Class

''' <summary>
''' Groups all selector-type lists of the profile as its children.
''' </summary>
Public Class SelectorTypeListsSection
    Inherits ProfileSection
    Friend Sub New(parent As ProfileSection)
        MyBase.New(parent)
    End Sub

    Public Overrides Sub CreateChildren()
        Dim ns1 As XNamespace = "http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim selectorTypeSourceName = ns1.GetName("SelectorTypeSource")
        Dim selectorTypeListName = ns1.GetName("SelectorTypeList")

        Dim e As XElement
        Dim listSection As SelectorTypeListSection
        ' Lists are collected from every SelectorTypeSource element, not just the first. Each list
        ' builds its own children before it is attached here.
        For Each e In Root.Profile.Lists.Elements(selectorTypeSourceName).Elements(selectorTypeListName)
            listSection = New SelectorTypeListSection(Me, e)
            listSection.CreateChildren()
            AddChild(listSection, -1)
        Next
    End Sub

    ''' <summary>
    ''' Returns a new list each call, holding only the children that are selector-type lists.
    ''' </summary>
    Public ReadOnly Property AllLists As List(Of SelectorTypeListSection)
        Get
            Dim result As New List(Of SelectorTypeListSection)
            For Each child In Children
                If TypeOf child IsNot SelectorTypeListSection Then Continue For
                result.Add(DirectCast(child, SelectorTypeListSection))
            Next
            Return result
        End Get
    End Property

    Public Overrides Sub AddChild(section As ProfileSection, Optional index As Integer = -1)
        MyBase.AddChild(section, index)
    End Sub

    ''' <summary>
    ''' Only selector-type lists may be dropped onto this section.
    ''' </summary>
    Public Overrides ReadOnly Property ValidDropTypes As IEnumerable(Of Type)
        Get
            Return New Type() {GetType(SelectorTypeListSection)}
        End Get
    End Property

End Class

''' <summary>
''' Wraps one cell element; reads and writes go straight to the element's attributes, so no separate
''' save step is needed.
''' </summary>
Public Class SelectorColumnValue

    Private _parent As ProfileSection
    Private _element As XElement

    Public Sub New(element As XElement, parent As ProfileSection)
        _element = element
        _parent = parent
    End Sub

    Public ReadOnly Property Element As XElement
        Get
            Return _element
        End Get
    End Property

    ''' <summary>
    ''' Value and ColumnRef are unqualified attributes, which is why the empty namespace is used.
    ''' Assigning Nothing through SetAttributeValue removes the attribute.
    ''' </summary>
    Public Property Value As String
        Get
            Dim ns As XNamespace = XNamespace.Get("")
            Dim attributeName As XName = ns.GetName("Value")
            Return Element.AttributeValue(attributeName)
        End Get
        Set(value As String)
            Dim ns As XNamespace = XNamespace.Get("")
            Dim attributeName As XName = ns.GetName("Value")
            Element.SetAttributeValue(attributeName, value)
        End Set
    End Property

    Public Property ColumnRef As String
        Get
            Dim ns As XNamespace = XNamespace.Get("")
            Dim attributeName As XName = ns.GetName("ColumnRef")
            Return Element.AttributeValue(attributeName)
        End Get
        Set(value As String)
            Dim ns As XNamespace = XNamespace.Get("")
            Dim attributeName As XName = ns.GetName("ColumnRef")
            Element.SetAttributeValue(attributeName, value)
        End Set
    End Property

End Class

End Namespace
