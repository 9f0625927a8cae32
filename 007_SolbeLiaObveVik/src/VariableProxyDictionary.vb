' Lazily creates and caches one variable proxy per variable id, using definitions indexed from the
' profile's variables at construction. Derived types decide how each proxy is built.
Namespace SolbeLia.ObveVik
Public MustInherit Class VariableProxyDictionary

    Private _profile As Profile
    Private _variableDefinitions As New Dictionary(Of String, VariableSection)
    Private _variables As New Dictionary(Of String, VariableProxy)

    Protected MustOverride Function CreateVariable(ByVal definition As VariableSection) As VariableProxy

    ''' <summary>
    ''' Indexes every definition by id; a duplicate id makes Dictionary.Add throw.
    ''' </summary>
    Public Sub New(ByVal profile As Profile)
        Me._profile = profile
        For Each definition As VariableSection In Me._profile.Root.Variables.AllVariables
            Me._variableDefinitions.Add(definition.Id, definition)
        Next
    End Sub

    ''' <summary>
    ''' The first access builds the proxy through CreateVariable and stores it, so later calls
    ''' return the same instance; an id missing from the profile throws KeyNotFoundException.
    ''' </summary>
    Default Public ReadOnly Property Variable(ByVal variableRef As String) As VariableProxy
        Get
            If Me._variables.ContainsKey(variableRef) Then
                Return Me._variables(variableRef)
            End If
            Dim definition As VariableSection = Me._variableDefinitions(variableRef)
            Dim proxy As VariableProxy = Me.CreateVariable(definition)
            Me._variables.Add(variableRef, proxy)
            Return proxy
        End Get
    End Property

End Class
End Namespace
