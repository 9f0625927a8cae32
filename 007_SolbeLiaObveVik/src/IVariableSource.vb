Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Variable access by reference string, with change notification, applying or discarding
    ''' pending edits, and cache invalidation.
    ''' </summary>
    Public Interface IVariableSource
        ReadOnly Property HasVariable(variableRef As String) As Boolean
        ReadOnly Property DefaultValueType(definition As VariableSection) As DefaultValueType
        ReadOnly Property ValidationTypes(definition As VariableSection) As IEnumerable(Of VariableValidationType)
        Sub NotifyVariableChanged(variableRef As String)
        Sub NotifyExistsChanged(variableRef As String)
        Sub ApplyChanges()
        Sub CancelCanges()
        Sub InvalidateCacheItems()
        Sub ResetInitialValue(id As String)
    End Interface
End Namespace
