' Models a section that names one data column, stored as its "Column" reference, and keeps it tied
' to the list used by the enclosing ListVariableTypeSection. Choosing a column fills in that
' section's list when the list is still unset, and the column editor is then offered only that
' list's columns. IsEmptyDefinition works on raw XML, while IsFullyDefined checks a built section.
Imports System.ComponentModel
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class DistinctColumnSection
        Inherits UserDefinedProfileSection

        Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' True when the ColumnRef attribute is missing or blank, because the VB attribute axis
        ''' yields Nothing for a missing attribute.
        ''' </summary>
        Friend Shared Function IsEmptyDefinition(e As XElement) As Boolean
            Return String.IsNullOrEmpty(e.@ColumnRef)
        End Function

        Public ReadOnly Property ColumnRef As String
            Get
                ' Raw stored string of the Column reference, read without resolving it to a
                ' section, which is what IsFullyDefined tests.
                Return Me.[Property]("Column").Value
            End Get
        End Property

        <Category("Behavior")>
        Public Property Column As DataColumnSection
            Get
                Return Me.TypedProperty(Of DataColumnSection)("Column").TypedValue
            End Get
            Set(value As DataColumnSection)
                Me.TypedProperty(Of DataColumnSection)("Column").TypedValue = value
                ' Clearing the column leaves the parent's list as it is.
                If value IsNot Nothing Then
                    Dim vs As ListVariableTypeSection = Me.FindParent(Of ListVariableTypeSection)()
                    ' An existing list is never replaced, so a column from another list does not
                    ' move the parent to that list.
                    If vs IsNot Nothing AndAlso vs.List Is Nothing Then
                        vs.List = value.FindParent(Of ListSection)()
                    End If
                End If
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' A new element has only a fresh GUID Id and no ColumnRef, so it counts as empty.
            Return <var:DistinctColumn Id=<%= Guid.NewGuid.ToString() %>/>
        End Function

        Public ReadOnly Property IsFullyDefined As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.ColumnRef)
            End Get
        End Property

        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            ' The base candidates are used for every other property, and also for Column when no
            ' enclosing section or list is found.
            Dim baseList As IEnumerable(Of Object) = MyBase.GetPotentialValuesFor(prop)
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
                            If vs.List Is Nothing Then
                                vs.List = section.FindParent(Of ListSection)()
                            End If
                        End If
                    End If
            End Select
            ' The base handler runs for every property, after the list has been filled in.
            MyBase.OnPropertyChanged(prop)
        End Sub

    End Class

End Namespace
