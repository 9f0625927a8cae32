' Read-only adapter that exposes a VariableSection's Description, Id and Name through
' Api.IVariableDefinition. Each property reads the section on every access rather than copying
' values, so it always reflects the section's current state. The constructor is Friend, so only
' this assembly can create instances.
Imports System.Activities.Validation
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    Public Class VariableDefinition
        Implements Api.IVariableDefinition

        Private ReadOnly _section As VariableSection

        Friend Sub New(section As VariableSection)
            _section = section
        End Sub

        Public ReadOnly Property Description As String Implements Api.IVariableDefinition.Description
            Get
                Return _section.Description
            End Get
        End Property

        Public ReadOnly Property Id As String Implements Api.IVariableDefinition.Id
            Get
                Return _section.Id
            End Get
        End Property

        Public ReadOnly Property Name As String Implements Api.IVariableDefinition.Name
            Get
                Return _section.Name
            End Get
        End Property

    End Class

End Namespace
