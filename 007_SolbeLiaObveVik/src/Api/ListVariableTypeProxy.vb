' Keeps a list variable's selected row and its target values in step. Setting SelectedRow copies
' fields of the row into the primary target and into each secondary target, writing empty strings
' for anything missing. Reading SelectedRow when nothing is cached rebuilds a row from the current
' values. The _selectedRow field is the cache that both directions share.
Imports SolbeLia.ObveVik.Profile
Namespace SolbeLia.ObveVik.Api
Public Class ListVariableTypeProxy
    Inherits VariableTypeProxy

    Public ReadOnly Property ListType() As ListVariableType
        Get
            Return Variable.Definition.VariableType
        End Get
    End Property

    Private _selectedRow As DataRow
    Public Property SelectedRow() As DataRow
        Get
            If _selectedRow Is Nothing Then
                ' The rebuilt row is cached, so later changes to the variable's values are not
                ' reflected here until another row is assigned.
                _selectedRow = CreateSelectedRowByReferencedVariables()
            End If
            Return _selectedRow
        End Get
        Set(value As DataRow)
            ' Assigning the row already held (compared by Equals) does nothing. Assigning Nothing
            ' while the cache is empty still runs the update and clears every target to an empty
            ' string.
            If _selectedRow Is Nothing OrElse Not _selectedRow.Equals(value) Then
                _selectedRow = value
                UpdateReferencedVariablesBySelectedRow()
            End If
        End Set
    End Property

    Private _isUpdatingReferencedVariables As Boolean = False
    Private Sub UpdateReferencedVariablesBySelectedRow()
        Try
            _isUpdatingReferencedVariables = True

            ' ResolveValueTarget turns the primary target's type into the argument that selects
            ' which value Variable.Value(...) writes.
            Dim targetType = Variable.Definition.ResolveValueTarget(Variable.Definition.PrimaryTarget.TargetType)

            ' A primary target with no ColumnRef takes the row's display column. A null row, an
            ' unset DisplayColumnRef or an absent field gives an empty string.
            If String.IsNullOrEmpty(Variable.Definition.PrimaryTarget.ColumnRef) Then
                'The primary target is a variable
                'Get the value of the display column, or empty string if not set
                If _selectedRow Is Nothing OrElse String.IsNullOrEmpty(ListType.DisplayColumnRef) Then
                    Variable.Value(targetType) = String.Empty
                Else
                    If _selectedRow.Fields.ContainsKey(ListType.DisplayColumnRef) Then
                        Variable.Value(targetType) = _selectedRow.Fields(ListType.DisplayColumnRef)
                    Else
                        Variable.Value(targetType) = String.Empty
                    End If

                End If
            Else
                'The primary target is a column
                If _selectedRow IsNot Nothing AndAlso _selectedRow.Fields.ContainsKey(Variable.Definition.PrimaryTarget.ColumnRef) Then
                    Variable.Value(targetType) = _selectedRow.Fields(Variable.Definition.PrimaryTarget.ColumnRef)
                Else
                    Variable.Value(targetType) = String.Empty
                End If

            End If
            ' Each secondary target gets the field named by its own ColumnRef. It gets an empty
            ' string when the row is Nothing, when ColumnRef is empty or when the field is absent.
            For index = 0 To Variable.Definition.SecondaryTargets.Count - 1
                'The SecondaryTarget is a ReferencedVariable
                Dim sec = Variable.Definition.SecondaryTargets(index)
                targetType = Variable.Definition.ResolveValueTarget(sec.TargetType)
                If _selectedRow Is Nothing OrElse String.IsNullOrEmpty(sec.ColumnRef) Then
                    Variable.Value(targetType) = String.Empty
                Else
                    If _selectedRow.Fields.ContainsKey(sec.ColumnRef) Then
                        Variable.Value(targetType) = _selectedRow.Fields(sec.ColumnRef)
                    Else
                        Variable.Value(targetType) = String.Empty
                    End If

                End If
            Next index
        Finally
            _isUpdatingReferencedVariables = False

        End Try
    End Sub

    ''' <summary>
    ''' Builds a row from the current values. The display column and the primary target's column
    ''' both receive the variable's default Value, and each secondary target's column receives that
    ''' target's value. Targets with empty column names are skipped.
    ''' </summary>
    Private Function CreateSelectedRowByReferencedVariables() As DataRow

        Dim row = New DataRow(ListType.DisplayColumnRef)
        Dim value = Variable.Value
        If Not String.IsNullOrEmpty(ListType.DisplayColumnRef) Then
            row.Fields(ListType.DisplayColumnRef) = value
        End If

        If Not String.IsNullOrEmpty(Variable.Definition.PrimaryTarget.ColumnRef) Then
            row.Fields(Variable.Definition.PrimaryTarget.ColumnRef) = value
        End If

        For index = 0 To Variable.Definition.SecondaryTargets.Count - 1
            'The SecondaryTarget is a ReferencedVariable
            Dim sec = Variable.Definition.SecondaryTargets(index)
            Dim targetType = Variable.Definition.ResolveValueTarget(sec.TargetType)
            value = Variable.Value(targetType)

            If Not String.IsNullOrEmpty(sec.ColumnRef) Then
                row.Fields(sec.ColumnRef) = value
            End If

        Next index

        Return row
    End Function

    Friend Sub New(ByVal variable As VariableProxy)
        MyBase.New(variable)
    End Sub
End Class
End Namespace
