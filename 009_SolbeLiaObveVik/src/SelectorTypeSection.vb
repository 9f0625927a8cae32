' Wraps one SelectorType XML element and keeps its SelectorColumnValues block in step with the
' columns of the ListSection two levels up the parent chain. Both constructors end by calling
' UpdateColumnValues. That method drops entries whose ColumnRef matches no column Id and appends
' an empty entry for each column that has none. The dimension children built by CreateChildren
' also drive the placeholder expansion in Format.
Imports System
Imports System.Xml.Linq
Imports System.Collections.Generic
Imports System.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">


Namespace SolbeLia.ObveVik
Public Class SelectorTypeSection
  Inherits XmlElementSection

#Region "Constructor"

  Public Sub New(parent As ProfileSection)
    MyBase.New(parent)

    ' The empty container must exist before UpdateColumnValues runs, because that method looks it
    ' up and fills it.
    Element.AddFirst(<cw:SelectorColumnValues/>)
    UpdateColumnValues()

  End Sub

  Public Sub New(parent As ProfileSection, e As XElement)
    MyBase.New(parent, e)
    ' A loaded element must already contain a SelectorColumnValues child, since UpdateColumnValues
    ' enumerates it without creating it.
    UpdateColumnValues()
  End Sub

#End Region 'Constructor


#Region "Methods"

  ''' <summary>
  ''' Replaces {0}, {1}, and so on with the braced variable references of the dimension children, in
  ''' child order. With children referencing A and B, "From {0} to {1}" becomes "From {A} to {B}".
  ''' </summary>
  Public Function Format(value As String) As String

    Dim parameters As New List(Of String)

    ' Collect the variable names of all contained parameters
    For Each child As ProfileSection In Me.Children
      If TypeOf child Is SelectorDimensionSection Then
        Dim parameter As SelectorDimensionSection = DirectCast(child, SelectorDimensionSection)
        parameters.Add("{" + parameter.VariableRef + "}")
      End If
    Next

    Dim f As String = value

    ' If value is malformed or uses an index beyond the number of dimensions, String.Format throws
    ' and the untouched value is returned.
    Try

      f = String.Format(value, parameters.ToArray())


    Catch ex As Exception

    End Try
    Return f

  End Function


  Public Function GetColumnName(columnRef As String) As String
    Dim list As ListSection = DirectCast(Parent.Parent, ListSection)
    Dim column As DataColumnSection = list.GetColumn(columnRef)
    Return column.Name
  End Function


  Public Sub UpdateColumnValues()

    Dim list As ListSection = DirectCast(Parent.Parent, ListSection)

    Dim columnsElement As XElement = Element.<cw:SelectorColumnValues>.FirstOrDefault()


    ' Remove the columns that not any longer exist or are not any longer valid

    Dim dict As New Dictionary(Of String, DataColumnSection)

    ' Two columns sharing an Id would make Add throw.
    For Each column As DataColumnSection In list.Columns
      dict.Add(column.Id, column)
    Next

    ' Matches are collected first and removed afterwards, so the element axis is not changed while
    ' it is being enumerated.
    Dim remove As New List(Of XElement)

    For Each columnElement As XElement In columnsElement.<cw:SelectorColumnValue>
      If Not dict.Keys.Contains(columnElement.@ColumnRef) Then
        remove.Add(columnElement)
      End If
    Next

    For Each columnElement As XElement In remove
      columnElement.Remove()
    Next

    ' Add the columns that are missing:
    Dim add As New List(Of XElement)
    For Each key As String In dict.Keys
      ' Example: with columns c1, c2 and c3 and existing entries for c1 and c4, the removal pass
      ' drops c4 and this pass appends c2 and c3 with an empty Value.
      Dim columnElement As XElement = columnsElement.<cw:SelectorColumnValue>.Where(Function(e) e.@ColumnRef = key).FirstOrDefault()
      If columnElement Is Nothing Then
        add.Add(<cw:SelectorColumnValue ColumnRef=<%= key %> Value=""/>)
      End If

    Next

    For Each columnElement As XElement In add
      columnsElement.Add(columnElement)
    Next

  End Sub

#End Region 'Methods

#Region "Properties"

  Public Overrides ReadOnly Property Id As String
    Get
      Return MyBase.Id
    End Get
  End Property


  Public Property Name As String
    Get
      Return Element.@Name
    End Get
    Set
      Element.@Name = value
    End Set
  End Property


  Public Property Description As String
    Get
      Return Element.@Description
    End Get
    Set
      Element.@Description = value
    End Set
  End Property

  Public ReadOnly Property ColumnValues() As List(Of SelectorColumnValue)
    Get

      Dim values As New List(Of SelectorColumnValue)

      Dim elements As IEnumerable(Of XElement) = Element.<cw:SelectorColumnValues>.<cw:SelectorColumnValue>
      For Each e As XElement In elements
        ' A fresh list of wrappers is built on every read, so adding to or removing from the
        ' returned list leaves the XML unchanged.
        values.Add(New SelectorColumnValue(e, Me))
      Next
      Return values
    End Get
  End Property


#End Region 'Properties

#Region "Overrides"

  Protected Overrides Function CreateElement() As XElement

    Dim sectionElement As XElement = <cw:SelectorType Id="TempId"/>
    Return sectionElement

  End Function

  ''' <summary>
  ''' DO NOT OVERRIDE IF NOT NECCESSARY.
  ''' </summary>
  Public Overrides Sub CreateChildren()

    ' Only SelectorDimension and SelectorText elements become children, in document order. The
    ' SelectorColumnValues block and any other element are ignored.
    For Each e As XElement In Element.Elements
      If e.Name.LocalName = "SelectorDimension" Then
        AddChild(New SelectorDimensionSection(Me, e), -1)
      ElseIf e.Name.LocalName = "SelectorText" Then
        AddChild(New SelectorTextSection(Me, e), -1)
      End If
    Next

  End Sub

#End Region 'Overrides

#Region "Overrides"

  Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
    Get
      Return DragDropBehavior.CanBeCopied
    End Get
  End Property

  Public Overrides ReadOnly Property ValidDropTypes() As IEnumerable(Of Type)
    Get
      Return {GetType(SelectorPartSection)}
    End Get
  End Property

#End Region 'Overrides
End Class
End Namespace
