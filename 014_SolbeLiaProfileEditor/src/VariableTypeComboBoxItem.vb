''' <summary>
''' Combo box entries for variable types, with one shared instance for each type. FromVariableType
''' scans AllVariableTypes for the item whose VariableType equals the given value. AllVariableTypes
''' builds its array on the first read, so entries appear in the order listed there.
''' </summary>
Public MustInherit Class VariableTypeComboBoxItem
    Inherits ComboBoxItem

    ''' <summary>
    ''' Built from the shared fields on first use. Later reads return the same array.
    ''' </summary>
    Private Shared _allVariableTypes As VariableTypeComboBoxItem()

    Friend MustOverride ReadOnly Property VariableType As VariableType

    Public Shared ReadOnly Text As New TextVariableType
    Public Shared ReadOnly List As New ListVariableType
    Public Shared ReadOnly Toggle As New ToggleVariableType
    Public Shared ReadOnly DateTime As New DateVariableType
    Public Shared ReadOnly User As New UserVariableType
    Public Shared ReadOnly NumberSequence As New NumberSequenceVariableType
    Public Shared ReadOnly DimensionLink As New DimensionLinkVariableType
    Public Shared ReadOnly Material As New MaterialVariableType
    Public Shared ReadOnly Color As New ColorVariableType

    Protected Sub New(localizationPath As String)
        MyBase.New(localizationPath)
    End Sub

    Friend Shared Function FromVariableType(type As VariableType) As VariableTypeComboBoxItem

        For Each variable In AllVariableTypes
            If variable.VariableType = type Then Return variable
        Next

        ' A VariableType with no matching entry resolves to the Text item rather than to Nothing.
        Return Text

    End Function

    Public Shared ReadOnly Property AllVariableTypes As IEnumerable(Of VariableTypeComboBoxItem)
        Get
            If _allVariableTypes Is Nothing Then
                _allVariableTypes = {Text, List, Toggle, DateTime, User, NumberSequence, DimensionLink, Material, Color}
            End If
            Return _allVariableTypes
        End Get
    End Property

End Class
