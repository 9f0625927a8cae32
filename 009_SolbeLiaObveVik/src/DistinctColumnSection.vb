' Defines a profile section that points at one data column and keeps it consistent with the
' enclosing list variable. Choosing a column fills in that list variable's list from the column's
' own list if none is set yet. While a list is known, only the columns under that list are offered
' as candidates. New elements carry a fresh Guid Id and no column, so they count as empty until a
' column is assigned.
Namespace SolbeLia.ObveVik
Public Class DistinctColumnSection
    Inherits UserDefinedProfileSection

#Region " SERIALIZATION "

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Checks the element's ColumnRef attribute directly, so it works on raw XML before any section
    ''' is built; IsFullyDefined makes the same check on the stored property value instead.
    ''' </summary>
    Friend Shared Function IsEmptyDefinition(e As XElement) As Boolean
        Return String.IsNullOrEmpty(e.@ColumnRef)
    End Function

    Protected Overrides Function CreateElement() As XElement
        Dim result As XElement = <var:DistinctColumn xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                                     Id=<%= Guid.NewGuid.ToString() %>/>
        Return result
    End Function
#End Region

#Region " CONSTRUCTION "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " PROPERTIES "

    Public ReadOnly Property ColumnRef As String
        Get
            Return [Property]("Column").Value
        End Get
    End Property

    <PropertyCategory("Behavior")> _
    Public Property Column As DataColumnSection
        Get
            Return TypedProperty(Of DataColumnSection)("Column").TypedValue
        End Get
        Set(ByVal value As DataColumnSection)
            TypedProperty(Of DataColumnSection)("Column").TypedValue = value
            ' Assigning Nothing clears the column but never touches the list variable's list.
            If (value IsNot Nothing) Then
                Dim listVariable As ListVariableTypeSection = FindParent(Of ListVariableTypeSection)()
                ' Only an unset list is filled in; a list that is already set stays as it is, even
                ' if the new column belongs to a different list.
                If (listVariable IsNot Nothing AndAlso listVariable.List Is Nothing) Then
                    listVariable.List = value.FindParent(Of ListSection)()
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property IsFullyDefined As Boolean
        Get
            Return Not String.IsNullOrEmpty(ColumnRef)
        End Get
    End Property
#End Region

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Dim result As IEnumerable(Of Object) = MyBase.GetPotentialValuesFor(prop)
        ' Only the Column property is narrowed; with no list variable ancestor or no list chosen
        ' yet, the base candidates are returned unchanged.
        If (prop.PropertyInfo.Name = "Column") Then
            Dim listVariable As ListVariableTypeSection = FindParent(Of ListVariableTypeSection)()
            If (listVariable IsNot Nothing) Then
                Dim parentList As ListSection = listVariable.List
                If (parentList IsNot Nothing) Then
                    Return parentList.FindChildren(Of DataColumnSection)(Nothing)
                End If
            End If
        End If
        Return result
    End Function

    Friend Overrides Sub OnPropertyChanged(prop As ProfileSectionProperty)
        Dim column As DataColumnSection
        Dim listVariable As ListVariableTypeSection
        Dim parentList As ListSection
        Select Case prop.PropertyInfo.Name
            Case "Column"
                ' Repeats the setter's list fill-in so that a column arriving through the property
                ' machinery, not the setter, also links the list; the DirectCast requires Column
                ' to be stored as a TypedProfileSectionProperty(Of DataColumnSection).
                column = DirectCast(prop, TypedProfileSectionProperty(Of DataColumnSection)).TypedValue
                If (column IsNot Nothing) Then
                    listVariable = FindParent(Of ListVariableTypeSection)()
                    If (listVariable IsNot Nothing) Then
                        parentList = listVariable.List
                        If (parentList Is Nothing) Then
                            listVariable.List = column.FindParent(Of ListSection)()
                        End If
                    End If
                End If
        End Select
        ' Base handling runs after the list has been filled in.
        MyBase.OnPropertyChanged(prop)
    End Sub

End Class
End Namespace
