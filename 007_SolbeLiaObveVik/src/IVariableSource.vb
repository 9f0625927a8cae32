' Extends the base activities variable source with reference-keyed proxy lookup, per-definition
' type queries, and calls for notifying, committing, discarding and resetting variable state.
Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Variable access by reference string, with change notification, applying or discarding
    ''' pending edits, and cache invalidation.
    ''' </summary>
    Public Interface IVariableSource
        Inherits Activities.Api.IVariableSource
        ''' <summary>
        ''' Because this property is Default, callers can write source(variableRef) without naming
        ''' Variable.
        ''' </summary>
        Default ReadOnly Property Variable(variableRef As String) As VariableProxy
        ReadOnly Property HasVariable(variableRef As String) As Boolean
        ReadOnly Property Item(variableRef As String) As VariableProxy
        ReadOnly Property ReferencedConfiguration As DocumentReference
        ReadOnly Property ReferencedDocument As DocumentReference
        ''' <summary>
        ''' This and ValidationTypes take a VariableSection definition rather than a reference
        ''' string.
        ''' </summary>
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
