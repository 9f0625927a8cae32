' Wraps a step section as an executable step whose base Execute does nothing. One factory, shared
' by every Create call, turns step sections into step instances, either singly or for a whole
' sequence.
Imports System.Threading
Imports System.Collections.Generic
Namespace SolbeLia.ObveVik
Public Class CustomActionStep

    Private _section As CustomActionStepSection
    Private Shared _factory As New ImplementationFactory(Of CustomActionStepSection, CustomActionStep)

    Public Sub New(stepSection As CustomActionStepSection)
        Me._section = stepSection
    End Sub

    Friend Overridable Sub Execute(context As CustomActionExecutionContext, token As CancellationToken)

    End Sub

    Public ReadOnly Property Section() As CustomActionStepSection
        Get
            Return Me._section
        End Get
    End Property

    Public Shared Function Create(steps As IEnumerable(Of CustomActionStepSection)) As IEnumerable(Of CustomActionStep)
        Return _factory.Create(steps)
    End Function

    Public Shared Function Create(stepSection As CustomActionStepSection) As CustomActionStep
        Return _factory.Create(stepSection)
    End Function

End Class
End Namespace
