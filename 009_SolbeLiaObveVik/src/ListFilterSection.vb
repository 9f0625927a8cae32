' Describes a filter that pairs a data column ("Column") with a variable ("Variable"), each held
' as a typed profile property. Column candidates are limited to the columns of the list chosen by
' the enclosing ListVariableTypeSection. Choosing a column fills that list in when it is still
' unset. Variable gets no such narrowing and keeps the base candidates.
Imports System.ComponentModel
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class ListFilterSection
        Inherits UserDefinedProfileSection

        Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Friend Shared Function IsEmptyDefinition(e As XElement) As Boolean
            ' Empty only when both attributes are missing or blank. For example, ColumnRef "C1"
            ' with no VariableRef gives False here, while a section holding only a column also
            ' fails IsFullyDefined, so a half-filled filter is neither empty nor complete.
            Return String.IsNullOrEmpty(e.@ColumnRef) And String.IsNullOrEmpty(e.@VariableRef)
        End Function

        Protected Overrides Function CreateElement() As XElement
            ' A new element has only a GUID Id, so both references start empty.
            Return <var:ListFilter Id=<%= Guid.NewGuid.ToString() %>/>
        End Function

        Public ReadOnly Property ColumnRef As String
            Get
                Return Me.[Property]("Column").Value
            End Get
        End Property

        <Category("Behavior")>
        Public Property Column As DataColumnSection
            Get
                Return Me.TypedProperty(Of DataColumnSection)("Column").TypedValue
            End Get
            Set(value As DataColumnSection)
                ' Unlike DistinctColumnSection's setter, this only stores the value, and any list
                ' adoption is left to OnPropertyChanged.
                Me.TypedProperty(Of DataColumnSection)("Column").TypedValue = value
            End Set
        End Property

        Public ReadOnly Property VariableRef As String
            Get
                Return Me.[Property]("Variable").Value
            End Get
        End Property

        <Category("Behavior")>
        Public Property Variable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        Public ReadOnly Property IsFullyDefined As Boolean
            Get
                ' True only when both stored references are non-empty.
                Return Not String.IsNullOrEmpty(Me.ColumnRef) And Not String.IsNullOrEmpty(Me.VariableRef)
            End Get
        End Property

        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            Dim baseList As IEnumerable(Of Object) = MyBase.GetPotentialValuesFor(prop)
            ' Only Column is narrowed, and every other property name falls through to the base
            ' candidates.
            If prop.PropertyInfo.Name = "Column" Then
                Dim parentSection As ListVariableTypeSection = Me.FindParent(Of ListVariableTypeSection)()
                If parentSection IsNot Nothing Then
                    Dim listDefinition As ListSection = parentSection.List
                    If listDefinition IsNot Nothing Then
                        Return listDefinition.FindChildren(Of DataColumnSection)(Nothing)
                    End If
                End If
            End If
            Return baseList
        End Function

        Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)
            Select Case prop.PropertyInfo.Name
                Case "Column"
                    Dim section As DataColumnSection = CType(prop, TypedProfileSectionProperty(Of DataColumnSection)).TypedValue
                    If section IsNot Nothing Then
                        Dim vs As ListVariableTypeSection = Me.FindParent(Of ListVariableTypeSection)()
                        If vs IsNot Nothing Then
                            ' Fills the parent's list only when it is unset, so an existing list
                            ' choice wins over the column's own list.
                            If vs.List Is Nothing Then
                                vs.List = section.FindParent(Of ListSection)()
                            End If
                        End If
                    End If
            End Select
            ' The base notification runs for every property name, not only Column.
            MyBase.OnPropertyChanged(prop)
        End Sub

    End Class

End Namespace
